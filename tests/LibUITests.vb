Imports JK_Bibliotekax_4

''' <summary>The library's shared UI: grid filter, message dialog result, settings window, error routing.</summary>
Public Class LibUITests

    ''' <summary>
    ''' Plain item for the list given to the grid; the test reads its fields back as the grid
    ''' columns Kod, Nazwa and Ilosc.
    ''' </summary>
    Public Class Pozycja_Testowa
        Public Kod As String
        Public Nazwa As String
        Public Ilosc As Integer
    End Class

    ''' <summary>On the forms' thread, before the call that opens a modal window: runs Akcja on the visible window named Nazwa.</summary>
    Private Shared Sub Gdy_Otwarte_Okno(Nazwa As String, Akcja As Action(Of Form))
        ' A forms timer ticks on the thread that created it, and a modal window keeps pumping that
        ' thread's messages, so ticks still run while the opening call blocks; this is why it must
        ' be set up before that call.
        Dim Zegar As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Zegar.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       ' Checking Visible as well as Name means the action runs
                                       ' only once the window is shown, polling every 100 ms until
                                       ' then.
                                       If f.Name = Nazwa AndAlso f.Visible Then
                                           ' Stopped and disposed before Akcja so the action runs
                                           ' once; the actions here click a button that ends the
                                           ' modal call.
                                           Zegar.Stop()
                                           Zegar.Dispose()
                                           Akcja(f)
                                           ' Leaves the loop at once, because Akcja may close
                                           ' forms and so change Application.OpenForms while it is
                                           ' being enumerated.
                                           Exit For
                                       End If
                                   Next
                               End Sub
        ' Returns at once; the search starts with the first tick.
        Zegar.Start()
    End Sub

    Private Shared Sub Kliknij(Okno As Form, Nazwa As String)
        ' Find with True also searches nested controls, and the first match is clicked; a name
        ' with no match throws IndexOutOfRangeException on the empty array.
        CType(Okno.Controls.Find(Nazwa, True)(0), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub Filtr_listy_szuka_kazdego_slowa_jako_tekstu_a_zaznaczenie_wlacza_przycisk()
        Program.Wykonaj(Sub()
                            ' X1 holds both a % and an apostrophe, which the filter must treat as
                            ' plain characters.
                            Dim lista As New List(Of Pozycja_Testowa) From {
                                New Pozycja_Testowa With {.Kod = "X1", .Nazwa = "Śruba ab'c 50%", .Ilosc = 3},
                                New Pozycja_Testowa With {.Kod = "X2", .Nazwa = "Nakrętka 50", .Ilosc = 7},
                                New Pozycja_Testowa With {.Kod = "Y3", .Nazwa = "Podkładka", .Ilosc = 1}}
                            Using f As New Form
                                ' AllowUserToAddRows is off so the grid has no extra new row,
                                ' which would add an empty Kod to what Kody returns.
                                Dim dgv As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .EditMode = DataGridViewEditMode.EditProgrammatically}
                                Dim tekst As New TextBox, filtruj As New Button, kasuj As New Button, zapisz As New Button
                                f.Controls.AddRange({dgv, tekst, filtruj, kasuj, zapisz})
                                f.Show()
                                ' Binds the list through JKDGV_Class, with tekst, filtruj and
                                ' kasuj as the filter text, filter button and clear button; the
                                ' grid's data source becomes a DataView, which the RowFilter check
                                ' below relies on.
                                Dim g As New JKDGV_Class(dgv, New JKDGV_Class.Kolumny_Class, Nothing, filtruj, kasuj, tekst, Nothing, Nothing, True, Nothing, Nothing, Nothing, Nothing, Nothing, JKDGV_Class.DataSource_Type_Enum.Tabela_w_SQL, Nothing, "", "", "", False, -1, Nothing, lista)
                                ' zapisz follows the check state, disabled with nothing checked
                                ' and enabled once a row is checked, as the checks below show.
                                g.Dodaj_Control_Do_EnabledAfterCheck(zapisz)
                                ' Joins the Kod of every row the grid shows, so each filter result
                                ' is compared as a single string.
                                Dim Kody = Function() String.Join(",", dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Kod").Value)))

                                Assert.Equal("X1,X2,Y3", Kody())
                                tekst.Text = "50%" : filtruj.PerformClick()
                                Assert.Equal("X1", Kody()) ' % is a character, not a wildcard
                                tekst.Text = "AB'C" : filtruj.PerformClick()
                                Assert.Equal("X1", Kody()) ' apostrophe escaped, case ignored
                                ' The text enters a LIKE '%...%' pattern as typed, upper case
                                ' kept, with the apostrophe doubled.
                                Assert.Contains("'%AB''C%'", CType(dgv.DataSource, DataView).RowFilter)
                                ' X1 and X2 both have x in Kod and 50 in Nazwa; Y3 has neither.
                                tekst.Text = "x 50" : filtruj.PerformClick()
                                Assert.Equal("X1,X2", Kody()) ' every word, each in any column
                                ' 7 occurs only in the Ilosc of X2.
                                tekst.Text = "7" : filtruj.PerformClick()
                                Assert.Equal("X2", Kody()) ' a number column is searched as text
                                ' Clearing empties the text box and brings back every row.
                                kasuj.PerformClick()
                                Assert.Equal("", tekst.Text)
                                Assert.Equal("X1,X2,Y3", Kody())

                                Assert.False(zapisz.Enabled)
                                ' The check column added by the class is found by its header text
                                ' Zaznacz.
                                Dim zaznacz = dgv.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.HeaderText = "Zaznacz")
                                ' DataGridView has no public way to raise a cell click, so the
                                ' protected OnCellClick is invoked through reflection; it raises
                                ' CellClick as a mouse click would.
                                Dim klik = GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                                ' Clicks the check cell of row index 2, item Y3.
                                klik.Invoke(dgv, {New DataGridViewCellEventArgs(zaznacz.Index, 2)})
                                Assert.True(zapisz.Enabled)
                                Dim zaznaczone = g.GetChecked_Dictionary()
                                ' One row is checked, and its auto-increment ID is 2, matching
                                ' Y3's row index; Pozycja_Testowa has no such field, so the class
                                ' supplies it.
                                Assert.Equal(2, zaznaczone.Single().Value.Column_ID_AutoIncrement_Value)
                                ' A second click unchecks the row, leaving nothing checked, so
                                ' zapisz is disabled again.
                                klik.Invoke(dgv, {New DataGridViewCellEventArgs(zaznacz.Index, 2)})
                                Assert.False(zapisz.Enabled)

                                ' The row is edited through its DataRowView, and the assertion
                                ' shows the new name reaches the field of the list item.
                                CType(dgv.Rows(1).DataBoundItem, DataRowView)("Nazwa") = "Nakrętka M8"
                                Assert.Equal("Nakrętka M8", lista(1).Nazwa) ' an edit in the grid reaches the list item
                            End Using
                        End Sub)
    End Sub

    <Fact>
    Public Sub Siatka_towarow_Form1_filtruje_kasuje_filtr_i_odswieza_z_bazy()
        ' The form is taken from Program and then used only inside Program.Wykonaj.
        Dim f As JK_XML2OPT_PZ.Form1 = Program.Form1()
        Program.Wykonaj(Sub()
                            ' Each Towar cell holds several lines separated by carriage returns,
                            ' and only the first is compared; & "" turns an empty cell into empty
                            ' text before Split.
                            Dim Kody = Function() f.DGV_Towary.Rows.Cast(Of DataGridViewRow).Select(Function(r) (r.Cells("Towar").Value & "").Split(Chr(13))(0)).ToArray()
                            ' Renames the TRANSPORT item in the database over the shared
                            ' connection, passing both values as parameters.
                            Dim Zmien_Nazwe = Sub(Nazwa As String)
                                                  Using c As New System.Data.SqlClient.SqlCommand("UPDATE CDN.Towary SET Twr_Nazwa = @n WHERE Twr_Kod = @k", Module_JK_Tabele.Connection_Baza)
                                                      c.Parameters.AddWithValue("@n", Nazwa)
                                                      c.Parameters.AddWithValue("@k", "TRANSPORT")
                                                      c.ExecuteNonQuery()
                                                  End Using
                                              End Sub
                            ' Clears any filter first, so the count taken next covers the full
                            ' list whatever an earlier test left filtered.
                            f.Button_Towary_FiltrujKasuj.PerformClick()
                            Dim Wszystkich As Integer = Kody().Length
                            Assert.Contains("KAWA-ARAB-1KG", Kody())

                            f.TextBox2.Text = "HP-10 czarna" : f.Button_Towary_Filtruj.PerformClick()
                            Assert.Equal({"HERB-CZARNA-100"}, Kody()) ' supplier code and name, both words
                            f.TextBox2.Text = "5905550001031" : f.Button_Towary_Filtruj.PerformClick()
                            Assert.Equal({"PAPIER-A4-80"}, Kody()) ' EAN inside the code / EAN / number cell
                            f.Button_Towary_FiltrujKasuj.PerformClick()
                            Assert.Equal(Wszystkich, Kody().Length)

                            Try
                                ' Changes the name only in the database, so the grid keeps the old
                                ' name until it is read again.
                                Zmien_Nazwe("Usługa transportowa ekspres-test")
                                f.TextBox2.Text = "ekspres-test" : f.Button_Towary_Filtruj.PerformClick()
                                ' The grid still holds the old name, so the new word matches
                                ' nothing.
                                Assert.Empty(Kody())
                                f.Button_Odswiez.PerformClick() ' reads the table again and keeps the filter
                                ' After the refresh, the filter kept from before finds the renamed
                                ' item, read here from the twr_nazwa column.
                                Assert.Equal({"Usługa transportowa ekspres-test"}, f.DGV_Towary.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("twr_nazwa").Value)).ToArray())
                            Finally
                                ' Restores the name, clears the filter and reads the table again,
                                ' so tests that follow see the original data even after a failed
                                ' assertion.
                                Zmien_Nazwe("Usługa transportowa")
                                f.Button_Towary_FiltrujKasuj.PerformClick()
                                f.Button_Odswiez.PerformClick()
                            End Try
                        End Sub)
    End Sub

    <Fact>
    Public Sub Komunikat_oddaje_przycisk_wybrany_i_wynik_po_czasie()
        Program.Wykonaj(Sub()
                            ' A lambda, so the same two-button question with Wszystkie and Bieżący
                            ' can be shown twice, once for each button.
                            Dim Pytanie = Function() Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Tlo_3_CZARWONA, JK_Funkcje_Graficzne._Ikona.Pytajnik_3_5, "", "||Czy generować wszystkie?", "Wszystkie", JK_Funkcje_Graficzne._Button_Ikona.Brak, "Bieżący", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)

                            Dim tekst As String = Nothing
                            ' Registered before Pytanie() because the dialog call blocks until a
                            ' button ends it.
                            Gdy_Otwarte_Okno("Form_Komunikat", Sub(o)
                                                                   ' The label text is kept for the check after the
                                                                   ' call; the leading || of the message shows up there
                                                                   ' as two vbCrLf line breaks.
                                                                   tekst = o.Controls("Label_Tekst").Text
                                                                   ' Only two button texts were given, so no third
                                                                   ' button exists and Controls returns Nothing for
                                                                   ' that name.
                                                                   Assert.Null(o.Controls("Button_3"))
                                                                   Kliknij(o, "Button_1")
                                                               End Sub)
                            ' The first button answers Button_1 of the library's result enum; the
                            ' second is checked below against DialogResult.No.
                            Assert.True(Pytanie() = Module_Komunikat.JK_Komunikat_DialogResult_Enum.Button_1)
                            Assert.Equal(vbCrLf & vbCrLf & "Czy generować wszystkie?", tekst)

                            Gdy_Otwarte_Okno("Form_Komunikat", Sub(o) Kliknij(o, "Button_2"))
                            Assert.Equal(DialogResult.No, Pytanie())

                            ' 4 arguments: one OK button
                            Gdy_Otwarte_Okno("Form_Komunikat", Sub(o) Kliknij(o, "Button_1"))
                            ' With only background, icon, title and text, the dialog still has a
                            ' Button_1 to click.
                            Assert.True(Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Zielony, JK_Funkcje_Graficzne._Ikona.Informacja, "", "||Skopiowano.") = Module_Komunikat.JK_Komunikat_DialogResult_Enum.Button_1)

                            ' closes by itself after the seconds given, with the result given
                            Dim start = Now
                            ' No Gdy_Otwarte_Okno is registered here, so only the timed close can
                            ' end the call, and the result it returns is the DialogResult.Yes
                            ' passed in.
                            Assert.Equal(DialogResult.Yes, Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Tlo_7_CZARNAYCZCONKA, JK_Funkcje_Graficzne._Ikona.Wykrzyknik_3_4, "", "x", "", JK_Funkcje_Graficzne._Button_Ikona.Zaakceptuj, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, False, 1, DialogResult.Yes, 1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing))
                            ' The lower bound of 0.5 s shows the dialog waited rather than
                            ' returning at once; the wide upper bound allows for a slow machine.
                            Assert.InRange((Now - start).TotalSeconds, 0.5, 30)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Okno_ustawien_zapisuje_zmienione_parametry_i_tylko_je()
        ' Guid suffixes make each name unique, so no value stored by an earlier run is read back
        ' in place of a default.
        Dim Tekst As String = "Test UI tekst " & Guid.NewGuid.ToString("N")
        Dim Przelacznik As String = "Test UI przełącznik " & Guid.NewGuid.ToString("N")
        Dim Bez_Zmian As String = "Test UI bez zmian " & Guid.NewGuid.ToString("N")
        Program.Wykonaj(Sub()
                            Dim p = JK_Module1.MyApp_Par_Dodatkowe
                            ' Registers a text parameter, a Tak/Nie switch, and a third parameter
                            ' in another group that the window must leave unstored.
                            p.AddNew(Tekst, "PZ", "Grupa testowa")
                            p.AddNew(Przelacznik, "Tak", "Grupa testowa", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
                            p.AddNew(Bez_Zmian, "A", "Inna grupa")
                            Using f As New Form_Pusta
                                f.Show()
                                ' Set up before the menu click below, which opens the settings
                                ' window.
                                Gdy_Otwarte_Okno("Form_Ustawienia", Sub(o)
                                                                        ' Finds the editor whose Tag equals the parameter
                                                                        ' name among all nested controls; First throws if
                                                                        ' none matches.
                                                                        Dim Edytor = Function(n As String) Wszystkie(o).First(Function(c) n.Equals(c.Tag))
                                                                        CType(Edytor(Tekst), TextBox).Text = "PZK"
                                                                        ' A switch parameter gets a combo listing exactly
                                                                        ' its choices, with the current value selected.
                                                                        Dim lista = CType(Edytor(Przelacznik), ComboBox)
                                                                        Assert.Equal({"Tak", "Nie"}, lista.Items.Cast(Of String).ToArray())
                                                                        Assert.Equal("Tak", lista.SelectedItem)
                                                                        lista.SelectedItem = "Nie"
                                                                        Kliknij(o, "Button_Zapisz")
                                                                    End Sub)
                                f.TSMI_Konfiguracja.PerformClick()
                            End Using
                            ' Both edited values were stored under their own names.
                            Assert.Equal("PZK", JK_Rejestry.Rejestr_Odczytaj(Tekst, False))
                            Assert.Equal("Nie", JK_Rejestry.Rejestr_Odczytaj(Przelacznik, False))
                            ' Registering it again with default B reads back B, which shows the
                            ' window stored no value for the unchanged parameter.
                            p.AddNew(Bez_Zmian, "B", "Inna grupa") ' not stored by the window, so a new default applies
                            Assert.Equal("B", JK_Rejestry.Rejestr_Odczytaj(Bez_Zmian, False))
                            ' Removes the three test parameters from the shared list by their
                            ' common prefix.
                            p.Parametry.RemoveAll(Function(x) x.Nazwa.StartsWith("Test UI "))
                        End Sub)
    End Sub

    Private Shared Function Wszystkie(c As Control) As IEnumerable(Of Control)
        ' Depth-first, recursing through Controls: each control is followed by all of its
        ' descendants.
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Wszystkie(x)))
    End Function

    <Fact>
    Public Sub Blad_trafia_do_logu_i_na_pasek_a_znaczniki_licza_bledy_i_ostrzezenia()
        Program.Wykonaj(Sub()
                            ' Keeps the three error-routing flags so the Finally block can restore
                            ' them for other tests.
                            Dim stare = {JK_Module1._Bledy_Do_Komunikatu, JK_Module1._Bledy_Do_Logu, JK_Module1._Bledy_Do_Statusu}
                            Try
                                ' Clears the counts and the status list so the counts below start
                                ' from zero.
                                Module_Form_Status.Form_Status_Kasuj_Poprzedne_Statusy()
                                ' Errors go to the log and the status bar but not to a dialog, so
                                ' nothing blocks the call below.
                                JK_Module1._Bledy_Do_Komunikatu = False
                                JK_Module1._Bledy_Do_Logu = True
                                JK_Module1._Bledy_Do_Statusu = True
                                Using f As New Form_Pusta
                                    f.Show()
                                    ' The #C prefix does not appear in the status text, which
                                    ' joins the caption and the exception message with ': '.
                                    JK_Module1._Bledy_Obsluga_Komunikatow_Catch("#CBłąd zakładania towaru", New Exception("zły EAN"))
                                    Assert.Equal("Błąd zakładania towaru: zły EAN", f.TSL_Status.Text)
                                End Using
                                ' One error is counted, and the status is flagged as having an
                                ' error.
                                Assert.Equal(1, Module_Form_Status.Form_Status_Bledow)
                                Assert.True(Module_Form_Status.Form_Status_Status_Blad)

                                ' Together these two entries add one warning and no error; the
                                ' prefixes are stripped, and the line break splits the second text
                                ' into the items Koniec and aktualizacji.
                                Module_Form_Status.Form_Status_Dodaj_Opis("#PWykryto różnice", False, "", False, False)
                                Module_Form_Status.Form_Status_Dodaj_Opis("#SKoniec" & vbCrLf & "aktualizacji", False, "", False, False)
                                Assert.Equal(1, Module_Form_Status.Form_Status_Ostrzezen)
                                Assert.Equal(1, Module_Form_Status.Form_Status_Bledow)
                                ' The status window's list is found by name among its nested
                                ' controls.
                                Dim lv = CType(Module_Form_Status.Form_Status_Formatka.Controls.Find("ListView_Status", True)(0), ListView)
                                Assert.True(Module_Form_Status.Form_Status_Formatka.Visible)
                                Assert.Equal({"Błąd zakładania towaru: zły EAN", "Wykryto różnice", "Koniec", "aktualizacji"}, lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                                ' The error entry is shown in red, and the last line of the
                                ' multi-line entry is bold.
                                Assert.Equal(System.Drawing.Color.Red, lv.Items(0).ForeColor)
                                Assert.True(lv.Items(3).Font.Bold)

                                ' an error with _Bledy_Do_Komunikatu shows the dialog with the message
                                JK_Module1._Bledy_Do_Logu = False
                                ' With the dialog on, the next error opens Form_Komunikat, so the
                                ' handler is registered before the call.
                                JK_Module1._Bledy_Do_Komunikatu = True
                                Dim tekst As String = Nothing
                                Gdy_Otwarte_Okno("Form_Komunikat", Sub(o)
                                                                       tekst = o.Controls("Label_Tekst").Text
                                                                       Kliknij(o, "Button_1")
                                                                   End Sub)
                                JK_Module1._Bledy_Obsluga_Komunikatow_Catch("Błąd (Pozycja_Ustaw_wartosc_pola)", New Exception("brak pola"))
                                ' The dialog shows only the exception message, without the
                                ' caption.
                                Assert.Equal("brak pola", tekst)
                                ' The error count is still 1, so this error did not add to it.
                                Assert.Equal(1, Module_Form_Status.Form_Status_Bledow)

                                ' Clearing resets both counters, the error flag and the list
                                ' items.
                                Module_Form_Status.Form_Status_Kasuj_Poprzedne_Statusy()
                                Assert.Equal(0, Module_Form_Status.Form_Status_Bledow + Module_Form_Status.Form_Status_Ostrzezen)
                                Assert.False(Module_Form_Status.Form_Status_Status_Blad)
                                Assert.Equal(0, lv.Items.Count)
                            Finally
                                ' Restores the flags and closes the status window even after a
                                ' failed assertion.
                                JK_Module1._Bledy_Do_Komunikatu = stare(0)
                                JK_Module1._Bledy_Do_Logu = stare(1)
                                JK_Module1._Bledy_Do_Statusu = stare(2)
                                Module_Form_Status.Form_Status_Zamknij_Okno()
                            End Try
                        End Sub)
    End Sub

End Class
