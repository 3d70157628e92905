Imports System.Data.SqlClient
Imports System.IO
Imports JK_Bibliotekax_4
Imports JK_XML2OPT_PZ
Imports Microsoft.Win32

''' <summary>
''' The import into Optima, run through Form1 as the program
''' starts it, against the stand-ins and the sample company CDN_Demo (supplier HURTPOL with the
''' approved order ZD/1/2025; ELEKTROMAX without orders). Files: tests/data/import. Each test reads
''' back what it saved from CDN.TraNag / CDN.TraElem; settings it changes are put back afterwards.
''' </summary>
Public Class ImportTests
    Implements IDisposable

    Private Const XML1 As String = "XML 1 (np. HAGER_invoice_DEMO.XML)"
    Private Const XML_AR As String = "Faktura_XML_AR (np. ARInvoices1000.xml)"

    Private ReadOnly Stare_Ustawienia As New Dictionary(Of String, Object)
    Private ReadOnly Okno As JK_XML2OPT_PZ.Form1

    ''' <summary>
    ''' Each test gets a fresh instance, so this start state is set before every test and Dispose
    ''' undoes it after every test.
    ''' </summary>
    Public Sub New()
        Okno = Program.Form1()
        ' Start state of every test: no ZD, no sales document, no update of other databases.
        Ustaw("Czy aktualizować towary w innych bazach <Tak/Nie>", "Nie")
        ' The form's fields are changed only inside Program.Wykonaj, on the forms' thread; the
        ' tests that need a ZD check or a sales document switch these back on inside their own
        ' action.
        Program.Wykonaj(Sub()
                            Okno._Czy_Kontrola_z_ZD = False
                            JK_Module_XML2OPT_PZ.Wlacz_generowanie_dokumentu_sprzedazy = False
                        End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Dispose runs after each test, even a failing one, so whatever a test switched on or
        ' selected does not leak into the next test.
        Program.Wykonaj(Sub()
                            ' Form1 reads these two settings when it loads; they are set back to what it read.
                            Okno._Czy_Kontrola_z_ZD = JK_Rejestry.Rejestr_Odczytaj("Czy generować PZ z dokumentu ZD <Tak/Nie>", False).Trim.ToUpper = "TAK"
                            JK_Module_XML2OPT_PZ.Wlacz_generowanie_dokumentu_sprzedazy = JK_Rejestry.Rejestr_Odczytaj("Włącz generowanie dokumentu sprzedaży <Tak/Nie>", False).Trim.ToUpper = "TAK"
                            ' Warehouse and extra-document combos go back to their first entry
                            ' because tests pick index 1 of the warehouse combo or a WZ entry of
                            ' the other combo; the warehouse combo is reset only when it has
                            ' items.
                            If Okno.ComboBox_Magazyn.Items.Count > 0 Then Okno.ComboBox_Magazyn.SelectedIndex = 0
                            Okno.ComboBox_GenerujDokument.SelectedIndex = 0
                        End Sub)
        ' Klucz_Ustawien opens or creates the key, so writing back never fails for a missing key.
        Using k As RegistryKey = Klucz_Ustawien()
            For Each u In Stare_Ustawienia
                ' A setting that did not exist before the test is deleted again (False: no error
                ' if it is already gone); any other value is written back as a string.
                If IsNothing(u.Value) Then k.DeleteValue(u.Key, False) Else k.SetValue(u.Key, u.Value, RegistryValueKind.String)
            Next
        End Using
    End Sub

#Region "Pomocnicze"

    Private Shared Function Klucz_Ustawien() As RegistryKey
        ' Ustaw reads the old values from this key and Dispose writes them back to it; the path
        ' depends on Application.ProductName of the running program.
        Return Registry.CurrentUser.CreateSubKey("Software\JK_Bibliotekax_4\" & Application.ProductName)
    End Function

    ''' <summary>Sets a setting for this test; Dispose puts the stored value (or its absence) back.</summary>
    Private Sub Ustaw(Klucz As String, Wartosc As String)
        ' Only the first change of a key is recorded, so a test that sets the same key twice (the
        ' rule test for skipped numbers) still gets the value from before the test back.
        If Not Stare_Ustawienia.ContainsKey(Klucz) Then
            Using k As RegistryKey = Klucz_Ustawien()
                ' GetValue gives Nothing for a missing value, which Dispose takes as "delete it".
                Stare_Ustawienia(Klucz) = k.GetValue(Klucz)
            End Using
        End If
        JK_Rejestry.Rejestr_Zapisz(Klucz, Wartosc, False)
    End Sub

    ''' <summary>
    ''' Runs a user's action on Form1 on the forms' thread with the windows answered (Program.Okna;
    ''' Gdy names a window to answer), and returns what was answered. A failure inside a window's
    ''' action fails the test.
    ''' </summary>
    Private Function Jak_Uzytkownik(Akcja As Action(Of Okna)) As Okna
        ' Wynik is taken before the action runs, so the answers recorded so far are returned to
        ' the test even though o is disposed when the Using block ends.
        Dim Wynik As Okna = Nothing
        Program.Wykonaj(Sub()
                            Using o As New Okna
                                Wynik = o
                                ' Windows registered with o.Gdy must be registered before the
                                ' click that opens them, which is why the tests call Gdy before
                                ' Importuj or the button click.
                                Akcja(o)
                            End Using
                        End Sub)
        Return Wynik
    End Function

    ''' <summary>
    ''' Opens a sample file as the user does: picks the format in the combo, clicks "Wczytaj" and
    ''' chooses the file in the open-file dialog (Mono's own dialog window: its file name box and
    ''' Open button).
    ''' </summary>
    Private Sub Wczytaj(Plik As String, Format As String)
        ' FindStringExact needs the combo text exactly as in XML1 / XML_AR and returns -1 when it
        ' finds none, which clears the selection and leads to the exception below.
        Okno.ComboBox_TypPliku.SelectedIndex = Okno.ComboBox_TypPliku.FindStringExact(Format)
        If Okno.ComboBox_TypPliku.SelectedIndex < 0 Then Throw New Exception("Brak formatu na liście: " & Format)
        ' Sample files are looked up next to the test binaries, under data\import.
        Dim Sciezka As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "import", Plik)
        ' The Okna built with a path answers the open-file dialog with that path; it is disposed
        ' as soon as the click returns.
        Using New Okna(Sciezka)
            Okno.Button_Wczytaj.PerformClick()
        End Using
        ' Comparing the dialog's FileName proves the dialog was really answered with this file and
        ' not cancelled. This method touches the form directly, so it must run inside a
        ' Jak_Uzytkownik action.
        If Okno.OpenFileDialog1.FileName <> Sciezka Then Throw New Exception("Nie wybrano pliku " & Sciezka)
    End Sub

    ''' <summary>The lines of the status window (the operation log) since the last file was opened.</summary>
    Private Shared Function Dziennik() As List(Of String)
        Dim Lista As List(Of String) = Nothing
        Program.Wykonaj(Sub()
                            ' Controls.Find searches nested controls too; indexing (0) throws if
                            ' the status window holds no ListView_Status.
                            Dim lv As ListView = Module_Form_Status.Form_Status_Formatka.Controls.Find("ListView_Status", True)(0)
                            ' Only the item texts are copied, on the forms' thread, so the list
                            ' can be read after the window changes.
                            Lista = lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToList
                        End Sub)
        Return Lista
    End Function

    ''' <summary>A query on a company database of the stand-in, with values as parameters @p0, @p1, ...</summary>
    Private Shared Function Tabela(Sql As String, ParamArray Wartosci() As Object) As DataTable
        Return Tabela_Bazy("CDN_Demo", Sql, Wartosci)
    End Function

    Private Shared Function Tabela_Bazy(Baza As String, Sql As String, ParamArray Wartosci() As Object) As DataTable
        ' Uses the program's own server and SQL login from Module_JK_Tabele, so the tests see the
        ' database the import wrote to.
        Dim Polaczenie As New SqlConnectionStringBuilder With {.DataSource = Module_JK_Tabele._Serwer, .InitialCatalog = Baza,
                                                               .UserID = Module_JK_Tabele._Serwer_User, .Password = Module_JK_Tabele._Serwer_Haslo}
        ' Each query opens and closes its own connection, so nothing stays open between the import
        ' and the checks.
        Using c As New SqlConnection(Polaczenie.ConnectionString)
            c.Open()
            Using k As New SqlCommand(Sql, c)
                For i As Integer = 0 To Wartosci.Length - 1
                    ' Values are bound by position: the first extra argument becomes @p0, the next
                    ' @p1. AddWithValue takes the SQL type from the .NET value.
                    k.Parameters.AddWithValue("@p" & i, Wartosci(i))
                Next
                Dim Wynik As New DataTable
                Using a As New SqlDataAdapter(k)
                    ' Fill also runs statements that return no rows (such as the UPDATE in the
                    ' other-database test) and then leaves the table empty.
                    a.Fill(Wynik)
                End Using
                Return Wynik
            End Using
        End Using
    End Function

    Private Shared Function Ostatni_ID() As Integer
        ' The highest header id before an action is the mark that Nowe_Dokumenty compares against;
        ' an empty table gives NULL, read as 0.
        Dim t As DataTable = Tabela("SELECT MAX(TrN_TrNID) AS Id FROM CDN.TraNag")
        Return If(IsDBNull(t.Rows(0)("Id")), 0, CInt(t.Rows(0)("Id")))
    End Function

    ''' <summary>Documents saved after the document Id, oldest first.</summary>
    Private Shared Function Nowe_Dokumenty(Id As Integer) As List(Of DataRow)
        ' Relies on new headers getting higher ids than the mark; documents written in one action
        ' come back in the order they were saved.
        Return Tabela("SELECT * FROM CDN.TraNag WHERE TrN_TrNID > @p0 ORDER BY TrN_TrNID", Id).Rows.Cast(Of DataRow).ToList
    End Function

    Private Shared Function Pozycje(TrNId As Object) As List(Of DataRow)
        ' Lines in their order on the document; TrE_TrEID breaks ties between equal TrE_Lp.
        Return Tabela("SELECT * FROM CDN.TraElem WHERE TrE_TrNId = @p0 ORDER BY TrE_Lp, TrE_TrEID", TrNId).Rows.Cast(Of DataRow).ToList
    End Function

    Private Shared Function Kwota(Wartosc As Object) As Decimal
        ' Math.Round on a Decimal without a mode rounds halves to even (2.345 becomes 2.34), so
        ' expected values are compared with the stored value rounded this way.
        Return Math.Round(CDec(Wartosc), 2)
    End Function

    ''' <summary>
    ''' Each expected entry is {product code, quantity, net unit price}; the counts must match
    ''' first, then entry i is checked against line i in Pozycje order.
    ''' </summary>
    Private Shared Sub Sprawdz_Pozycje(Wiersze As List(Of DataRow), ParamArray Oczekiwane()() As Object)
        Assert.Equal(Oczekiwane.Length, Wiersze.Count)
        For i As Integer = 0 To Oczekiwane.Length - 1
            Assert.Equal(CStr(Oczekiwane(i)(0)), CStr(Wiersze(i)("TrE_TwrKod")))
            ' Quantity and price are compared after rounding to two places, so 4.35D matches a
            ' stored 4.3500.
            Assert.Equal(CDec(Oczekiwane(i)(1)), Kwota(Wiersze(i)("TrE_IloscJM")))
            Assert.Equal(CDec(Oczekiwane(i)(2)), Kwota(Wiersze(i)("TrE_CenaT")))
        Next
    End Sub

    Private Sub Importuj(Plik As String, Format As String)
        Wczytaj(Plik, Format)
        Okno.Button_Zapisz.PerformClick()
    End Sub

