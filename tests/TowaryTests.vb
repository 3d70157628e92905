Imports System.Data.SqlClient
Imports System.Reflection
Imports JK_XML2OPT_PZ

''' <summary>
''' Products, through Form1 as the program starts it, against the sample company: one missing
''' product added for its line (Form3), all missing products of a file added from the list
''' (Form31) or one by one under one login (Form3), a line's unit and quantity edited (Form3),
''' missing products created during an import; the EAN generation and the VAT flags of a new
''' product. Product codes start with T10 and exist only in this class's files
''' (tests/data/towary).
''' </summary>
Public Class TowaryTests

    Private Const Format_XML1 As String = "XML 1 (np. HAGER_invoice_DEMO.XML)"
    Private Const Format_AR As String = "Faktura_XML_AR (np. ARInvoices1000.xml)"

#Region "Pomocnicze"

    Private Shared Function Plik(Nazwa As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "towary", Nazwa)
    End Function

    ''' <summary>
    ''' On the forms' thread: chooses the format and opens the file through Form1's open-file
    ''' dialog, as a user does, and closes the reminder shown after loading.
    ''' </summary>
    Private Shared Sub Wczytaj_Plik(f As Form1, Format As String, Nazwa As String)
        f.ComboBox_TypPliku.SelectedItem = Format
        Assert.Equal(Format, f.ComboBox_TypPliku.Text)
        Dim Komunikaty As List(Of String)
        Using o As New Okna(Plik(Nazwa))
            f.Button_Wczytaj.PerformClick()
            Komunikaty = o.Komunikaty
        End Using
        ' Only the reminder about double clicks follows a load (after the count of documents, when several).
        Assert.True(Komunikaty.Count > 0 AndAlso Komunikaty.Last.Contains("2 x klik") AndAlso
                    Komunikaty.All(Function(k) k.Contains("2 x klik") OrElse k.Contains("Ilość wczytanych dokumentów")), String.Join(" | ", Komunikaty))
        Assert.Equal(Plik(Nazwa), f.OpenFileDialog1.FileName)
        Assert.True(f.DGV_Pozycje.Rows.Count > 0, "Plik " & Nazwa & " nie został wczytany.")
    End Sub

    ''' <summary>Selects the grid row as a click on it does.</summary>
    Private Shared Sub Zaznacz_Wiersz(f As Form1, Indeks As Integer)
        f.DGV_Pozycje.CurrentCell = f.DGV_Pozycje.Rows(Indeks).Cells("DGV_Pozycje_Nazwa")
        Assert.True(f.DGV_Pozycje.Rows(Indeks).Selected)
    End Sub

    Private Shared Function Status(f As Form1, Indeks As Integer) As String
        Return CStr(f.DGV_Pozycje.Rows(Indeks).Cells("DGV_Pozycje_Status").Value)
    End Function

    ''' <summary>Ticks every row of a list grid (JKDGV_Class), as clicks on its tick column do.</summary>
    Private Shared Sub Zaznacz_Wszystkie(Siatka As DataGridView)
        Dim Kolumna As DataGridViewColumn = Siatka.Columns.Cast(Of DataGridViewColumn).FirstOrDefault(Function(c) c.DataPropertyName = "JKDGV_Zaznacz")
        If Kolumna Is Nothing Then Throw New InvalidOperationException("Brak kolumny zaznaczenia: " & String.Join(", ", Siatka.Columns.Cast(Of DataGridViewColumn).Select(Function(c) c.Name & "/" & c.DataPropertyName & "/" & c.HeaderText)))
        Dim Klik As MethodInfo = GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        For Each r As DataGridViewRow In Siatka.Rows
            Klik.Invoke(Siatka, New Object() {New DataGridViewCellEventArgs(Kolumna.Index, r.Index)})
        Next
    End Sub

    ''' <summary>On the forms' thread: a query on the program's connection; @p0, @p1… take Wartosci.</summary>
    Private Shared Function Tabela(Sql As String, ParamArray Wartosci() As Object) As DataTable
        Dim Wynik As New DataTable
        Using Polecenie As New SqlCommand(Sql, JK_Bibliotekax_4.Module_JK_Tabele.Connection_Baza)
            For i As Integer = 0 To Wartosci.Length - 1
                Polecenie.Parameters.AddWithValue("@p" & i, Wartosci(i))
            Next
            Using Adapter As New SqlDataAdapter(Polecenie)
                Adapter.Fill(Wynik)
            End Using
        End Using
        Return Wynik
    End Function

    ''' <summary>The product of this code, with its EAN rows (one row per EAN).</summary>
    Private Shared Function Towar(Kod As String) As DataTable
        Return Tabela("SELECT Twr_Kod, Twr_Nazwa, Twr_EAN, Twr_JM, Twr_Stawka, Twr_Flaga, Twr_StawkaZak, Twr_FlagaZak, Twr_TwGGIDNumer, TwE_EAN, TwE_JM" &
                      " FROM CDN.Towary LEFT OUTER JOIN CDN.TwrEan ON TwE_TwrId = Twr_TwrId WHERE Twr_Kod = @p0", Kod)
    End Function

    ''' <summary>The EAN-13 check digit computed here, independently of the program.</summary>
    Private Shared Function Czy_Poprawny_EAN13(EAN As String) As Boolean
        If EAN Is Nothing OrElse EAN.Length <> 13 OrElse Not EAN.All(AddressOf Char.IsDigit) Then Return False
        Dim Suma As Integer = 0
        For i As Integer = 0 To 11
            Suma += (AscW(EAN(i)) - AscW("0"c)) * If(i Mod 2 = 0, 1, 3)
        Next
        Return (10 - Suma Mod 10) Mod 10 = AscW(EAN(12)) - AscW("0"c)
    End Function

    ''' <summary>
    ''' Runs Akcja (the click that opens a dialog) while answering the windows it opens: a window
    ''' of type T gets Ustaw; every library message is kept and closed with its first button.
    ''' Returns the messages. Form31 pumps messages while it loads and is visible by then; it is
    ''' ready once its grid is set up, the last step of its Load.
    ''' </summary>
    Private Shared Function Z_Oknami(Of T As Form)(Akcja As Action, Ustaw As Action(Of T)) As List(Of String)
        Using o As New Okna()
            o.Gdy(Ustaw, Function(w) Not TypeOf w Is Form31 OrElse CType(CObj(w), Form31).GridController IsNot Nothing)
            Akcja()
            Return o.Komunikaty
        End Using
    End Function

    ''' <summary>Presses OK of Form3, then Cancel when the dialog did not close (so that a failure shows in the asserts).</summary>
    Private Shared Sub OK_Form3(f3 As Form3)
        f3.Button_Zapisz.PerformClick()
        If f3.DialogResult = DialogResult.None Then f3.Button_Zamknij.PerformClick()
    End Sub

    ''' <summary>
    ''' Adds the product of the grid line Indeks through Form3: Ustaw fills the dialog, then OK is
    ''' pressed. No message may appear.
    ''' </summary>
    Private Shared Sub Dodaj_Towar_Przez_Form3(f As Form1, Indeks As Integer, Ustaw As Action(Of Form3))
        Zaznacz_Wiersz(f, Indeks)
        Assert.True(f.Button_DodajTowar.Enabled)
        Assert.Empty(Z_Oknami(Of Form3)(Sub() f.Button_DodajTowar.PerformClick(),
                                        Sub(f3)
                                            Ustaw(f3)
                                            OK_Form3(f3)
                                        End Sub))
    End Sub

