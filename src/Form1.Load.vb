' Sets up the PZ import form when it loads. It reads stored settings through Rejestr_Odczytaj into
' shared fields of JK_Module_XML2OPT_PZ and Form1, wires the goods grid over CDN.Towary, and fills
' the list of supplier file formats. That list comes from a stored comma-separated flag list,
' which is first lengthened to match the rows Form4 loads, so each flag's position is a format
' number. The settings are read before the refresh button is clicked. The unit mapping and the
' saved file type are handled after that click, and _load is cleared last. Konfiguracja_Call opens
' Form4, where those settings are edited.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Bazy_Module
Imports JK_Bibliotekax_4.BD
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_SQL_Module
Imports JK_Bibliotekax_4.JK_Delegaty_Module
Imports JK_Bibliotekax_4.JK_Tablice_Przestawnej_Module
Imports JK_Bibliotekax_4.JK_RegexModule
Imports JK_Bibliotekax_4.My_Konfiguracja_Module
Imports JK_Bibliotekax_4.JK_Wielofirmowosc_Module
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Grid
Imports JK_Bibliotekax_4.JK_Dokument_Class
Imports JK_Bibliotekax_4.JK_Support_Optima_Online_Module
Imports JK_Bibliotekax_4.Module_JK_Licencja

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

#Region "Zmienne"
    ''' <summary>
    ''' Set near the end of Form1_Load. It is True only when the stored answer, trimmed and
    ''' upper-cased, is exactly "TAK"; any other text, including empty, gives False.
    ''' </summary>
    Public _Uzyj_Obcy_NumerPelny As Boolean