#End Region

    <Fact>
    Public Sub PZ_z_wczytanego_pliku_ma_dostawce_magazyn_daty_i_dwie_pozycje_wersji_demo()
        ' With this setting the document date is today's, which is checked against Date.Today
        ' below.
        Ustaw("Czy jako datę wpływy ustawić datę bieżącą", "Tak")
        Dim Id As Integer = Ostatni_ID()
        Dim Kontrahent As String = ""
        Dim Okna = Jak_Uzytkownik(Sub(o)
                                      ' Picking index 1 is what makes TrN_MagZrdId 2 below;
                                      ' Dispose puts the combo back to index 0.
                                      Okno.ComboBox_Magazyn.SelectedIndex = 1 ' [MAG2] Magazyn pomocniczy
                                      Wczytaj("elektromax_fv.xml", XML1)
                                      ' The supplier label is read after loading but before
                                      ' saving, i.e. what the user sees when the file is matched
                                      ' to a contractor.
                                      Kontrahent = Okno.Label6.Text
                                      Okno.Button_Zapisz.PerformClick()
                                  End Sub)

        Assert.Equal("[ELEKTROMAX] Elektro-Max S.A.", Kontrahent)
        ' The demo message shown while saving comes with only two of the file's three lines being
        ' written.
        Assert.Contains(Okna.Komunikaty, Function(k) k.Contains("Wersja DEMO"))
        Dim PZ As DataRow = Assert.Single(Nowe_Dokumenty(Id))
        Assert.Equal(307, CInt(PZ("TrN_TypDokumentu")))
        Assert.Equal(307000, CInt(PZ("TrN_Rodzaj")))
        Assert.StartsWith("PZ/", CStr(PZ("TrN_NumerPelny")))
        Assert.Equal("EM/FV/2025/1187", CStr(PZ("TrN_NumerObcy")))
        Assert.Equal(3, CInt(PZ("TrN_PodID")))
        Assert.Equal(2, CInt(PZ("TrN_MagZrdId")))
        Assert.Equal(Date.Today, CDate(PZ("TrN_DataDok")).Date)
        Assert.Equal(New Date(2025, 11, 25), CDate(PZ("TrN_DataWys")).Date)
        Assert.Equal(New Date(2025, 11, 24), CDate(PZ("TrN_DataOpe")).Date)
        Assert.Equal(New Date(2025, 12, 9), CDate(PZ("TrN_Termin")).Date)
        ' Three lines in the file; the demo writes the first two, each in its unit and with its VAT.
        Dim Wiersze = Pozycje(PZ("TrN_TrNID"))
        Sprawdz_Pozycje(Wiersze, {"PAPIER-A4-80", 5, 18}, {"YDY-3X2,5", 100, 4.35D})
        Assert.Equal({"RYZA", "M"}, Wiersze.Select(Function(w) CStr(w("TrE_JM")).Trim.ToUpper).ToArray)
        Assert.All(Wiersze, Sub(w) Assert.Equal(23D, Kwota(w("TrE_Stawka"))))
        ' 5 × 18 + 100 × 4.35 = 90 + 435 = 525, the net of the two written lines only.
        Assert.Equal(525D, Kwota(PZ("TrN_RazemNetto")))
    End Sub

    <Fact>
    Public Sub PZ_z_ZD_przeksztalca_zamowienie_dostawcy_i_koryguje_pozycje()
        ' Limits the orders offered in Form6 to the file's supplier, so only HURTPOL's approved
        ' order appears.
        Ustaw("Czy pokazywać dokumenty ZD tylko kontrahenta z pliku", "Tak")
        Dim Id As Integer = Ostatni_ID()
        Dim OK_Wlaczony As Boolean
        Dim Kody_ZD As New List(Of String)
        Jak_Uzytkownik(Sub(o)
                           ' With the ZD check on, saving goes through Form6 before the PZ is
                           ' written.
                           Okno._Czy_Kontrola_z_ZD = True
                           o.Gdy(Of Form6)(Sub(f6)
                                               OK_Wlaczony = f6.Button_OK.Enabled
                                               For Each w As DataGridViewRow In f6.DGV_Elem.Rows
                                                   Kody_ZD.Add(CStr(w.Cells("DGV_Elem_TwrKod").Value))
                                               Next
                                               ' Deleting the order's missing lines and adding extra ones stay ticked.
                                               If OK_Wlaczony Then f6.Button_OK.PerformClick() Else f6.Button_Przerwij_Import.PerformClick()
                                           End Sub)
                           Importuj("hurtpol_fv.xml", XML1)
                       End Sub)

        Assert.True(OK_Wlaczony)
        ' Sorted, since the grid order is not what is tested; all three order lines appear,
        ' including the water the invoice does not have.
        Assert.Equal({"HERB-CZARNA-100", "KAWA-ARAB-1KG", "WODA-NGAZ-15"}, Kody_ZD.OrderBy(Function(k) k).ToArray)
        Dim PZ As DataRow = Assert.Single(Nowe_Dokumenty(Id))
        Assert.Equal(307, CInt(PZ("TrN_TypDokumentu")))
        Assert.Equal(2, CInt(PZ("TrN_PodID")))
        Assert.Equal(1, CInt(PZ("TrN_MagZrdId")))
        Assert.Equal("HP/2025/11/0342", CStr(PZ("TrN_NumerObcy")))
        ' The water the invoice lacks is deleted; the tea takes the invoice's quantity and price.
        Sprawdz_Pozycje(Pozycje(PZ("TrN_TrNID")), {"KAWA-ARAB-1KG", 6, 62.5D}, {"HERB-CZARNA-100", 25, 9.5D})
        ' The PZ must be linked to exactly one source document, the order with TrN_TrNID 1.
        Dim Relacja As DataTable = Tabela("SELECT TrR_TrNId FROM CDN.TraRelacje WHERE TrR_FaId = @p0", PZ("TrN_TrNID"))
        Assert.Equal(1, CInt(Assert.Single(Relacja.Rows.Cast(Of DataRow))("TrR_TrNId")))
        ' After the conversion the order carries TrN_ZwroconoCalaIlosc = 1.
        Assert.Equal(1, CInt(Tabela("SELECT TrN_ZwroconoCalaIlosc FROM CDN.TraNag WHERE TrN_TrNID = 1").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub Dokument_sprzedazy_po_PZ_przez_Form5_z_cenami_podniesionymi_o_procent()
        ' Form5 takes its starting percentage from this setting; the test reads it back from
        ' NumericUpDown_Procent.
        Ustaw("Procent podniesienia ceny", "10")
        Dim Id As Integer = Ostatni_ID()
        Dim Kontrahent As String = "", Procent As Decimal, Wierszy As Integer
        Jak_Uzytkownik(Sub(o)
                           ' With sales documents on, saving the PZ opens Form5, answered here by
                           ' clicking its Zapisz.
                           JK_Module_XML2OPT_PZ.Wlacz_generowanie_dokumentu_sprzedazy = True
                           o.Gdy(Of Form5)(Sub(f5)
                                               Kontrahent = f5.ComboBox_KNT.Text
                                               Procent = f5.NumericUpDown_Procent.Value
                                               Wierszy = f5.DGV_Pozycje.Rows.Count
                                               f5.Button_Zapisz.PerformClick()
                                           End Sub)
                           Importuj("elektromax_fv_2poz.xml", XML1)
                       End Sub)

        Assert.Equal("[ELEKTROMAX] Elektro-Max S.A.", Kontrahent)
        Assert.Equal(10D, Procent)
        Assert.Equal(2, Wierszy)
        Dim Dokumenty = Nowe_Dokumenty(Id)
        ' The PZ is saved first and the sales document after it, so they come back in this order
        ' from Nowe_Dokumenty.
        Assert.Equal({307, 302}, Dokumenty.Select(Function(d) CInt(d("TrN_TypDokumentu"))).ToArray)
        Dim PZ As DataRow = Dokumenty(0), FA As DataRow = Dokumenty(1)
        Assert.Equal(302000, CInt(FA("TrN_Rodzaj")))
        Assert.StartsWith("FA/", CStr(FA("TrN_NumerPelny")))
        Assert.Equal(3, CInt(FA("TrN_PodID")))
        ' The sales document uses the same warehouse as the PZ it was made from.
        Assert.Equal(CInt(PZ("TrN_MagZrdId")), CInt(FA("TrN_MagZrdId")))
        Assert.Equal(New Date(2025, 11, 25), CDate(FA("TrN_DataWys")).Date)
        Assert.Equal(New Date(2025, 11, 24), CDate(FA("TrN_DataOpe")).Date)
        ' 18.00 and 4.35 raised by 10 % (rounded to grosze).
        Sprawdz_Pozycje(Pozycje(FA("TrN_TrNID")), {"PAPIER-A4-80", 5, 19.8D}, {"YDY-3X2,5", 100, 4.79D})
    End Sub

    <Fact>
    Public Sub Dokument_dodatkowy_WZ_z_pozycji_pliku_dla_dostawcy_z_pliku()
        Dim Id As Integer = Ostatni_ID()
        Dim Symbol As String = "", Kontrahent As String = ""
        Jak_Uzytkownik(Sub(o)
                           Wczytaj("elektromax_fv.xml", XML1)
                           ' The extra document is chosen by the exact combo text; nothing is
                           ' saved as a PZ in this test.
                           Okno.ComboBox_GenerujDokument.SelectedIndex = Okno.ComboBox_GenerujDokument.FindStringExact("WZ - Wydanie Zewnętrzne")
                           o.Gdy(Of Form5)(Sub(f5)
                                               Symbol = f5.Text
                                               Kontrahent = f5.ComboBox_KNT.Text
                                               f5.Button_Zapisz.PerformClick()
                                           End Sub)
                           ' Only this button saves, so the single new header must be the WZ, with
                           ' the file's quantities and prices unchanged.
                           Okno.Button_ZapiszDokumeny.PerformClick()
                       End Sub)

        ' Form5's caption ends with the symbol of the document it is about to write.
        Assert.EndsWith("WZ", Symbol)
        Assert.Equal("[ELEKTROMAX] Elektro-Max S.A.", Kontrahent)
        Dim WZ As DataRow = Assert.Single(Nowe_Dokumenty(Id))
        Assert.Equal(306, CInt(WZ("TrN_TypDokumentu")))
        Assert.Equal(306000, CInt(WZ("TrN_Rodzaj")))
        Assert.StartsWith("WZ/", CStr(WZ("TrN_NumerPelny")))
        Assert.Equal(3, CInt(WZ("TrN_PodID")))
        Assert.Equal(1, CInt(WZ("TrN_MagZrdId")))
        Assert.Equal(New Date(2025, 11, 25), CDate(WZ("TrN_DataWys")).Date)
        Assert.Equal(New Date(2025, 11, 24), CDate(WZ("TrN_DataOpe")).Date)
        Sprawdz_Pozycje(Pozycje(WZ("TrN_TrNID")), {"PAPIER-A4-80", 5, 18}, {"YDY-3X2,5", 100, 4.35D})
    End Sub

    <Fact>
    Public Sub Aktualizacja_towarow_w_innej_bazie_przepisuje_pola_i_wybrane_ceny()
        Ustaw("Czy aktualizować towary w innych bazach <Tak/Nie>", "Tak")
        ' One target database, CDN_Demo2; products there are found by Twr_Kod and only the listed
        ' fields and price names are copied.
        Ustaw("Nazwy SQL baz do aktualizacji rozdzielone średnikiem", "CDN_Demo2")
        Ustaw("Nazwa pola do odszukania towaru w innych bazach", "Twr_Kod")
        Ustaw("Nazwy pól do aktualizacji w innych bazach rozdzielone średnikiem", "Twr_Nazwa;Twr_Opis")
        Ustaw("Nazwy cen do aktualizacji w innych bazach rozdzielone średnikiem", "Detaliczna")
        ' Every price there differs from CDN_Demo's before the import.
        Tabela_Bazy("CDN_Demo2", "UPDATE CDN.TwrCeny SET TwC_Wartosc = 1")
        Jak_Uzytkownik(Sub(o) Importuj("elektromax_fv.xml", XML1))

        ' The saved PZ holds the paper and the cable: both take name and description from CDN_Demo.
        Dim Papier As DataRow = Tabela_Bazy("CDN_Demo2", "SELECT Twr_Nazwa, Twr_Opis FROM CDN.Towary WHERE Twr_Kod = @p0", "PAPIER-A4-80").Rows(0)
        Assert.Equal("Papier ksero A4 80 g/m², 500 arkuszy", CStr(Papier("Twr_Nazwa")))
        ' CDN_Demo has no description for the paper, so the copied Twr_Opis is NULL.
        Assert.True(IsDBNull(Papier("Twr_Opis")))
        ' A product not on the document keeps its old name there.
        Assert.Equal("Kawa Arabica 1kg ziarno", CStr(Tabela_Bazy("CDN_Demo2", "SELECT Twr_Nazwa FROM CDN.Towary WHERE Twr_Kod = @p0", "KAWA-ARAB-1KG").Rows(0)(0)))
        ' An SQL error during the update shows up only in the status log, not as an exception, so
        ' the log is searched for it.
        Assert.DoesNotContain(Dziennik(), Function(w) w.Contains("Błąd wykonania polecenia"))
        ' Only the retail price (number 2) of the two products takes CDN_Demo's value.
        Dim Zmienione = Tabela_Bazy("CDN_Demo2", "SELECT TwC_TwrID, TwC_TwCNumer, TwC_Wartosc FROM CDN.TwrCeny WHERE TwC_Wartosc <> 1 ORDER BY TwC_TwrID").Rows.Cast(Of DataRow).ToList
        ' Assert.Equal compares the query's ids as a sequence with the array, in the ORDER BY
        ' TwC_TwrID order.
        Assert.Equal({5, 6}, Zmienione.Select(Function(w) CInt(w("TwC_TwrID"))))
        Assert.All(Zmienione, Sub(w) Assert.Equal(2, CInt(w("TwC_TwCNumer"))))
        Assert.Equal({24.99D, 6.5D}, Zmienione.Select(Function(w) Kwota(w("TwC_Wartosc"))))
    End Sub

    <Fact>
    Public Sub Porownanie_z_ZD_pokazuje_zamowienie_obok_pliku_i_niczego_nie_zapisuje()
        Ustaw("Czy pokazywać dokumenty ZD tylko kontrahenta z pliku", "Tak")
        Dim Id As Integer = Ostatni_ID()
        ' Both flags start True, so if Form6 never opened the Assert.False checks below would
        ' fail.
        Dim OK_Wlaczony As Boolean = True, Bez_ZD_Wlaczony As Boolean = True
        Dim Ilosci As New Dictionary(Of String, Object)
        Dim Roznica_Herbaty As Object = Nothing
        Jak_Uzytkownik(Sub(o)
                           Wczytaj("hurtpol_fv.xml", XML1)
                           o.Gdy(Of Form6)(Sub(f6)
                                               OK_Wlaczony = f6.Button_OK.Enabled
                                               Bez_ZD_Wlaczony = f6.Button_Zamknij.Enabled
                                               For Each w As DataGridViewRow In f6.DGV_Elem.Rows
                                                   ' Quantities are keyed by product code; an order
                                                   ' line that the invoice lacks has no quantity in the
                                                   ' grid (Nothing).
                                                   Ilosci(CStr(w.Cells("DGV_Elem_TwrKod").Value)) = w.Cells("DGV_Elem_IloscJM").Value
                                                   If CStr(w.Cells("DGV_Elem_TwrKod").Value) = "HERB-CZARNA-100" Then Roznica_Herbaty = w.Cells("DGV_Elem_Roznica_Cen").Value
                                               Next
                                               ' Closing with the abort button ends the comparison
                                               ' without saving anything.
                                               f6.Button_Przerwij_Import.PerformClick()
                                           End Sub)
                           ' The compare button opens Form6 with OK and "without ZD" disabled,
                           ' which the asserts below check.
                           Okno.Button_Porownaj_z_ZD.PerformClick()
                       End Sub)

        Assert.False(OK_Wlaczony)
        Assert.False(Bez_ZD_Wlaczony)
        Assert.Equal({"HERB-CZARNA-100", "KAWA-ARAB-1KG", "WODA-NGAZ-15"}, Ilosci.Keys.OrderBy(Function(k) k).ToArray)
        ' The invoice's quantities stand next to the order's lines; the water is not invoiced.
        Assert.Equal(6.0, CDbl(Ilosci("KAWA-ARAB-1KG")))
        Assert.Equal(25.0, CDbl(Ilosci("HERB-CZARNA-100")))
        Assert.True(IsNothing(Ilosci("WODA-NGAZ-15")))
        ' 9.50 against 9.80: 100 - 96.94 = 3.06 %.
        Assert.Equal(3.06, CDbl(Roznica_Herbaty), 2)
        Assert.Empty(Nowe_Dokumenty(Id))
    End Sub

    <Fact>
    Public Sub Regula_dokument_z_ciagiem_z_listy_w_numerze_jest_pomijany()
        ' List items are separated by semicolons; "/FV/2025/" is contained in the number
        ' EM/FV/2025/1187, so the document is skipped.
        Ustaw("Pomijaj dokumenty zawierające w numerze dokumentu ciąg znaków", "PSK;/FV/2025/")
        Dim Id As Integer = Ostatni_ID()
        Dim Okna = Jak_Uzytkownik(Sub(o)
                                      Wczytaj("elektromax_fv.xml", XML1)
                                      ' The rule reads Naglowek.NrDokumentu, which the XML parsers leave
                                      ' empty (they fill NumerObcy); the number is put there
                                      ' as the one parser that fills it does.
                                      Dim d = JK_Module_XML2OPT_PZ.JK_Dokumenty(0)
                                      d.Naglowek.NrDokumentu = d.Naglowek.NumerObcy
                                      ' The changed element is written back into the list because
                                      ' saving reads JK_Dokumenty.
                                      JK_Module_XML2OPT_PZ.JK_Dokumenty(0) = d
                                      Okno.Button_Zapisz.PerformClick()
                                  End Sub)
        Assert.Empty(Nowe_Dokumenty(Id))
        ' No demo message means the document never reached the save itself.
        Assert.DoesNotContain(Okna.Komunikaty, Function(k) k.Contains("Wersja DEMO"))

        ' A list without a matching string lets the same document through.
        Ustaw("Pomijaj dokumenty zawierające w numerze dokumentu ciąg znaków", "PSK;;AAA;")
        ' No reload: the document still in JK_Dokumenty, with NrDokumentu filled, is saved again.
        Jak_Uzytkownik(Sub(o) Okno.Button_Zapisz.PerformClick())
        Assert.Equal("EM/FV/2025/1187", CStr(Assert.Single(Nowe_Dokumenty(Id))("TrN_NumerObcy")))
    End Sub

    <Fact>
    Public Sub Regula_waluta_pozycji_tylko_gdy_ustawienie_mowi_Pozycji()
        Dim Id As Integer = Ostatni_ID()
        ' The key ends in a space and is used exactly as stored; the same AR file is imported once
        ' per setting, Nagłówka first.
        Ustaw("Dla pozycji walutowych używać waluty z ", "Nagłówka")
        Jak_Uzytkownik(Sub(o) Importuj("elektromax_ar.xml", XML_AR))
        Ustaw("Dla pozycji walutowych używać waluty z ", "Pozycji")
        Jak_Uzytkownik(Sub(o) Importuj("elektromax_ar.xml", XML_AR))

        Dim Dokumenty = Nowe_Dokumenty(Id)
        Assert.Equal(2, Dokumenty.Count)
        ' DBNull is not Nothing, so If keeps it, but its ToString is empty; NULL and blank both
        ' end up as "".
        Dim Waluty = Function(d As DataRow) Pozycje(d("TrN_TrNID")).Select(Function(w) If(w("TrE_Waluta"), "").ToString.Trim).ToArray
        ' Header currency PLN: the EUR line is taken in PLN ...
        Assert.Equal({"", ""}, Waluty(Dokumenty(0)).Select(Function(w) If(w = "PLN", "", w)).ToArray)
        ' ... unless the lines' own currency is chosen; the PLN line stays in the document currency.
        Assert.Equal({"EUR", ""}, Waluty(Dokumenty(1)).Select(Function(w) If(w = "PLN", "", w)).ToArray)
        For Each d In Dokumenty
            ' The choice of currency changes only TrE_Waluta: both documents keep 10 × 1 and 1 ×
            ' 48, and the payment form "przelew".
            Sprawdz_Pozycje(Pozycje(d("TrN_TrNID")), {"YDY-3X2,5", 10, 1}, {"WKRETAKI-12", 1, 48})
            Assert.Equal("przelew", CStr(Tabela("SELECT FPl_Nazwa FROM CDN.FormyPlatnosci WHERE FPl_FPlId = @p0", d("TrN_FPlId")).Rows(0)(0)))
        Next
    End Sub

    <Fact>
    Public Sub Regula_kontrola_sum_ostrzega_gdy_zapis_rozni_sie_od_pliku()
        ' Three lines in the file, two written by the demo: net, VAT and gross differ.
        Jak_Uzytkownik(Sub(o) Importuj("elektromax_fv.xml", XML1))
        Dim Ostrzezenia = Dziennik().Where(Function(w) w.StartsWith("Wykryto różnice w podsumowaniu")).ToList
        ' Three warnings: net, VAT and gross each differ because the third line was not written.
        Assert.Equal(3, Ostrzezenia.Count)
        ' The net warning holds the saved 525,00 (5 × 18 + 100 × 4.35) and 621,00, formatted with
        ' a decimal comma.
        Assert.Contains(Ostrzezenia, Function(w) w.Contains("NETTO") AndAlso w.Contains("525,00") AndAlso w.Contains("621,00"))
        Assert.Contains(Ostrzezenia, Function(w) w.Contains("VAT"))
        Assert.Contains(Ostrzezenia, Function(w) w.Contains("BRUTTO"))

        ' Two lines whose totals are the file's: no warning.
        Jak_Uzytkownik(Sub(o) Importuj("elektromax_fv_2poz.xml", XML1))
        ' Dziennik holds only the log since the last file was opened, so the first import's
        ' warnings are not seen here.
        Assert.DoesNotContain(Dziennik(), Function(w) w.Contains("Wykryto różnice"))
        Assert.Contains(Dziennik(), Function(w) w.StartsWith("Zapisano dokument PZ/"))
    End Sub

End Class
