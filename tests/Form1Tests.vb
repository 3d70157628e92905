Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports JK_Bibliotekax_4
Imports JK_XML2OPT_PZ

''' <summary>
''' The main window's jobs, each driven on the window the
''' program starts (Program.Form1) as a user drives it, against the stand-in with the sample company
''' and the files of tests/data/form1; then the rules Dekodowanie_Dokumentu decodes a document by.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Format names exactly as the format combo shows them, since Wybierz_Format finds the entry by
    ''' its text.
    ''' </summary>
    Private Const Format_AB As String = "AB SPÓŁKA AKCYJNA (np. I1720841.xml)"      ' format id 4
    Private Const Format_AR As String = "Faktura_XML_AR (np. ARInvoices1000.xml)"   ' format id 50, several invoices per file
    ''' <summary>
    ''' Status text of a line matched to no product.
    ''' </summary>
    Private Const Brak As String = "brak w OPT"
    ''' <summary>
    ''' Contractor label expected for the sample file's supplier: code in brackets, then the name.
    ''' </summary>
    Private Const HURTPOL As String = "[HURTPOL] Hurtownia Spożywcza HURTPOL Sp. z o.o."
    ''' <summary>
    ''' Contractor label shown when the file's supplier is not found.
    ''' </summary>
    Private Const NIEOKRESLONY As String = "Brak kontrahenta w Optimie, użyję: !NIEOKREŚLONY!"

#Region "Pomocnicze"

    ''' <summary>Answers, during each test, the windows no Okna of the test itself answers.</summary>
    Private Straz As Okna

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own Straz, created on the
    ''' forms' thread.
    ''' </summary>
    Public Sub New()
        Program.Wykonaj(Sub() Straz = New Okna())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposed on the same thread when the test ends.
        Program.Wykonaj(Sub() Straz.Dispose())
    End Sub

    Private Shared Function Rejestry_Odczytaj(Klucz As String) As String
        ' Reads a setting the window also reads and writes. Tests compare against it, or save it
        ' back around their changes.
        Return JK_Rejestry.Rejestr_Odczytaj(Klucz, False)
    End Function

    Private Shared Function Plik(Nazwa As String) As String
        ' Sample files sit under data/form1 next to the test assembly.
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "form1", Nazwa)
    End Function

    ''' <summary>Runs Funkcja on the forms' thread and returns its result.</summary>
    Private Shared Function Na_Oknie(Of T)(Funkcja As Func(Of T)) As T
        ' Wynik is captured by the lambda and read after Program.Wykonaj returns, so this relies
        ' on Wykonaj waiting for the delegate to finish.
        Dim Wynik As T = Nothing
        Program.Wykonaj(Sub() Wynik = Funkcja())
        Return Wynik
    End Function

    ''' <summary>The SQL database name of the company chosen in the window.</summary>
    Private Shared Function Baza(Okno As Form1) As String
        ' Each item of the company combo is a Baza_Item whose Value is the SQL database name.
        Return CType(Okno.ComboBox_Bazy_Wielofirmowosc.SelectedItem, JK_Wielofirmowosc_Module.Baza_Item).Value
    End Function

    Private Shared Function Indeks_Bazy(Okno As Form1, Nazwa As String) As Integer
        For i As Integer = 0 To Okno.ComboBox_Bazy_Wielofirmowosc.Items.Count - 1
            ' Compares Value rather than the shown text, so "CDN_Demo2" finds the item shown as
            ' "DEMO2;CDN_Demo2".
            If CType(Okno.ComboBox_Bazy_Wielofirmowosc.Items(i), JK_Wielofirmowosc_Module.Baza_Item).Value = Nazwa Then Return i
        Next
        ' -1 when no item matches; setting SelectedIndex to -1 clears the selection.
        Return -1
    End Function

    Private Shared Sub Wybierz_Format(Okno As Form1, Format As String)
        ' A format missing from the list gives IndexOf -1 and clears the choice. A real change
        ' also drops any file loaded before.
        Okno.ComboBox_TypPliku.SelectedIndex = Okno.ComboBox_TypPliku.Items.IndexOf(Format)
    End Sub

    ''' <summary>
    ''' Wczytaj as a user does it: the format chosen in the combo, the button clicked, the file
    ''' picked in the file dialog, every message closed with its first button. Returns the messages.
    ''' </summary>
    Private Shared Function Wczytaj(Okno As Form1, Format As String, Nazwa As String) As List(Of String)
        ' Filled on the forms' thread and returned once Wykonaj has finished.
        Dim Teksty As New List(Of String)
        Program.Wykonaj(Sub()
                            Wybierz_Format(Okno, Format)
                            ' An Okna given a path answers the file dialog with that path and
                            ' closes each message with its first button.
                            Using o As New Okna(Plik(Nazwa))
                                Okno.Button_Wczytaj.PerformClick()
                                ' The texts are copied before the Okna is disposed at End Using.
                                Teksty.AddRange(o.Komunikaty)
                            End Using
                        End Sub)
        Return Teksty
    End Function

    Private Shared Function Komorka(Okno As Form1, Wiersz As Integer, Kolumna As String) As String
        ' Concatenating with "" makes an empty cell read as "".
        Return CStr(Okno.DGV_Pozycje.Rows(Wiersz).Cells(Kolumna).Value & "")
    End Function

    Private Shared Function Statusy(Okno As Form1) As String()
        ' One status text per grid row, in grid order, read on the forms' thread.
        Return Na_Oknie(Function() Okno.DGV_Pozycje.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("DGV_Pozycje_Status").Value & "")).ToArray)
    End Function

    Private Shared Function Kolor_Statusu(Okno As Form1, Wiersz As Integer) As Color
        ' The status cell's own style colour, not the row's.
        Return Na_Oknie(Function() Okno.DGV_Pozycje.Rows(Wiersz).Cells("DGV_Pozycje_Status").Style.BackColor)
    End Function

    ''' <summary>A click on a grid cell: it becomes the current cell, which selects it (its row in DGV_Pozycje).</summary>
    Private Shared Sub Kliknij_Komorke(Siatka As DataGridView, Wiersz As Integer, Kolumna As String)
        ' Setting CurrentCell moves the current cell there and selects it, so the window's code
        ' sees the same current row a click would give.
        Siatka.CurrentCell = Siatka.Rows(Wiersz).Cells(Kolumna)
    End Sub

    ''' <summary>
    ''' Program.Gdy_Otwarte with Akcja's failure kept (a failure on a timer tick would end the
    ''' forms' loop) and closing the window; Sprawdz throws it.
    ''' </summary>
    Private NotInheritable Class Gdy_Otwarte_Form4
        ''' <summary>
        ''' The failure Akcja threw, kept until Sprawdz.
        ''' </summary>
        Private Blad As Exception
        Public Sub New(Akcja As Action(Of Form4))
            ' Registers the wrapper for the next Form4 that opens; Akcja runs while that dialog is
            ' open.
            Program.Gdy_Otwarte(Of Form4)(Sub(f)
                                              Try
                                                  Akcja(f)
                                              Catch ex As Exception
                                                  Blad = ex
                                                  ' Closing the dialog lets the click that opened it
                                                  ' return, so the test does not hang on an open
                                                  ' window.
                                                  f.Close()
                                              End Try
                                          End Sub)
        End Sub
        Public Sub Sprawdz()
            ' Rethrown wrapped, with the dialog's error as the inner exception; when Akcja
            ' finished normally, nothing happens.
            If Blad IsNot Nothing Then Throw New Exception("Form4: " & Blad.Message, Blad)
        End Sub
    End Class

    ''' <summary>A double click on a grid cell: the grid raises CellDoubleClick for it.</summary>
    Private Shared Sub Dwuklik(Siatka As DataGridView, Wiersz As Integer, Kolumna As String)
        Kliknij_Komorke(Siatka, Wiersz, Kolumna)
        ' OnCellDoubleClick is protected, so reflection calls it with the column index and row.
        ' This raises CellDoubleClick as the grid does for a real double click, with no mouse
        ' input.
        GetType(DataGridView).GetMethod("OnCellDoubleClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(Siatka, New Object() {New DataGridViewCellEventArgs(Siatka.Columns(Kolumna).Index, Wiersz)})
    End Sub

    ''' <summary>Filters the product list by Tekst and clicks its first row, as a user picks a product.</summary>
    Private Shared Sub Wybierz_Towar(Okno As Form1, Tekst As String)
        ' The filter button applies the text; then row 0 of the filtered products is made current,
        ' so Tekst must match at least one product.
        Okno.TextBox2.Text = Tekst
        Okno.Button_Towary_Filtruj.PerformClick()
        Kliknij_Komorke(Okno.DGV_Towary, 0, "Towar")
    End Sub

    Private Shared Function Polecenie(Sql As String, ParamArray Parametry() As Object) As SqlCommand
        ' Runs on the library's shared connection, so it reaches whichever database the window is
        ' on and must run on the forms' thread, as every caller here does.
        Dim k As New SqlCommand(Sql, Module_JK_Tabele.Connection_Baza)
        For i As Integer = 0 To Parametry.Length - 1
            ' Unlike Wykonaj_SQL, values are added as given; no caller here passes Nothing.
            k.Parameters.AddWithValue("@p" & i, Parametry(i))
        Next
        Return k
    End Function

    ''' <summary>The Optima codes the table JK_XML2OPT_PZ_Mapowania maps the file code to in the format.</summary>
    Private Shared Function Mapowania(Format As Integer, Kod_Z_Pliku As String) As List(Of String)
        Return Na_Oknie(Function()
                            Dim Kody As New List(Of String)
                            ' Type-1 rows of the format whose file code matches; Wartosc2 holds
                            ' the product code.
                            Using k = Polecenie("SELECT JK_XML2OPT_PZ_Mapowania_Wartosc2 FROM JK_XML2OPT_PZ_Mapowania WHERE JK_XML2OPT_PZ_Mapowania_Format = @p0 AND JK_XML2OPT_PZ_Mapowania_Typ = 1 AND JK_XML2OPT_PZ_Mapowania_Wartosc1 = @p1", Format, Kod_Z_Pliku)
                                Using r = k.ExecuteReader()
                                    While r.Read()
                                        ' Each matching row adds one code, so duplicate mappings
                                        ' would appear twice.
                                        Kody.Add(r.GetString(0))
                                    End While
                                End Using
                            End Using
                            Return Kody
                        End Function)
    End Function

    Private Shared Sub Usun_Mapowania(Kod_Z_Pliku As String)
        Program.Wykonaj(Sub()
                            ' Removes every row with this file code, whatever its format and type.
                            Using k = Polecenie("DELETE FROM JK_XML2OPT_PZ_Mapowania WHERE JK_XML2OPT_PZ_Mapowania_Wartosc1 = @p0", Kod_Z_Pliku)
                                k.ExecuteNonQuery()
                            End Using
                        End Sub)
    End Sub

#End Region

#Region "Zadania okna głównego"

    <Fact>
    Public Sub Start_pokazuje_firme_formaty_magazyny_i_towary()
        ' Program.Form1 returns the window the program started; every read of its controls happens
        ' inside Program.Wykonaj.
        Dim okno = Program.Form1()
        Program.Wykonaj(Sub()
                            Assert.StartsWith("Import PZ z XML [DEMO ver.", okno.Text)
                            ' _load is False once start-up has finished.
                            Assert.False(okno._load)
                            Assert.Equal("CDN_Demo", Baza(okno))
                            ' Items show as "name;database", one per active company, CDN_Demo
                            ' first.
                            Assert.Equal(New String() {"DEMO;CDN_Demo", "DEMO2;CDN_Demo2"}, okno.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of Object).Select(Function(i) i.ToString).ToArray)
                            Assert.Contains(Format_AB, okno.ComboBox_TypPliku.Items.Cast(Of String))
                            ' The chosen format is the index stored for CDN_Demo.
                            Assert.Equal(CInt(Rejestry_Odczytaj("Wybrany typ pliku CDN_Demo")), okno.ComboBox_TypPliku.SelectedIndex)
                            Assert.Equal(New String() {"[MAG] Magazyn główny", "[MAG2] Magazyn pomocniczy"}, okno.ComboBox_Magazyn.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("nazwa"))).ToArray)
                            ' the product list of the company, codes first in each cell
                            Dim kody = okno.DGV_Towary.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("Towar").Value & "").Split(ChrW(13))(0)).ToList
                            Assert.Contains("KAWA-ARAB-1KG", kody)
                            Assert.Contains("PAPIER-A4-80", kody)
                            ' The three document kinds the window can generate, in combo order.
                            Assert.Equal(New String() {"FA - Faktura sprzedaży", "WZ - Wydanie Zewnętrzne", "RO - Rezerwacja Odbiorcy"}, okno.ComboBox_GenerujDokument.Items.Cast(Of String).ToArray)
                            Assert.StartsWith("Rozpocznij import dokumentu PZ", okno.Button_Zapisz.Text)
                            Assert.True(JK_Module_XML2OPT_PZ.Czy_umozliwic_mapowania_towarow)
                            ' every unit of the company is in the unit mapping
                            Assert.Contains("#OPAK^OPAK", JK_Rejestry.Rejestr_Odczytaj("Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", False))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Start_po_wylaczeniu_formatu_gdy_zapamietany_byl_ostatni()
        Dim okno = Program.Form1()
        ' Format switches are stored as a comma-separated list of 0s and 1s, one per format in
        ' list order.
        Dim flagi = Rejestry_Odczytaj("Ustawienia formatów"), wybrany = Rejestry_Odczytaj("Wybrany typ pliku CDN_Demo")
        ' Index of the last format while every format is on.
        Dim ostatni = Na_Oknie(Function() okno.ComboBox_TypPliku.Items.Count - 1)
        ' The first format must be on for switching it off below to shorten the list.
        Assert.StartsWith("1,", flagi)
        Try
            ' Stores the last index as CDN_Demo's choice.
            JK_Rejestry.Rejestr_Zapisz("Wybrany typ pliku CDN_Demo", CStr(ostatni), False)
            ' Switches the first format off by replacing its leading 1 with 0.
            JK_Rejestry.Rejestr_Zapisz("Ustawienia formatów", "0" & flagi.Substring(1), False)
            Program.Wykonaj(Sub()
                                ' A fresh window reads both settings as it starts; Using disposes
                                ' it afterwards.
                                Using f As New Form1
                                    f.Show()
                                    Assert.False(f._load)
                                    ' With one format fewer, the stored index is one past the end,
                                    ' and the window falls back to the new last item: with 10
                                    ' formats the stored 9 becomes 8.
                                    Assert.Equal(ostatni - 1, f.ComboBox_TypPliku.SelectedIndex)
                                End Using
                            End Sub)
        Finally
            ' Both settings go back in the Finally, even after a failed assertion.
            JK_Rejestry.Rejestr_Zapisz("Ustawienia formatów", flagi, False)
            JK_Rejestry.Rejestr_Zapisz("Wybrany typ pliku CDN_Demo", wybrany, False)
        End Try
    End Sub

    <Fact>
    Public Sub Zmiana_firmy_w_demo_przywraca_magazyn_i_format_zapamietane_dla_firmy()
        Dim okno = Program.Form1()
        ' A file is loaded first, so the company switch has something to drop.
        Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
        Program.Wykonaj(Sub()
                            Dim demo = Indeks_Bazy(okno, "CDN_Demo"), demo2 = Indeks_Bazy(okno, "CDN_Demo2")
                            ' CDN_Demo's choices at the start, compared after switching back.
                            Dim format_demo = okno.ComboBox_TypPliku.SelectedIndex, magazyn_demo = okno.ComboBox_Magazyn.SelectedIndex
                            Try
                                okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = demo2
                                ' the loaded file is dropped; the demo stays on its one connection
                                Assert.Equal(0, okno.DGV_Pozycje.Rows.Count)
                                Assert.Empty(JK_Module_XML2OPT_PZ.JK_Dokumenty)
                                Assert.False(okno.Button_Zapisz.Enabled)
                                Assert.Equal("CDN_Demo", Module_JK_Tabele.Connection_Baza.Database)
                                ' The warehouse list still has its two entries.
                                Assert.Equal(2, okno.ComboBox_Magazyn.Items.Count)
                                ' choices made now are kept for DEMO2
                                Wybierz_Format(okno, Format_AR)
                                ' With two warehouses, 1 - index swaps 0 and 1, so this always
                                ' picks the other one.
                                okno.ComboBox_Magazyn.SelectedIndex = 1 - magazyn_demo
                                ' Back on CDN_Demo, its own stored format and warehouse return.
                                okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = demo
                                Assert.Equal(format_demo, okno.ComboBox_TypPliku.SelectedIndex)
                                Assert.Equal(magazyn_demo, okno.ComboBox_Magazyn.SelectedIndex)
                                ' DEMO2 gets back what was chosen while it was active.
                                okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = demo2
                                Assert.Equal(Format_AR, okno.ComboBox_TypPliku.Text)
                                Assert.Equal(1 - magazyn_demo, okno.ComboBox_Magazyn.SelectedIndex)
                            Finally
                                ' Back to CDN_Demo in the Finally, even after a failed assertion.
                                okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = demo
                            End Try
                            Assert.Equal(format_demo, okno.ComboBox_TypPliku.SelectedIndex)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Zmiana_firmy_gdy_zapamietane_pozycje_sa_poza_lista()
        Dim okno = Program.Form1()
        Program.Wykonaj(Sub()
                            Dim typy = okno.ComboBox_TypPliku.Items.Count
                            ' stored while the lists were longer: a warehouse since deactivated, formats since switched off
                            JK_Rejestry.Rejestr_Zapisz("Wybrany magazyn CDN_Demo2", "2", False)
                            ' typy is one past the last valid index.
                            JK_Rejestry.Rejestr_Zapisz("Wybrany typ pliku CDN_Demo2", CStr(typy), False)
                            Try
                                okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = Indeks_Bazy(okno, "CDN_Demo2")
                                ' Out-of-range stored indexes fall back to the last entry:
                                ' warehouse 2 of two becomes 1, and format typy becomes typy - 1.
                                Assert.Equal(1, okno.ComboBox_Magazyn.SelectedIndex)
                                Assert.Equal(typy - 1, okno.ComboBox_TypPliku.SelectedIndex)
                            Finally
                                ' First back to CDN_Demo, then DEMO2's stored choices are set to
                                ' the first entries.
                                okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = Indeks_Bazy(okno, "CDN_Demo")
                                JK_Rejestry.Rejestr_Zapisz("Wybrany magazyn CDN_Demo2", "0", False)
                                JK_Rejestry.Rejestr_Zapisz("Wybrany typ pliku CDN_Demo2", "0", False)
                            End Try
                        End Sub)
    End Sub

    <Fact>
    Public Sub Zmiana_firmy_za_licencja_laczy_z_baza_wybranej_firmy()
        Dim okno = Program.Form1()
        Program.Wykonaj(Sub()
                            Dim demo = Indeks_Bazy(okno, "CDN_Demo"), demo2 = Indeks_Bazy(okno, "CDN_Demo2")
                            ' The licence number is put back in the Finally.
                            Dim licencja = Module_JK_Licencja._Licencja_WersjaNr
                            ' Made outside Using, so its messages can still be read after Dispose
                            ' in the Finally.
                            Dim o As New Okna()
                            Try
                                ' With licence number 2 the company switch connects to the chosen
                                ' database, unlike the demo switch in the tests above.
                                Module_JK_Licencja._Licencja_WersjaNr = 2
                                okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = demo2
                                ' No message window during the switch.
                                Assert.Empty(o.Komunikaty)
                                Assert.Equal("CDN_Demo2", Module_JK_Tabele.Connection_Baza.Database)
                                ' the mapping table is made in the new database, the products are its own
                                Assert.Equal(1, Module_JK_Tabele.Tabela_Select("name", "sys.objects", "object_id = OBJECT_ID(N'[dbo].[JK_XML2OPT_PZ_Mapowania]') AND type in (N'U')").Rows.Count)
                                ' Product names, read from the twr_nazwa column.
                                Dim nazwy = okno.DGV_Towary.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("twr_nazwa").Value & "")).ToList
                                Assert.Contains("Kawa Arabica 1kg ziarno", nazwy)
                                Assert.Equal(2, okno.ComboBox_Magazyn.Items.Count)
                            Finally
                                ' Switching back reconnects to CDN_Demo while licence 2 is still
                                ' set; only then is the licence restored.
                                okno.ComboBox_Bazy_Wielofirmowosc.SelectedIndex = demo
                                Module_JK_Licencja._Licencja_WersjaNr = licencja
                                o.Dispose()
                            End Try
                            ' The switch back raised no message either.
                            Assert.Empty(o.Komunikaty)
                            Assert.Equal("CDN_Demo", Module_JK_Tabele.Connection_Baza.Database)
                            ' CDN_Demo's own name for the product, which differs from CDN_Demo2's.
                            Assert.Contains("Kawa ziarnista Arabica 1 kg", okno.DGV_Towary.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("twr_nazwa").Value & "")))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Wybor_formatu_zapamietany_dla_firmy_i_czysci_wczytany_plik()
        Dim okno = Program.Form1()
        Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
        Program.Wykonaj(Sub()
                            ' The sample file has four lines.
                            Assert.Equal(4, okno.DGV_Pozycje.Rows.Count)
                            Wybierz_Format(okno, Format_AR)
                            ' The chosen index is stored as text under the company's key.
                            Assert.Equal(CStr(okno.ComboBox_TypPliku.SelectedIndex), Rejestry_Odczytaj("Wybrany typ pliku CDN_Demo"))
                            ' _Wybrany_Format holds the format id, 50 for Format_AR, not the list
                            ' index.
                            Assert.Equal(50, okno._Wybrany_Format)
                            ' Another format drops the loaded file: no lines, no documents, import
                            ' off.
                            Assert.Equal(0, okno.DGV_Pozycje.Rows.Count)
                            Assert.Empty(JK_Module_XML2OPT_PZ.JK_Dokumenty)
                            Assert.False(okno.Button_Zapisz.Enabled)
                            Wybierz_Format(okno, Format_AB)
                            ' Back on Format_AB, the id is 4.
                            Assert.Equal(4, okno._Wybrany_Format)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Wybor_magazynu_zapamietany_dla_firmy()
        Dim okno = Program.Form1()
        Program.Wykonaj(Sub()
                            Dim byl = okno.ComboBox_Magazyn.SelectedIndex
                            Try
                                ' Picks the other of the two warehouses; the choice is saved at
                                ' once under the company's key.
                                okno.ComboBox_Magazyn.SelectedIndex = 1 - byl
                                Assert.Equal(CStr(1 - byl), Rejestry_Odczytaj("Wybrany magazyn CDN_Demo"))
                            Finally
                                ' Restored in the Finally, which saves the old index again.
                                okno.ComboBox_Magazyn.SelectedIndex = byl
                            End Try
                            Assert.Equal(CStr(byl), Rejestry_Odczytaj("Wybrany magazyn CDN_Demo"))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Wczytaj_pokazuje_kontrahenta_i_pozycje_dopasowane_do_towarow_Optimy()
        Dim okno = Program.Form1()
        Dim komunikaty = Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
        ' No error message during the load.
        Assert.DoesNotContain(komunikaty, Function(t) t.Contains("Błąd"))
        ' The load ends with a hint about double-clicking a product code.
        Assert.Contains(komunikaty, Function(t) t.Contains("2 x klik na kod towaru"))
        Program.Wykonaj(Sub()
                            ' Label6 shows the contractor found for the file's supplier.
                            Assert.Equal(HURTPOL, okno.Label6.Text)
                            Assert.Equal("I-F1-0001", okno.Label_Nr_z_pliku.Text)
                            ' The file holds one document.
                            Assert.Equal("Dokument (1 z 1)", okno.GroupBox1.Text)
                            Assert.True(okno.Button_Zapisz.Enabled)
                            ' The import button counts the document's lines.
                            Assert.EndsWith("liczba pozycji: 4", okno.Button_Zapisz.Text)
                            Assert.False(okno.Button_NastępnyDokument.Enabled)
                            ' The code cell joins the file code, the EAN and an empty line with
                            ' vbCr, not CRLF.
                            Assert.Equal("F1-CUK-01" & vbCr & "5905550001017" & vbCr & vbCr, Komorka(okno, 0, "DGV_Pozycje_Kod"))
                            Assert.Equal("Cukier biały kryształ 1 kg", Komorka(okno, 0, "DGV_Pozycje_Nazwa"))
                        End Sub)
        ' Matched lines show the product code; the fourth line matches nothing.
        Assert.Equal(New String() {"CUKIER-1KG", "HERB-CZARNA-100", "WODA-NGAZ-15", Brak}, Statusy(okno))
        ' Green for a match found, red for none.
        Assert.Equal(Color.LightGreen, Kolor_Statusu(okno, 0))
        Assert.Equal(Color.Red, Kolor_Statusu(okno, 3))
        Program.Wykonaj(Sub()
                            ' The matched product's unit with its converter as (L/M); 1/1 is the
                            ' basic unit.
                            Assert.Equal("KG (1/1)", Komorka(okno, 0, "DGV_Pozycje_JM"))
                            ' The water line comes in OPAK with converter 6.
                            Assert.Equal("OPAK (6/1)", Komorka(okno, 2, "DGV_Pozycje_JM"))
                            ' the file's unit PCE through the unit mapping
                            Assert.Equal("SZT", Komorka(okno, 3, "DGV_Pozycje_JM"))
                            ' The unmatched line still gets a group label.
                            Assert.Equal("[Grupa Główna] Nadrzędna Grupa Główna", Komorka(okno, 3, "DGV_Pozycje_Grupa"))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Plik_z_dwoma_dokumentami_przechodzi_sie_przyciskami()
        Dim okno = Program.Form1()
        Dim komunikaty = Wczytaj(okno, Format_AR, "ar_dwa_dokumenty.xml")
        ' The load reports how many documents it read.
        Assert.Contains(komunikaty, Function(t) t.Contains("Ilość wczytanych dokumentów: 2"))
        ' the first document: its contractor, a matched and an unmatched line
        Assert.Equal(New String() {"YDY-3X2,5", Brak}, Statusy(okno))
        Program.Wykonaj(Sub()
                            ' right after the load, an edit of a line goes into the document shown
                            Kliknij_Komorke(okno.DGV_Pozycje, 0, "DGV_Pozycje_Kod")
                            Using o As New Okna()
                                ' When Form3 opens, the quantity is set to 150 and Zapisz is
                                ' clicked.
                                o.Gdy(Of Form3)(Sub(f3)
                                                    f3.NumericUpDown_Ilosc.Value = 150
                                                    f3.Button_Zapisz.PerformClick()
                                                End Sub)
                                ' Edit opens Form3 for the current line.
                                okno.Button_Edytuj.PerformClick()
                            End Using
                            ' Only the shown document's first line changes; the second document's
                            ' first line keeps 1.
                            Assert.Equal(150.0, JK_Module_XML2OPT_PZ.JK_Dokumenty(0).Pozycje(0).Ilosc)
                            Assert.Equal(1.0, JK_Module_XML2OPT_PZ.JK_Dokumenty(1).Pozycje(0).Ilosc)
                            Assert.Equal("Dokument (1 z 2)", okno.GroupBox1.Text)
                            Assert.Equal("[ELEKTROMAX] Elektro-Max S.A.", okno.Label6.Text)
                            ' On the first document only forward navigation is on.
                            Assert.True(okno.Button_NastępnyDokument.Enabled And okno.Button_OstatniDokument.Enabled)
                            Assert.False(okno.Button_PoprzedniDokument.Enabled Or okno.Button_PierwszyDokument.Enabled)
                            ' Next moves to the second document and refreshes the labels and the
                            ' grid.
                            okno.Button_NastępnyDokument.PerformClick()
                            Assert.Equal("Dokument (2 z 2)", okno.GroupBox1.Text)
                            ' Label11 carries the position on its second line.
                            Assert.Equal("Numer dokumentu:" & vbCrLf & "(2 z 2)", okno.Label11.Text)
                            Assert.Equal("AR-F1-0002", okno.Label_Nr_z_pliku.Text)
                            ' The second document's supplier is not found, so the fallback label
                            ' is shown.
                            Assert.Equal(NIEOKRESLONY, okno.Label6.Text)
                            ' On the last document the forward buttons go off.
                            Assert.False(okno.Button_NastępnyDokument.Enabled Or okno.Button_OstatniDokument.Enabled)
                            Assert.EndsWith("liczba pozycji: 3", okno.Button_Zapisz.Text)
                        End Sub)
        ' The statuses of the second document's three lines.
        Assert.Equal(New String() {"TRANSPORT", "WKRETAKI-12", Brak}, Statusy(okno))
        Program.Wykonaj(Sub()
                            ' Previous, Last and First each land on the expected document.
                            okno.Button_PoprzedniDokument.PerformClick()
                            Assert.Equal("AR-F1-0001", okno.Label_Nr_z_pliku.Text)
                            okno.Button_OstatniDokument.PerformClick()
                            Assert.Equal("AR-F1-0002", okno.Label_Nr_z_pliku.Text)
                            okno.Button_PierwszyDokument.PerformClick()
                            Assert.Equal("AR-F1-0001", okno.Label_Nr_z_pliku.Text)
                            Assert.Equal("Dokument (1 z 2)", okno.GroupBox1.Text)
                            ' another format drops the documents, and the navigation buttons go off with them
                            Wybierz_Format(okno, Format_AB)
                            Assert.False(okno.Button_NastępnyDokument.Enabled Or okno.Button_OstatniDokument.Enabled Or okno.Button_PoprzedniDokument.Enabled Or okno.Button_PierwszyDokument.Enabled)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Tylko_brakujace_w_Optimie()
        Dim okno = Program.Form1()
        Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
        Program.Wykonaj(Sub()
                            ' Checking hides every matched line; only the fourth, unmatched line
                            ' stays visible.
                            okno.CheckBox_brakwOPT.Checked = True
                            Assert.Equal(New Boolean() {False, False, False, True}, okno.DGV_Pozycje.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Visible).ToArray)
                            ' Unchecking shows every line again.
                            okno.CheckBox_brakwOPT.Checked = False
                            Assert.True(okno.DGV_Pozycje.Rows.Cast(Of DataGridViewRow).All(Function(r) r.Visible))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Dwuklik_kopiuje_nazwe_albo_wybrana_czesc_kodu_do_wyszukiwania_towarow()
        Dim okno = Program.Form1()
        Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
        Program.Wykonaj(Sub()
                            ' The products still visible in the filtered list, by name.
                            Dim widoczne = Function() okno.DGV_Towary.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("twr_nazwa").Value & "")).ToArray
                            Using o As New Okna()
                                ' A double click on the name copies it into the search box and
                                ' filters at once.
                                Dwuklik(okno.DGV_Pozycje, 0, "DGV_Pozycje_Nazwa")
                                Assert.Equal("Cukier biały kryształ 1 kg", okno.TextBox2.Text)
                                Assert.Equal(New String() {"Cukier biały kryształ 1 kg"}, widoczne())
                                ' A message confirms what was copied.
                                Assert.Contains(o.Komunikaty, Function(t) t.Contains("Skopiowano nazwę do wyszukiwania."))
                                ' code and EAN are filled: the user is asked which to copy and answers "EAN"
                                o.Odpowiedz = Function(t) If(t.Contains("Co skopiować"), 2, 1)
                                ' The answer function gives button 2 to the question containing
                                ' "Co skopiować" and the first button otherwise; button 2 picks
                                ' the EAN.
                                Dwuklik(okno.DGV_Pozycje, 2, "DGV_Pozycje_Kod")
                                Assert.Equal("5905550002045", okno.TextBox2.Text)
                                Assert.Equal(New String() {"Woda mineralna niegazowana 1,5 l"}, widoczne())
                                Assert.Contains(o.Komunikaty, Function(t) t.Contains("Skopiowano EAN do wyszukiwania."))
                                ' only the code is filled: it is copied as it is
                                Dwuklik(okno.DGV_Pozycje, 1, "DGV_Pozycje_Kod")
                                ' The code alone is copied and finds its product.
                                Assert.Equal("HERB-CZARNA-100", okno.TextBox2.Text)
                                Assert.Equal(New String() {"Herbata czarna ekspresowa 100 torebek"}, widoczne())
                            End Using
                            ' Clears the filter, so the shared window starts the next test with
                            ' the full product list.
                            okno.Button_Towary_FiltrujKasuj.PerformClick()
                        End Sub)
    End Sub

    <Fact>
    Public Sub Mapowanie_zapisane_dziala_przy_nastepnym_wczytaniu_i_daje_sie_usunac()
        Dim okno = Program.Form1()
        Usun_Mapowania("F1-NIEZNANY-01")
        Try
            Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
            Program.Wykonaj(Sub()
                                ' Picks the product the line will be mapped to.
                                Wybierz_Towar(okno, "PAPIER-A4-80")
                                Kliknij_Komorke(okno.DGV_Pozycje, 3, "DGV_Pozycje_Kod")
                                Assert.True(okno.Button_Mapuj.Enabled)
                                ' The button shows the pair it will save, ending with the chosen
                                ' product.
                                Assert.EndsWith(" <==> PAPIER-A4-80", okno.Button_Mapuj.Text)
                                okno.Button_Mapuj.PerformClick()
                                ' After mapping, the line shows the product on blue, with the
                                ' product's unit and group.
                                Assert.Equal("PAPIER-A4-80", Komorka(okno, 3, "DGV_Pozycje_Status"))
                                Assert.Equal(Color.LightBlue, okno.DGV_Pozycje.Rows(3).Cells("DGV_Pozycje_Status").Style.BackColor)
                                Assert.Equal("RYZA (1/1)", Komorka(okno, 3, "DGV_Pozycje_JM"))
                                Assert.Equal("[BIUROWE] Artykuły biurowe", Komorka(okno, 3, "DGV_Pozycje_Grupa"))
                                ' A mapped line cannot be mapped again.
                                Assert.False(okno.Button_Mapuj.Enabled)
                            End Sub)
            ' Saved under format id 4.
            Assert.Equal(New String() {"PAPIER-A4-80"}, Mapowania(4, "F1-NIEZNANY-01").ToArray)

            ' the next load of the file uses the saved mapping
            Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
            ' The next load matches the fourth line through the saved mapping.
            Assert.Equal(New String() {"CUKIER-1KG", "HERB-CZARNA-100", "WODA-NGAZ-15", "PAPIER-A4-80"}, Statusy(okno))
            Assert.Equal(Color.LightBlue, Kolor_Statusu(okno, 3))

            ' removing it
            Program.Wykonaj(Sub()
                                Kliknij_Komorke(okno.DGV_Pozycje, 3, "DGV_Pozycje_Kod")
                                ' For a mapped line only removal is offered.
                                Assert.True(okno.Button_MapowanieUsun.Enabled)
                                Assert.False(okno.Button_Mapuj.Enabled)
                                okno.Button_MapowanieUsun.PerformClick()
                                ' Removal turns the line back to unmatched and red.
                                Assert.Equal(Brak, Komorka(okno, 3, "DGV_Pozycje_Status"))
                                Assert.Equal(Color.Red, okno.DGV_Pozycje.Rows(3).Cells("DGV_Pozycje_Status").Style.BackColor)
                            End Sub)
            ' The table holds no mapping for the code, and a fresh load agrees.
            Assert.Empty(Mapowania(4, "F1-NIEZNANY-01"))
            Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
            Assert.Equal(Brak, Statusy(okno)(3))
        Finally
            ' The Finally removes the mapping and clears the product filter whatever failed.
            Usun_Mapowania("F1-NIEZNANY-01")
            Program.Wykonaj(Sub() okno.Button_Towary_FiltrujKasuj.PerformClick())
        End Try
    End Sub

    <Fact>
    Public Sub Przyciski_mapowania_zaleza_od_zaznaczonej_pozycji_i_towaru()
        Dim okno = Program.Form1()
        Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
        Program.Wykonaj(Sub()
                            ' No product is chosen in the list.
                            okno.DGV_Towary.ClearSelection()
                            Kliknij_Komorke(okno.DGV_Pozycje, 3, "DGV_Pozycje_Kod")
                            ' an unmatched line without a product chosen: add or edit, no mapping
                            Assert.False(okno.Button_Mapuj.Enabled)
                            ' For the unmatched line, add, edit and the menu item are on.
                            Assert.True(okno.Button_DodajTowar.Enabled And okno.Button_Edytuj.Enabled And okno.ToolStripMenuItem2.Enabled)
                            Wybierz_Towar(okno, "PAPIER-A4-80")
                            ' Choosing a product enables mapping; removal stays off, since the
                            ' line has no mapping.
                            Assert.True(okno.Button_Mapuj.Enabled)
                            Assert.False(okno.Button_MapowanieUsun.Enabled)
                            ' a matched line: neither mapping nor removal
                            Kliknij_Komorke(okno.DGV_Pozycje, 0, "DGV_Pozycje_Kod")
                            Assert.False(okno.Button_Mapuj.Enabled Or okno.Button_MapowanieUsun.Enabled)
                            ' The menu item goes off for a matched line, while edit stays on.
                            Assert.False(okno.ToolStripMenuItem2.Enabled)
                            Assert.True(okno.Button_Edytuj.Enabled)
                            ' With no pair to show, the mapping button keeps its prompt text.
                            Assert.StartsWith("Mapuj towary (wskaż", okno.Button_Mapuj.Text)
                            okno.Button_Towary_FiltrujKasuj.PerformClick()
                        End Sub)
    End Sub

    <Fact>
    Public Sub Testuj_plik_sprawdza_plik_wszystkimi_formatami()
        Dim okno = Program.Form1()
        Wczytaj(okno, Format_AB, "ab_hurtpol.xml")
        Dim wyniki As New Dictionary(Of String, String)
        Dim komunikaty As New List(Of String)
        Dim tryb_testu As Boolean
        Program.Wykonaj(Sub()
                            ' Registered before the click, so it runs as soon as Form4 opens.
                            Dim f4 As New Gdy_Otwarte_Form4(Sub(f)
                                                                ' Whether the test button is visible, kept for the
                                                                ' assertion after the dialog closes.
                                                                tryb_testu = f.Button_Testuj_Plik.Visible
                                                                ' Tests the file chosen through the outer Okna with
                                                                ' every format's parser.
                                                                f.Button_Testuj_Plik.PerformClick()
                                                                For Each r As DataGridViewRow In f.DGV.Rows
                                                                    ' One result per format name; an empty cell reads as
                                                                    ' "".
                                                                    wyniki(CStr(r.Cells("DGV_Formaty_Nazwa").Value)) = CStr(r.Cells("DGV_Formaty_Test").Value & "")
                                                                Next
                                                                ' Closing Form4 lets the outer click return.
                                                                f.Button_Zamknij.PerformClick()
                                                            End Sub)
                            ' This Okna answers the file dialog with the sample file.
                            Using o As New Okna(Plik("ab_hurtpol.xml"))
                                okno.Button_TestujPlik.PerformClick()
                                komunikaty.AddRange(o.Komunikaty)
                            End Using
                            ' Rethrows any failure from inside Form4.
                            f4.Sprawdz()
                            ' the loaded file is dropped, and what the parsers found in test mode is not offered for import
                            Assert.Equal(0, okno.DGV_Pozycje.Rows.Count)
                            Assert.False(okno.Button_Zapisz.Enabled Or okno.Button_Porownaj_z_ZD.Enabled Or okno.Button_ZapiszDokumeny.Enabled)
                        End Sub)
        ' Form4 was opened in test mode.
        Assert.True(tryb_testu)
        ' Format_AB reads the file; another format reports a structure error.
        Assert.Equal("OK", wyniki(Format_AB))
        Assert.Equal("Błąd struktury!", wyniki("Subiekt EPP"))
        Assert.Contains(komunikaty, Function(t) t.Contains("Status testu pliku: OK"))
    End Sub

    <Fact>
    Public Sub Ikona_konfiguracji_wlacza_i_wylacza_formaty()
        Dim okno = Program.Form1()
        ' The original flags, restored in the Finally.
        Dim bylo = Rejestry_Odczytaj("Ustawienia formatów")
        Dim wiersz As Integer = -1
        Dim komunikaty As New List(Of String)
        Dim tryb_testu, przed, po As Boolean
        Try
            Program.Wykonaj(Sub()
                                ' The configuration icon is the one status-bar item with an image
                                ' and no text.
                                Dim ikona = okno.SS_Dolny.Items.Cast(Of ToolStripItem).Single(Function(i) i.Text = "" AndAlso i.Image IsNot Nothing)
                                Dim f4 As New Gdy_Otwarte_Form4(Sub(f)
                                                                    tryb_testu = f.Button_Testuj_Plik.Visible
                                                                    For Each r As DataGridViewRow In f.DGV.Rows
                                                                        ' wiersz becomes the grid row of Format_AR.
                                                                        If CStr(r.Cells("DGV_Formaty_Nazwa").Value) = Format_AR Then wiersz = r.Index
                                                                    Next
                                                                    ' Column 0 holds the on/off flag.
                                                                    przed = CBool(f.DGV.Rows(wiersz).Cells(0).Value)
                                                                    ' a click on the flag switches the format off; Zapisz stores it
                                                                    GetType(DataGridView).GetMethod("OnCellClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(f.DGV, New Object() {New DataGridViewCellEventArgs(0, wiersz)})
                                                                    po = CBool(f.DGV.Rows(wiersz).Cells(0).Value)
                                                                    f.Button_Zapisz.PerformClick()
                                                                End Sub)
                                Using o As New Okna()
                                    ' The icon opens Form4 in configuration mode.
                                    ikona.PerformClick()
                                    komunikaty.AddRange(o.Komunikaty)
                                End Using
                                f4.Sprawdz()
                            End Sub)
            ' Configuration mode hides the test button.
            Assert.False(tryb_testu)
            Assert.True(przed)
            Assert.False(po)
            ' Saving asks for a restart.
            Assert.Contains(komunikaty, Function(t) t.Contains("uruchom ponownie aplikację"))
            Dim flagi = Rejestry_Odczytaj("Ustawienia formatów").Split(","c)
            Assert.True(flagi.Length > wiersz, "Ustawienia formatów: " & String.Join(",", flagi))
            ' The flag at the grid row's position is now 0, so grid rows follow the order of the
            ' stored list.
            Assert.Equal("0", flagi(wiersz))
            ' The list keeps the same number of flags.
            Assert.Equal(bylo.Split(","c).Length, flagi.Length)
            ' Exactly one more 0 than before: only this format was switched off.
            Assert.Equal(1, flagi.Where(Function(f) f = "0").Count - bylo.Split(","c).Where(Function(f) f = "0").Count)
        Finally
            JK_Rejestry.Rejestr_Zapisz("Ustawienia formatów", bylo, False)
        End Try
    End Sub

    <Fact>
    Public Sub Dokument_o_numerze_z_listy_pomijanych_nie_jest_importowany()
        Dim okno = Program.Form1()
        ' The skip list is ';'-separated and includes PSK.
        Assert.Contains("PSK", Rejestry_Odczytaj("Pomijaj dokumenty zawierające w numerze dokumentu ciąg znaków").Split(";"c))
        ' Loads a file, then clicks the import button and returns only the messages the click
        ' raised.
        Dim zapisz = Function(Nazwa As String) As List(Of String)
                         Wczytaj(okno, Format_AB, Nazwa)
                         Return Na_Oknie(Function()
                                             Using o As New Okna()
                                                 okno.Button_Zapisz.PerformClick()
                                                 Return o.Komunikaty.ToList
                                             End Using
                                         End Function)
                     End Function
        ' PSK/F1/0001 is skipped before the import starts
        Assert.Empty(zapisz("ab_psk.xml"))
        ' I-F1-0001 is not: the import starts and stops at its unmatched line
        Dim komunikaty = zapisz("ab_hurtpol.xml")
        ' The import of I-F1-0001 starts and shows the demo notice.
        Assert.Contains(komunikaty, Function(t) t.Contains("Wersja DEMO"))
        ' It stops at the unmatched fourth line.
        Assert.Contains(komunikaty, Function(t) t.Contains("Przerywam import"))
    End Sub

#End Region

#Region "Reguły dekodowania"

    ''' <summary>
    ''' Builds a document with one supplier and the given lines, with no file behind it.
    ''' </summary>
    Private Shared Function Dokument(Nip As String, Akronim As String, ParamArray Pozycje() As JK_Module_XML2OPT_PZ.InvoiceLine) As JK_Module_XML2OPT_PZ._Dokument
        Dim d As New JK_Module_XML2OPT_PZ._Dokument
        d.Naglowek.NumerObcy = "F1/REGULY"
        d.Naglowek.Podmiot.Nazwa = "Dostawca z pliku"
        d.Naglowek.Podmiot.Nip = Nip
        d.Naglowek.Podmiot.Akronim = Akronim
        For Each p In Pozycje
            ' Lines are added through DodajPozycje in argument order.
            d.DodajPozycje(p)
        Next
        Return d
    End Function

    Private Shared Function Linia(Kod As String, Optional EAN As String = "", Optional JM As String = "SZT") As JK_Module_XML2OPT_PZ.InvoiceLine
        ' Every line has quantity 1, price 1 and VAT text "23" with flag 2; its name is "Pozycja "
        ' + code.
        Return New JK_Module_XML2OPT_PZ.InvoiceLine With {.KodTowaru = Kod, .EAN = EAN, .Nazwa = "Pozycja " & Kod, .JM = JM, .Ilosc = 1, .Cena = 1, .StawkaVAT = "23", .FlagaVAT = 2}
    End Function

    ''' <summary>Decodes the document into the window (the grid shown) and returns its messages.</summary>
    Private Shared Function Dekoduj(Okno As Form1, Dok As JK_Module_XML2OPT_PZ._Dokument, Optional Format As Integer = 4) As List(Of String)
        Return Na_Oknie(Function()
                            Using o As New Okna()
                                ' Decodes directly on the forms' thread; the default format 4 is
                                ' Format_AB's id.
                                Okno.Dekodowanie_Dokumentu(Dok, Format, True)
                                Return o.Komunikaty.ToList
                            End Using
                        End Function)
    End Function

    Private Shared Sub Dodaj_Mapowanie(Kod_Z_Pliku As String, Kod_OPT As String)
        Program.Wykonaj(Sub()
                            ' Always format 4, type 1, the format the decoding tests use by
                            ' default.
                            Using k = Polecenie("INSERT INTO JK_XML2OPT_PZ_Mapowania (JK_XML2OPT_PZ_Mapowania_Format, JK_XML2OPT_PZ_Mapowania_Typ, JK_XML2OPT_PZ_Mapowania_Wartosc1, JK_XML2OPT_PZ_Mapowania_Wartosc2) VALUES (4, 1, @p0, @p1)", Kod_Z_Pliku, Kod_OPT)
                                k.ExecuteNonQuery()
                            End Using
                        End Sub)
    End Sub

    ''' <summary>Runs Akcja with products looked up by code alone (the setting restored after).</summary>
    Private Shared Sub Tylko_po_kodzie(Akcja As Action)
        Const Klucz As String = "Pola do oszukania towaru w Optimie"
        Dim bylo = Rejestry_Odczytaj(Klucz)
        ' "Twr_Kod=KodTowaru" pairs the product column with the line's code field, so the EAN
        ' plays no part in finding the product.
        JK_Rejestry.Rejestr_Zapisz(Klucz, "Twr_Kod=KodTowaru", False)
        Try
            Akcja()
        Finally
            ' Restored even if Akcja throws.
            JK_Rejestry.Rejestr_Zapisz(Klucz, bylo, False)
        End Try
    End Sub

    <Fact>
    Public Sub Kontrahent_po_NIP()
        Dim okno = Program.Form1()
        ' The NIP and the acronym point at different contractors.
        Dekoduj(okno, Dokument("5272712349", "ELEKTROMAX", Linia("HERB-CZARNA-100")))
        Program.Wykonaj(Sub()
                            ' The NIP wins over the acronym.
                            Assert.Equal(HURTPOL, okno.Label6.Text)
                            ' White background for a contractor that was found.
                            Assert.Equal(Color.White, okno.Label6.BackColor)
                            ' The file's supplier is shown with its NIP in brackets.
                            Assert.Equal("Dostawca z pliku (5272712349)", okno.Label_KNT_z_pliku.Text)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Kontrahent_po_kodzie_gdy_plik_nie_ma_NIP()
        Dim okno = Program.Form1()
        ' With an empty NIP, the acronym finds the contractor.
        Dekoduj(okno, Dokument("", "ELEKTROMAX", Linia("HERB-CZARNA-100")))
        Assert.Equal("[ELEKTROMAX] Elektro-Max S.A.", Na_Oknie(Function() okno.Label6.Text))
    End Sub

    <Fact>
    Public Sub Kontrahent_nieznany_to_NIEOKRESLONY_na_czerwono()
        Dim okno = Program.Form1()
        ' A NIP that matches no contractor gives the fallback on red, although the acronym would
        ' match one.
        Dekoduj(okno, Dokument("1112223344", "ELEKTROMAX", Linia("HERB-CZARNA-100")))
        Program.Wykonaj(Sub()
                            Assert.Equal(NIEOKRESLONY, okno.Label6.Text)
                            Assert.Equal(Color.Red, okno.Label6.BackColor)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Kontrahent_nieznany_w_formatach_TEKNOMET_zostanie_zalozony()
        Dim okno = Program.Form1()
        ' Format 56 with neither NIP nor acronym: the contractor is to be created, shown on orange
        ' (255, 192, 128).
        Dekoduj(okno, Dokument("", "", Linia("HERB-CZARNA-100")), 56)
        Program.Wykonaj(Sub()
                            Assert.Equal("Brak kontrahenta w Optimie, zostanie założony.", okno.Label6.Text)
                            Assert.Equal(Color.FromArgb(255, 192, 128), okno.Label6.BackColor)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Towar_po_EAN_w_jednostce_podstawowej()
        Dim okno = Program.Form1()
        ' No messages: the EAN matches the product's basic unit.
        Assert.Empty(Dekoduj(okno, Dokument("5272712349", "", Linia("F1-KOD-OBCY", "5905550001017", "SZT"))))
        Assert.Equal(New String() {"CUKIER-1KG"}, Statusy(okno))
        Assert.Equal(Color.LightGreen, Kolor_Statusu(okno, 0))
        Program.Wykonaj(Sub()
                            ' the product's unit replaces the file's
                            Assert.Equal("KG (1/1)", Komorka(okno, 0, "DGV_Pozycje_JM"))
                            Assert.Equal("[SPOŻYWCZE] Artykuły spożywcze", Komorka(okno, 0, "DGV_Pozycje_Grupa"))
                            ' The VAT comes from the product, 5, not from the line's 23.
                            Assert.Equal(5D, CDec(okno.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_VAT").Value))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Towar_po_dodatkowym_EAN_w_jednostce_z_przelicznikiem()
        Dim okno = Program.Form1()
        ' The EAN is an extra EAN of PAPIER-A4-80.
        Dekoduj(okno, Dokument("5272712349", "", Linia("F1-KOD-OBCY", "5905550002069")))
        Assert.Equal(New String() {"PAPIER-A4-80"}, Statusy(okno))
        Program.Wykonaj(Sub()
                            ' The line takes that EAN's unit with converter 5; LawnGreen marks a
                            ' unit taken from the EAN.
                            Assert.Equal("KARTON (5/1)", Komorka(okno, 0, "DGV_Pozycje_JM"))
                            Assert.Equal(Color.LawnGreen, okno.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_JM").Style.BackColor)
                        End Sub)
    End Sub

    <Fact>
    Public Sub Towar_po_kodzie_a_nieznany_brak_w_OPT()
        Dim okno = Program.Form1()
        ' The first line matches by code, the second by nothing.
        Dekoduj(okno, Dokument("5272712349", "", Linia("WKRETAKI-12"), Linia("F1-NIEZNANY-02", "", "KG")))
        Assert.Equal(New String() {"WKRETAKI-12", Brak}, Statusy(okno))
        Assert.Equal(Color.Red, Kolor_Statusu(okno, 1))
        Program.Wykonaj(Sub()
                            ' WKRETAKI-12's own unit, KPL.
                            Assert.Equal("KPL (1/1)", Komorka(okno, 0, "DGV_Pozycje_JM"))
                            ' an unmatched line keeps the file's unit
                            Assert.Equal("KG", Komorka(okno, 1, "DGV_Pozycje_JM"))
                        End Sub)
    End Sub

    <Fact>
    Public Sub Towar_po_zapisanym_mapowaniu_tylko_w_jego_formacie()
        Dim okno = Program.Form1()
        Try
            Program.Wykonaj(Sub()
                                ' The mapping is saved for format 4 only.
                                Using k = Polecenie("INSERT INTO JK_XML2OPT_PZ_Mapowania (JK_XML2OPT_PZ_Mapowania_Format, JK_XML2OPT_PZ_Mapowania_Typ, JK_XML2OPT_PZ_Mapowania_Wartosc1, JK_XML2OPT_PZ_Mapowania_Wartosc2) VALUES (@p0, 1, @p1, @p2)", 4, "F1-MAP-01", "HERB-CZARNA-100")
                                    k.ExecuteNonQuery()
                                End Using
                            End Sub)
            Dekoduj(okno, Dokument("5272712349", "", Linia("F1-MAP-01")), 4)
            Assert.Equal(New String() {"HERB-CZARNA-100"}, Statusy(okno))
            ' Blue for a match through the mapping.
            Assert.Equal(Color.LightBlue, Kolor_Statusu(okno, 0))
            Program.Wykonaj(Sub()
                                ' The mapping flag column shows 1.
                                Assert.Equal("1", Komorka(okno, 0, "DGV_Pozycje_Status_Mapowanie"))
                                Assert.Equal("SZT (1/1)", Komorka(okno, 0, "DGV_Pozycje_JM"))
                                ' The product's VAT, 5, replaces the line's.
                                Assert.Equal(5D, CDec(okno.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_VAT").Value))
                            End Sub)
            ' The same code under format 50 finds no mapping.
            Dekoduj(okno, Dokument("5272712349", "", Linia("F1-MAP-01")), 50)
            Assert.Equal(New String() {Brak}, Statusy(okno))
        Finally
            ' The Finally removes the mapping even after a failed assertion.
            Usun_Mapowania("F1-MAP-01")
        End Try
    End Sub

    <Fact>
    Public Sub Kod_z_apostrofem_znajduje_zapisane_mapowanie()
        Dim okno = Program.Form1()
        Try
            ' The file code holds an apostrophe, which the lookup must survive.
            Dodaj_Mapowanie("F1-O'MAP", "HERB-CZARNA-100")
            Dekoduj(okno, Dokument("5272712349", "", Linia("F1-O'MAP")))
            Assert.Equal(New String() {"HERB-CZARNA-100"}, Statusy(okno))
        Finally
            Usun_Mapowania("F1-O'MAP")
        End Try
    End Sub

    <Fact>
    Public Sub EAN_z_apostrofem_przy_towarze_znalezionym_po_kodzie()
        Dim okno = Program.Form1()
        ' a spreadsheet's text mark left before the EAN
        Dekoduj(okno, Dokument("5272712349", "", Linia("HERB-CZARNA-100", "'5901234123464")))
        Assert.Equal(New String() {"HERB-CZARNA-100"}, Statusy(okno))
    End Sub

    <Fact>
    Public Sub EAN_innego_towaru_nie_daje_jednostki_towaru_znalezionego_po_kodzie()
        Dim okno = Program.Form1()
        ' 5905550002014 is the OPAK unit of KAWA-ARAB-1KG
        Tylko_po_kodzie(Sub() Dekoduj(okno, Dokument("5272712349", "", Linia("HERB-CZARNA-100", "5905550002014", "OPAK"))))
        Assert.Equal(New String() {"HERB-CZARNA-100"}, Statusy(okno))
        Program.Wykonaj(Sub()
                            ' The file's unit stays, with no colour: the EAN's unit is not
                            ' borrowed from another product.
                            Assert.Equal("OPAK", Komorka(okno, 0, "DGV_Pozycje_JM"))
                            Assert.Equal(Color.Empty, okno.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_JM").Style.BackColor)
                        End Sub)
    End Sub

    <Fact>
    Public Sub EAN_innego_mapowanego_towaru_nie_daje_jednostki_towaru_z_mapowania()
        Dim okno = Program.Form1()
        Try
            Dodaj_Mapowanie("F1-MAP-02", "PAPIER-A4-80")
            ' KAWA-ARAB-1KG is also mapped, from another code, so the EAN's own product is
            ' reachable through a mapping too.
            Dodaj_Mapowanie("F1-MAP-03", "KAWA-ARAB-1KG")
            ' The line maps to PAPIER-A4-80 but carries KAWA-ARAB-1KG's OPAK EAN.
            Tylko_po_kodzie(Sub() Dekoduj(okno, Dokument("5272712349", "", Linia("F1-MAP-02", "5905550002014", "OPAK"))))
            Assert.Equal(New String() {"PAPIER-A4-80"}, Statusy(okno))
            Program.Wykonaj(Sub()
                                ' The OPAK unit from the file stays, uncoloured.
                                Assert.Equal("OPAK", Komorka(okno, 0, "DGV_Pozycje_JM"))
                                Assert.Equal(Color.Empty, okno.DGV_Pozycje.Rows(0).Cells("DGV_Pozycje_JM").Style.BackColor)
                            End Sub)
        Finally
            Usun_Mapowania("F1-MAP-02")
            Usun_Mapowania("F1-MAP-03")
        End Try
    End Sub

    <Fact>
    Public Sub Mapowanie_na_towar_bez_EAN()
        Dim okno = Program.Form1()
        Try
            ' TRANSPORT has no EAN at all, and the mapping still finds it.
            Dodaj_Mapowanie("F1-MAP-04", "TRANSPORT")
            Dekoduj(okno, Dokument("5272712349", "", Linia("F1-MAP-04")))
            Assert.Equal(New String() {"TRANSPORT"}, Statusy(okno))
        Finally
            Usun_Mapowania("F1-MAP-04")
        End Try
    End Sub

#End Region

End Class