#End Region

    <Fact>
    Public Sub Dodanie_towaru_dla_brakujacej_pozycji_po_ktorym_pozycja_pasuje()
        Dim f As Form1 = Program.Form1()
        Program.Wykonaj(Sub()
                            Wczytaj_Plik(f, Format_XML1, "jeden_brak.xml")
                            Assert.Equal("brak w OPT", Status(f, 0))

                            Dim Tytul As String = ""
                            Dodaj_Towar_Przez_Form3(f, 0, Sub(f3)
                                                              Tytul = f3.Text
                                                              f3.TreeView_Grupy.SelectedNode = f3.TreeView_Grupy.Nodes.Find("5", True)(0)
                                                          End Sub)

                            Assert.Equal("Edycja pozycji: Klucz płaski 17 mm", Tytul)
                            ' The line is matched to the new product at once.
                            Assert.Equal("T10-KLUCZ-17", Status(f, 0))
                            Assert.Equal("T10-KLUCZ-17", JK_Module_XML2OPT_PZ.JK_Dokument.Pozycje(0).Mapowania_Wartosc_OPT)

                            Dim t As DataTable = Towar("T10-KLUCZ-17")
                            Assert.Equal(1, t.Rows.Count)
                            Assert.Equal("Klucz płaski 17 mm", t.Rows(0)("Twr_Nazwa"))
                            Assert.Equal("5909990100017", t.Rows(0)("Twr_EAN"))
                            Assert.Equal("SZT", t.Rows(0)("Twr_JM"))
                            Assert.Equal(8.0, CDbl(t.Rows(0)("Twr_Stawka")))
                            Assert.Equal(2, CInt(t.Rows(0)("Twr_Flaga")))
                            Assert.Equal(5, CInt(t.Rows(0)("Twr_TwGGIDNumer")))
                            Assert.Equal("5909990100017", t.Rows(0)("TwE_EAN"))
                            Assert.Equal("SZT", t.Rows(0)("TwE_JM"))

                            ' Read again, the file's line finds the product in Optima.
                            Wczytaj_Plik(f, Format_XML1, "jeden_brak.xml")
                            Assert.Equal("T10-KLUCZ-17", Status(f, 0))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Dodanie_wszystkich_brakujacych_towarow_pliku_z_listy_z_wybrana_grupa_i_jednostka()
        Dim f As Form1 = Program.Form1()
        Program.Wykonaj(Sub()
                            Wczytaj_Plik(f, Format_XML1, "lista_brakow.xml")
                            Assert.Equal({"brak w OPT", "HERB-CZARNA-100", "brak w OPT"}, {Status(f, 0), Status(f, 1), Status(f, 2)})
                            Zaznacz_Wiersz(f, 0)
                            Assert.True(f.Button_DodajTowar_Wiele.Enabled)

                            Dim Na_Liscie As New List(Of String)
                            Assert.Empty(Z_Oknami(Of Form31)(Sub() f.Button_DodajTowar_Wiele.PerformClick(),
                                                             Sub(f31)
                                                                 ' The file's group (here the main group 0) is chosen on opening.
                                                                 Assert.Equal("0", f31.TreeView_Grupy.SelectedNode?.Name)
                                                                 For Each r As DataGridViewRow In f31.DGV_Towary.Rows
                                                                     Na_Liscie.Add(CStr(r.Cells("KodTowaru").Value))
                                                                 Next
                                                                 Zaznacz_Wszystkie(f31.DGV_Towary)
                                                                 ' The list's own refresh button reads the list again and keeps the ticks.
                                                                 f31.Button_Odswiez.PerformClick()
                                                                 Assert.Equal(2, f31.GridController.GetChecked_Dictionary.Count)
                                                                 Assert.True(f31.Button_Zapisz.Enabled)
                                                                 f31.JK_CheckBox12.Checked = True
                                                                 f31.ComboBox_JM.SelectedValue = "KG"
                                                                 f31.JK_CheckBox10.Checked = True
                                                                 f31.TreeView_Grupy.SelectedNode = f31.TreeView_Grupy.Nodes.Find("4", True)(0)
                                                                 f31.Button_Zapisz.PerformClick()
                                                                 If f31.DialogResult = DialogResult.None Then f31.Button_Zamknij.PerformClick()
                                                             End Sub))

                            Assert.Equal({"T10-LISTA-1", "T10-LISTA-2"}, Na_Liscie.ToArray)
                            For Each Kod As String In {"T10-LISTA-1", "T10-LISTA-2"}
                                Dim t As DataTable = Towar(Kod)
                                Assert.Equal(1, t.Rows.Count)
                                Assert.Equal("KG", t.Rows(0)("Twr_JM"))
                                Assert.Equal(4, CInt(t.Rows(0)("Twr_TwGGIDNumer")))
                                Assert.Equal(t.Rows(0)("Twr_EAN"), t.Rows(0)("TwE_EAN"))
                                Assert.Equal("KG", t.Rows(0)("TwE_JM"))
                            Next
                            Assert.Equal("5909990100024", Towar("T10-LISTA-1").Rows(0)("TwE_EAN"))
                            Assert.Equal("5909990100031", Towar("T10-LISTA-2").Rows(0)("TwE_EAN"))

                            ' The document was decoded again: every line now matches.
                            Assert.Equal({"T10-LISTA-1", "HERB-CZARNA-100", "T10-LISTA-2"}, {Status(f, 0), Status(f, 1), Status(f, 2)})
                            Assert.Equal(0, f._numer_aktualnego_dokumentu)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Dodanie_brakujacych_towarow_szczegolowo_pod_jednym_logowaniem()
        Dim f As Form1 = Program.Form1()
        Program.Wykonaj(Sub()
                            Wczytaj_Plik(f, Format_XML1, "szczegolowo.xml")
                            Zaznacz_Wiersz(f, 0)
                            Assert.True(f.ToolStripMenuItem2.Enabled)

                            ' Form3 opens once for each missing line; the caller's login serves both.
                            Dim Otwarte As New List(Of String)
                            Assert.Empty(Z_Oknami(Of Form3)(Sub() f.ToolStripMenuItem2.PerformClick(),
                                                            Sub(f3)
                                                                Otwarte.Add(f3.TextBox_Kod.Text)
                                                                Assert.NotNull(JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Login)
                                                                OK_Form3(f3)
                                                            End Sub))

                            Assert.Equal({"T10-SZCZ-1", "T10-SZCZ-2"}, Otwarte.ToArray)
                            Assert.Equal({"T10-SZCZ-1", "HERB-CZARNA-100", "T10-SZCZ-2"}, {Status(f, 0), Status(f, 1), Status(f, 2)})
                            Assert.Equal("5909990100048", Towar("T10-SZCZ-1").Rows(0)("TwE_EAN"))
                            Assert.Equal("5909990100055", Towar("T10-SZCZ-2").Rows(0)("TwE_EAN"))
                            ' The batch's login ends after the last line.
                            Assert.Null(JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Login)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Edycja_jednostki_i_ilosci_pozycji()
        Dim f As Form1 = Program.Form1()
        Program.Wykonaj(Sub()
                            ' The line gives only the EAN of the coffee's carton unit.
                            Wczytaj_Plik(f, Format_XML1, "edycja.xml")
                            Assert.Equal("KAWA-ARAB-1KG", Status(f, 0))
                            Assert.Equal("OPAK (6/1)", CStr(f.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_JM").Value))
                            Zaznacz_Wiersz(f, 0)
                            Assert.True(f.Button_Edytuj.Enabled)

                            Dim Jednostki As New List(Of String)
                            Dim Wybrana As String = ""
                            Assert.Empty(Z_Oknami(Of Form3)(Sub() f.Button_Edytuj.PerformClick(),
                                                            Sub(f3)
                                                                Jednostki.AddRange(f3.ComboBox_JM.Items.Cast(Of Object).Select(Function(x) CStr(x)))
                                                                Wybrana = f3.ComboBox_JM.Text
                                                                f3.ComboBox_JM.Text = "SZT (1/1)"
                                                                f3.NumericUpDown_Ilosc.Value = 12
                                                                f3.NumericUpDown_Cena.Value = 62.5D
                                                                OK_Form3(f3)
                                                            End Sub))

                            Assert.Equal({"SZT (1/1)", "OPAK (6/1)"}, Jednostki.ToArray)
                            Assert.Equal("OPAK (6/1)", Wybrana)
                            Assert.Equal("SZT (1/1)", CStr(f.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_JM").Value))
                            Assert.Equal("12", CStr(f.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_IloscCena").Value).Split(ChrW(13))(0))
                            Assert.Equal(CStr(62.5), CStr(f.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_IloscCena").Tag))
                            Dim Pozycja As JK_Module_XML2OPT_PZ.InvoiceLine = JK_Module_XML2OPT_PZ.JK_Dokument.Pozycje(0)
                            Assert.Equal("SZT", Pozycja.JM)
                            Assert.Equal(12.0, Pozycja.Ilosc)
                            Assert.Equal(62.5, Pozycja.Cena)
                            ' The product itself is not changed.
                            Assert.Equal("KAWA-ARAB-1KG", Status(f, 0))
                            Assert.Equal(2, Towar("KAWA-ARAB-1KG").Rows.Count)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Generowanie_EAN_dla_nowych_towarow_daje_kolejne_poprawne_kody()
        Dim f As Form1 = Program.Form1()
        Program.Wykonaj(Sub()
                            Wczytaj_Plik(f, Format_XML1, "ean.xml")
                            Dim EAN1 As String = "", Kod1 As String = "", EAN2 As String = ""
                            Dim Przenies_Wlaczony As Boolean = True

                            Dodaj_Towar_Przez_Form3(f, 0, Sub(f3)
                                                              ' No EAN in the file: the EAN cannot be moved to the code yet.
                                                              Przenies_Wlaczony = f3.Button_Przenies_EAN_do_Kodu.Enabled
                                                              f3.Button_GenerujEAN.PerformClick()
                                                              EAN1 = f3.TextBox_EAN.Text
                                                              f3.Button_Przenies_EAN_do_Kodu.PerformClick()
                                                              Kod1 = f3.TextBox_Kod.Text
                                                          End Sub)
                            Dodaj_Towar_Przez_Form3(f, 1, Sub(f3)
                                                              f3.Button_GenerujEAN.PerformClick()
                                                              EAN2 = f3.TextBox_EAN.Text
                                                          End Sub)

                            Assert.False(Przenies_Wlaczony)
                            Assert.True(Czy_Poprawny_EAN13(EAN1), EAN1)
                            Assert.True(Czy_Poprawny_EAN13(EAN2), EAN2)
                            Assert.StartsWith("2", EAN1)
                            Assert.True(EAN1 > "2000000000008", EAN1)
                            Assert.Equal(EAN1, Kod1)
                            ' The next one follows the EAN just saved.
                            Assert.Equal(CLng(EAN1.Substring(0, 12)) + 1, CLng(EAN2.Substring(0, 12)))

                            Dim t1 As DataTable = Towar(EAN1)
                            Assert.Equal(1, t1.Rows.Count)
                            Assert.Equal("Taśma izolacyjna czarna", t1.Rows(0)("Twr_Nazwa"))
                            Assert.Equal(EAN1, t1.Rows(0)("Twr_EAN"))
                            Assert.Equal(EAN1, t1.Rows(0)("TwE_EAN"))
                            Dim t2 As DataTable = Towar("T10-EAN-2")
                            Assert.Equal(1, t2.Rows.Count)
                            Assert.Equal(EAN2, t2.Rows(0)("TwE_EAN"))
                            Assert.Equal(EAN1, Status(f, 0))
                            Assert.Equal("T10-EAN-2", Status(f, 1))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Stawka_VAT_nowego_towaru_ustawia_flage_ZW_NP_albo_stawke()
        Dim f As Form1 = Program.Form1()
        Program.Wykonaj(Sub()
                            Wczytaj_Plik(f, Format_XML1, "vat.xml")
                            Dim Stawki As New List(Of String)
                            Dodaj_Towar_Przez_Form3(f, 0, Sub(f3)
                                                              Stawki.AddRange(f3.ComboBox_StawkaVAT.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("Stawka"))))
                                                              f3.ComboBox_StawkaVAT.Text = "zw"
                                                          End Sub)
                            Dodaj_Towar_Przez_Form3(f, 1, Sub(f3) f3.ComboBox_StawkaVAT.Text = "np")
                            Dodaj_Towar_Przez_Form3(f, 2, Sub(f3) f3.ComboBox_StawkaVAT.Text = "8")

                            ' The Polish rates of the company's configuration (CDN.Konfig).
                            Assert.Equal({"0", "23", "5", "8", "np", "zw"}, Stawki.OrderBy(Function(s) s, StringComparer.Ordinal).ToArray)
                            For Each Oczekiwane In {Tuple.Create("T10-VAT-ZW", 0.0, 1), Tuple.Create("T10-VAT-NP", 0.0, 4), Tuple.Create("T10-VAT-8", 8.0, 2)}
                                Dim t As DataTable = Towar(Oczekiwane.Item1)
                                Assert.Equal(1, t.Rows.Count)
                                Assert.Equal(Oczekiwane.Item2, CDbl(t.Rows(0)("Twr_Stawka")))
                                Assert.Equal(Oczekiwane.Item3, CInt(t.Rows(0)("Twr_Flaga")))
                                Assert.Equal(Oczekiwane.Item2, CDbl(t.Rows(0)("Twr_StawkaZak")))
                                Assert.Equal(Oczekiwane.Item3, CInt(t.Rows(0)("Twr_FlagaZak")))
                            Next
                        End Sub)
    End Sub

    <Fact>
    Public Sub Brakujace_towary_zakladane_podczas_importu_wszystkich_dokumentow()
        Dim f As Form1 = Program.Form1()
        Program.Wykonaj(Sub()
                            ' As with the settings "Czy generować PZ z dokumentu ZD" and "Włącz
                            ' generowanie dokumentu sprzedaży" set to Nie: only the PZ is made.
                            Dim Sprzedaz As Boolean = JK_Module_XML2OPT_PZ.Wlacz_generowanie_dokumentu_sprzedazy
                            Dim Z_ZD As Boolean = f._Czy_Kontrola_z_ZD
                            JK_Module_XML2OPT_PZ.Wlacz_generowanie_dokumentu_sprzedazy = False
                            f._Czy_Kontrola_z_ZD = False
                            Try
                                Wczytaj_Plik(f, Format_AR, "import_dwa.xml")
                                Assert.Equal(2, JK_Module_XML2OPT_PZ.JK_Dokumenty.Count)

                                Dim Komunikaty As List(Of String)
                                Dim Listy As New List(Of Integer)
                                Using o As New Okna()
                                    ' "Wszystkie", "Tak, zakładaj towary", and OK for the demo notice: the first button.
                                    o.Gdy(Of Form31)(Sub(f31)
                                                         Listy.Add(f31.DGV_Towary.Rows.Count)
                                                         If f31.DGV_Towary.Rows.Count = 0 Then
                                                             f31.Button_Zamknij.PerformClick()
                                                         Else
                                                             Zaznacz_Wszystkie(f31.DGV_Towary)
                                                             f31.JK_CheckBox12.Checked = True
                                                             f31.ComboBox_JM.SelectedValue = "SZT"
                                                             f31.Button_Zapisz.PerformClick()
                                                             If f31.DialogResult = DialogResult.None Then f31.Button_Zamknij.PerformClick()
                                                         End If
                                                     End Sub, Function(f31) f31.GridController IsNot Nothing)
                                    f.Button_Zapisz.PerformClick()
                                    Komunikaty = o.Komunikaty
                                End Using

                                Assert.Contains(Komunikaty, Function(k) k.Contains("Czy zakładać automatycznie brakujące towary?"))
                                Assert.DoesNotContain(Komunikaty, Function(k) k.Contains("nie są zamapowane"))
                                ' The list shows the missing products of both documents once; for the second
                                ' document nothing is missing any more.
                                Assert.Equal({3, 0}, Listy.ToArray)
                                For Each Kod As String In {"T10-IMP-A1", "T10-IMP-A2", "T10-IMP-B1"}
                                    Dim t As DataTable = Towar(Kod)
                                    Assert.Equal(1, t.Rows.Count)
                                    Assert.Equal("SZT", t.Rows(0)("Twr_JM"))
                                Next
                                Dim PZ As DataTable = Tabela("SELECT TrN_NumerObcy, TrE_TwrKod FROM CDN.TraNag INNER JOIN CDN.TraElem ON TrE_TrNId = TrN_TrNID" &
                                                            " WHERE TrN_NumerObcy IN (@p0, @p1) ORDER BY TrN_NumerObcy, TrE_TwrKod", "T10/IMP/1", "T10/IMP/2")
                                Assert.Equal({"T10/IMP/1 T10-IMP-A1", "T10/IMP/1 T10-IMP-A2", "T10/IMP/2 T10-IMP-B1"},
                                             PZ.Rows.Cast(Of DataRow).Select(Function(r) r("TrN_NumerObcy") & " " & r("TrE_TwrKod")).ToArray)
                            Finally
                                JK_Module_XML2OPT_PZ.Wlacz_generowanie_dokumentu_sprzedazy = Sprzedaz
                                f._Czy_Kontrola_z_ZD = Z_ZD
                            End Try
                        End Sub)
    End Sub

End Class