#End Region

    ''' <summary>
    ''' The order matters: grid and format list first, then the remaining settings, then a refresh,
    ''' then the saved file-type choice. Later steps index into the combo boxes filled by earlier
    ''' ones.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        _Czy_Wersja_Demo = _Czy_Wersja_Demo  ' aktualizacja statusu demo USTANDARDY
        _Licencja_WersjaNr = _Licencja_WersjaNr  ' aktualizacja statusu demo USTANDARDY
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True
        JK_OPT_Wielofirmowosc((CType(Me, Form)), False)
        ' Runs on every load and overwrites "Parametry2". The value is the current time as text
        ' with 12345 appended, passed twice through JK_Kr.
        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True), True), False)
        Me.Text = "Import PZ z XML [" + _Licencja_Wersja + " ver." + My.Application.Info.Version.ToString + "]"
        '
        Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

        '
        Dim kolumny As New JKDGV_Class.Kolumny_Class
        ' In SQL Server, + with a NULL operand yields NULL under default settings, so a missing EAN
        ' or catalogue number is taken as empty text. The CHAR(13) separators put code, EAN and
        ' number on separate lines of the wrapped cell.
        kolumny.AddNew(New JKDGV_Class.Kolumny_Class.Kolumna_Class With {.DGV_DomyslnieWidoczna = True, .DGV_WrapMode = True, .SQL_DataColumn_Select = "twr_kod + CHAR(13) + ISNULL(twr_ean, '') + CHAR(13) + ISNULL(twr_numerkat, '')", .SQL_DataColumn_Alias = "Towar", .DGV_ColumnHeaderText = "Kod towaru / EAN / Nr Kat"})
        kolumny.AddNew(New JKDGV_Class.Kolumny_Class.Kolumna_Class With {.DGV_DomyslnieWidoczna = True, .SQL_DataColumn_Select = "Twr_KodDostawcy", .SQL_DataColumn_Alias = "Twr_KodDostawcy", .DGV_ColumnHeaderText = "Kod u dostawcy"})
        kolumny.AddNew(New JKDGV_Class.Kolumny_Class.Kolumna_Class With {.DGV_DomyslnieWidoczna = True, .DGV_CellAlignment = DataGridViewContentAlignment.BottomRight, .DGV_WrapMode = True, .SQL_DataColumn_Select = "twr_nazwa", .SQL_DataColumn_Alias = "twr_nazwa", .DGV_ColumnHeaderText = "Nazwa towaru"})
        kolumny.AddNew(New JKDGV_Class.Kolumny_Class.Kolumna_Class With {.DGV_DomyslnieWidoczna = False, .SQL_DataColumn_Select = "Twr_twrID", .SQL_DataColumn_Alias = "Twr_TwrID", .DGV_ColumnHeaderText = "Twr_twrID"})
        ' The semicolons returned by dbo.JK_EAN_x get a trailing space, so the wrapped cell can
        ' break a long list of extra EANs between entries.
        kolumny.AddNew(New JKDGV_Class.Kolumny_Class.Kolumna_Class With {.DGV_DomyslnieWidoczna = True, .SQL_DataColumn_Select = "replace(dbo.JK_EAN_x(CDN.Towary.Twr_TwrId),';','; ')", .SQL_DataColumn_Alias = "Eany", .DGV_WrapMode = True, .DGV_ColumnHeaderText = "Eany dodatkowe"})

        ' The grid helper is built only inside this With block and is not kept in a field. Its
        ' settings and filter/refresh buttons are fixed here, once per load.
        With New JKDGV_Class(DGV_Towary, kolumny, Nothing, Button_Towary_Filtruj, Button_Towary_FiltrujKasuj, TextBox2, Nothing, Button_Odswiez, True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, "CDN.Towary", Nothing, "Towar", False, -1, Nothing, Nothing)
            .Ukryj_Menu_Tylko_Odczyt_Danych()
        End With


        ' These flags follow the same "TAK" rule as _Uzyj_Obcy_NumerPelny. Any other stored text
        ' leaves the option off.
        JK_Module_XML2OPT_PZ.Czy_umozliwic_mapowania_towarow = (Rejestr_Odczytaj("Czy umożliwić mapowania towarów", False).ToString.Trim.ToUpper = "TAK")
        Panel_Dokumenty_Dodatkowe.Enabled = (Rejestr_Odczytaj("Włącz generowanie dokumentu dodatkowych", False).ToString.Trim.ToUpper = "TAK")
        Przepisuj_nazwe_towaru_z_pliku_do_pozycji = (Rejestr_Odczytaj("Przepisuj nazwę towaru z pliku do pozycji", False).ToString.Trim.ToUpper = "TAK")
        JK_Module_XML2OPT_PZ.co_zakladac_Towary_Uslugi = Rejestr_Odczytaj("Zakładane pozycje cennika to:", False)

        ' Ustawienia formatów  1,1,0,0
        Dim f4 As New Form4
        f4.Wczytaj_Dane()
        ' One row of Form4's grid is left out of the count. For example, 60 rows gives 59 formats.
        Dim wsz_pozycji As Integer = f4.DGV.Rows.Count - 1
        ' Builds the default flag list with one "1" per format. With wsz_pozycji = 59 the loop
        ' adds 58 more ",1", giving 59 enabled formats. With 1 or fewer it stays just "1".
        Dim domyslne As String = "1"
        For i = 1 To wsz_pozycji - 1
            domyslne += ",1"
        Next i
        Dim T() As String = Rejestr_Odczytaj_DopiszJakNieMa("Ustawienia formatów", domyslne).ToString.Split(","c)
        ReDim Preserve T(99 - T.Length + 1)
        ' Any slot that the resize left empty becomes "0", a disabled flag.
        For i = 0 To T.Length - 1
            If IsNothing(T(i)) Then
                T(i) = "0"
            End If
        Next
        '
        Dim Ustawienia_formatow As String = Rejestr_Odczytaj("Ustawienia formatów", False).ToString
        Dim D As Integer = Ustawienia_formatow.Split(","c).Length
        ' Extends the stored list until it covers every format row, saving after each pass. For
        ' example, D = 57 and wsz_pozycji = 59 gives three passes, each adding "1" after
        ' JK_LastChar with ",". When D is already larger than wsz_pozycji, nothing runs.
        For i = D To wsz_pozycji
            Ustawienia_formatow = JK_LastChar(Ustawienia_formatow, ",") + "1"
            Rejestr_Zapisz("Ustawienia formatów", Ustawienia_formatow, False)
        Next i
        '
        T = Rejestr_Odczytaj("Ustawienia formatów", False).ToString.Split(","c)
        ComboBox_TypPliku.Items.Clear()

        ' A format is listed only when its flag is exactly "1", with no trimming. Items are added
        ' in format order, so a combo index counts only enabled formats and is not the format
        ' number. If T has fewer than 59 entries, the first missing index throws and ends the
        ' list. The items added so far stay.
        Try
            If T(0) = "1" Then ComboBox_TypPliku.Items.Add("ABC DATA S.A. (np. INVOICE_RF91000.xml)")
            If T(1) = "1" Then ComboBox_TypPliku.Items.Add("Max Computers Sp. z o.o. (np. eMV_171012_0017.xml)")
            If T(2) = "1" Then ComboBox_TypPliku.Items.Add("Komputronik S.A. (np. FV-321000_2017_10_10100.txt)")
            If T(3) = "1" Then ComboBox_TypPliku.Items.Add("'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22 (np. np. FV-321000_2017_10_10100.txt)")
            If T(4) = "1" Then ComboBox_TypPliku.Items.Add("AB SPÓŁKA AKCYJNA (np. I1720841.xml)")
            If T(5) = "1" Then ComboBox_TypPliku.Items.Add("Incom Group S.A. (np. IGSP_166400.xml)")
            If T(6) = "1" Then ComboBox_TypPliku.Items.Add("LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)")
            If T(7) = "1" Then ComboBox_TypPliku.Items.Add("PATIO DYSTRYBUCJA SP. Z O.O. (np. FA_5975_L_17.xml)")
            If T(8) = "1" Then ComboBox_TypPliku.Items.Add("MILAN Polska Sp. z o.o. (np. FA_5975_L_17.xml)")
            If T(9) = "1" Then ComboBox_TypPliku.Items.Add("Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)")
            If T(10) = "1" Then ComboBox_TypPliku.Items.Add("XML 1 (np. HAGER_invoice_DEMO.XML)")
            If T(11) = "1" Then ComboBox_TypPliku.Items.Add("VILMORIN GARDEN Sp. z o.o. (np. 01526A18.xml)")
            If T(12) = "1" Then ComboBox_TypPliku.Items.Add("CENTRUM OGRODNICZE OSTASZEWO SP.Z.O.O (np. GJT_F.000876.18_20180122_1.xml)")
            If T(13) = "1" Then ComboBox_TypPliku.Items.Add("XML 2 (np. 35660302.xml)")
            If T(14) = "1" Then ComboBox_TypPliku.Items.Add("AGCO Parts Division (np. T0134836.xml)")
            If T(15) = "1" Then ComboBox_TypPliku.Items.Add("Pentel (np. 20190124_122006_5900001442302_INVOIC_FV11809608.xml)")
            If T(16) = "1" Then ComboBox_TypPliku.Items.Add("CDC (np. FV.txt)")
            If T(17) = "1" Then ComboBox_TypPliku.Items.Add("ZIBI (np. zibi.csv)")
            If T(18) = "1" Then ComboBox_TypPliku.Items.Add("RAYAN (np. FS_671_03_2019.xml)")
            If T(19) = "1" Then ComboBox_TypPliku.Items.Add("Rystor (np. FA_5975_L_17.xml)")
            If T(20) = "1" Then ComboBox_TypPliku.Items.Add("W.P.C. (np. FA_5975_L_17.xml)")
            If T(21) = "1" Then ComboBox_TypPliku.Items.Add("CDC (np. FV1904-00123.xml)")
            If T(22) = "1" Then ComboBox_TypPliku.Items.Add("Biurfol (np. Faktura_FS2019_2_H2_5.xml)")
            If T(23) = "1" Then ComboBox_TypPliku.Items.Add("Sarantis (np. fk_2310751961.xml)")
            If T(24) = "1" Then ComboBox_TypPliku.Items.Add("KLEKS (np. WZ-16.xml)")
            If T(25) = "1" Then ComboBox_TypPliku.Items.Add("SEWERA (np. SEWERA 071819130709.csv)")
            If T(26) = "1" Then ComboBox_TypPliku.Items.Add("Intercars (np.Order_2966 - 1.xml)")
            If T(27) = "1" Then ComboBox_TypPliku.Items.Add("Vaupe")
            If T(28) = "1" Then ComboBox_TypPliku.Items.Add("Herlitz")
            If T(29) = "1" Then ComboBox_TypPliku.Items.Add("Emerson")
            If T(30) = "1" Then ComboBox_TypPliku.Items.Add("Also")
            If T(31) = "1" Then ComboBox_TypPliku.Items.Add("ZIBI_nowy")
            If T(32) = "1" Then ComboBox_TypPliku.Items.Add("Colop")
            If T(33) = "1" Then ComboBox_TypPliku.Items.Add("Kamsoft_XML")
            If T(34) = "1" Then ComboBox_TypPliku.Items.Add("Kamsoft_KT0")
            If T(35) = "1" Then ComboBox_TypPliku.Items.Add("Eurocash_TXT")
            If T(36) = "1" Then ComboBox_TypPliku.Items.Add("Polcan (xml)")
            If T(37) = "1" Then ComboBox_TypPliku.Items.Add("PGP (xml)")
            If T(38) = "1" Then ComboBox_TypPliku.Items.Add("Optima (xml)")
            If T(39) = "1" Then ComboBox_TypPliku.Items.Add("Rejs Sp. z o.o. (csv)")
            If T(40) = "1" Then ComboBox_TypPliku.Items.Add("ZIAJA (xml)")
            If T(41) = "1" Then ComboBox_TypPliku.Items.Add("Subiekt EPP")
            If T(42) = "1" Then ComboBox_TypPliku.Items.Add("TOPTEL")
            If T(43) = "1" Then ComboBox_TypPliku.Items.Add("E-Smart Digital Media S.A.")
            If T(44) = "1" Then ComboBox_TypPliku.Items.Add("Press Glass sp. z o.o.")
            If T(45) = "1" Then ComboBox_TypPliku.Items.Add("Yawal S.A.")
            If T(46) = "1" Then ComboBox_TypPliku.Items.Add("TRYUMF sp. z o. o.")
            If T(47) = "1" Then ComboBox_TypPliku.Items.Add("BERTUS")
            If T(48) = "1" Then ComboBox_TypPliku.Items.Add("Peppol_eu")
            If T(49) = "1" Then ComboBox_TypPliku.Items.Add("SBS Sp. z o.o.")
            If T(50) = "1" Then ComboBox_TypPliku.Items.Add("Decco S.A.")
            If T(51) = "1" Then ComboBox_TypPliku.Items.Add("Faktura_XML_AR (np. ARInvoices1000.xml)")
            If T(52) = "1" Then ComboBox_TypPliku.Items.Add("JPK_FA_v4")
            If T(53) = "1" Then ComboBox_TypPliku.Items.Add("TelForceOne")
            If T(54) = "1" Then ComboBox_TypPliku.Items.Add("wFirma (np. zamowienie30271-2024.csv)")
            If T(55) = "1" Then ComboBox_TypPliku.Items.Add("DIFOX (np. 74994405.csv)")
            If T(56) = "1" Then ComboBox_TypPliku.Items.Add("Beck+Heun")
            If T(57) = "1" Then ComboBox_TypPliku.Items.Add("TEKNOMET_Sprzedaz_xls")
            If T(58) = "1" Then ComboBox_TypPliku.Items.Add("TEKNOMET_Zakup_xls")
            '
        Catch ex As Exception
            oo()
        End Try

        ' New goods get this unit when created; the value is taken as stored, without trimming.
        JK_Module_XML2OPT_PZ.DefaultUnit = Rejestr_Odczytaj("Domyślna JM dla nowych towarów", False).ToString

        ' test:

        If JK_Stop("Pokaż nową formatkę mapowania") Then
            Dim Mapowanie_JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(JK_Module_XML2OPT_PZ.DefaultUnit, JK_Module_XML2OPT_PZ.DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
        End If


        JK_Module_XML2OPT_PZ.Wlacz_generowanie_dokumentu_sprzedazy = Rejestr_Odczytaj("Włącz generowanie dokumentu sprzedaży <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK"
        ' CInt throws on an empty or non-numeric stored value. This is outside any Try, so a bad
        ' setting stops the load here.
        JK_Module_XML2OPT_PZ.Rodzaj_dokumentu_sprzedazy = CInt(Rejestr_Odczytaj("Rodzaj dokumentu sprzedaży", False).ToString.Trim)
        JK_Module_XML2OPT_PZ.Typ_dokumentu_sprzedazy = CInt(Rejestr_Odczytaj("Typ dokumentu sprzedaży", False).ToString.Trim)
        JK_Module_XML2OPT_PZ.Symbol_dokumentu_sprzedazy = Rejestr_Odczytaj("Symbol dokumentu sprzedaży", False).ToString.Trim
        JK_Module_XML2OPT_PZ.Dokumenty_dodatkowe_Rodzaje = Rejestr_Odczytaj("Rodzaje dokumentów dodatkowych", False)
        JK_Module_XML2OPT_PZ.Dokumenty_dodatkowe_Typy = Rejestr_Odczytaj("Typy dokumentów dodatkowych", False)
        JK_Module_XML2OPT_PZ.Dokumenty_dodatkowe_Symbole = Rejestr_Odczytaj("Symbole dokumentów dodatkowych <FA,WZ,RO>", False)
        JK_Module_XML2OPT_PZ.Dokumenty_dodatkowe_Nazwy = Rejestr_Odczytaj("Nazwy dokumentów dodatkowych <FA - Faktura sprzedaży,WZ - Wydanie Zewnętrzne,RO - Rezerwacja Odbiorcy>", False)
        ' Split always returns at least one element, even an empty string gives one item. So
        ' selecting index 0 below has an item to select once Dokumenty_dodatkowe_Nazwy holds text.
        ComboBox_GenerujDokument.Items.AddRange(JK_Module_XML2OPT_PZ.Dokumenty_dodatkowe_Nazwy.Split(","c))
        ComboBox_GenerujDokument.SelectedIndex = 0

        ' Lets pending window messages run before the grid refresh below.
        My.Application.DoEvents()

        ' The form is not shown yet, so PerformClick would do nothing; the click is raised directly.
        InvokeOnClick(Button_Odswiez, EventArgs.Empty)

        ' Uzupełnianie "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>" wg typów jednostki miar <Gru_Typ = 32> z tabeli <CDN.Grupy>.
        Dim T0 As DataTable = Tabela_Select("Gru_Nazwa", "CDN.Grupy", "(Gru_Typ = 32)", "", False, 0)
        ' The mapping is stored as "FROM^TO" pairs joined by "#". For example, the default yields
        ' PCE^SZT, L^LITR and L.^LITR.
        Dim M = Rejestr_Odczytaj_DopiszJakNieMa("Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR")
        Dim Pozycje_M() As String = M.Split("#"c)
        For Each R As DataRow In T0.Rows
            Dim Czy_dopisac As Boolean = True
            For Each poz As String In Pozycje_M
                ' Looks only for the identity pair of each unit, compared case-insensitively. For
                ' example, group "SZT" needs "SZT^SZT". None of the three default pairs match, so
                ' it gets appended.
                If poz.ToUpper = (R("Gru_Nazwa") & "^" & R("Gru_Nazwa")).ToString.ToUpper Then
                    Czy_dopisac = False
                    Exit For
                End If
            Next
            If Czy_dopisac Then
                ' The stored value is reread before each append, so appends from earlier rows are
                ' kept. Pozycje_M is not rebuilt, so matches are checked only against the pairs
                ' that existed before the loop. The appended pair is upper-cased.
                M = Rejestr_Odczytaj("Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", False)
                Rejestr_Zapisz("Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", M & "#" & (R("Gru_Nazwa") & "^" & R("Gru_Nazwa")).ToString.ToUpper, False)
            End If
        Next
        ' The key includes the value of the item selected in ComboBox_Bazy_Wielofirmowosc, so each
        ' database keeps its own choice; with no item selected this line fails. A stored value at
        ' or beyond the number of enabled formats, e.g. after formats are switched off, selects
        ' the last one.
        ComboBox_TypPliku.SelectedIndex = Math.Min(CInt(Rejestr_Odczytaj_DopiszJakNieMa("Wybrany typ pliku " & ComboBox_Bazy_Wielofirmowosc.SelectedItem.value, "0")), ComboBox_TypPliku.Items.Count - 1)
        ' Same "TAK" rule as the other flags. It is read only after the refresh click and the
        ' file-type selection above have run.
        _Czy_Kontrola_z_ZD = (Rejestr_Odczytaj("Czy generować PZ z dokumentu ZD <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
        _Uzyj_Obcy_NumerPelny = (Rejestr_Odczytaj("Czy użyć numeru obcego dla zakładanego dokumentu (przydatne gdy generujemy np. Faktury)", False).ToString.Trim.ToUpper = "TAK")
        ' Cleared only after every combo box has been filled and given its selection.
        _load = False
        TSL_Status.Visible = True : TSL_Status.Text = ""
    End Sub


    ''' <summary>
    ''' Opens a new Form4 modally, owned by this form; Form4 is also where the format rows counted
    ''' in Form1_Load come from. Nothing here rereads the settings when the dialog closes.
    ''' Form1_Load applies them on the next load.
    ''' </summary>
    Sub Konfiguracja_Call()
        With New Form4
            .ShowDialog(Me)
        End With
    End Sub

End Class
