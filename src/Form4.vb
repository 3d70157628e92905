' Lets the user pick which invoice import formats are enabled and, when the form is opened in test
' mode, checks a chosen file against every listed format. Wczytaj_Dane builds one grid row per
' format from a comma-separated string of "1"/"0" flags read through JK_Rejestry, and
' Button_Zapisz_Click writes the flags back in the same row order. The test button reads the file
' once, then calls Testuj_Plik for each row in turn. Testuj_Plik matches the row's label text to a
' parser in JK_Module_XML2OPT_PZ and resets that module's shared document state before each
' attempt. The grid's row order, the flag positions in the stored string, and the label strings
' used by the Select Case must all stay in step.
Imports System.IO
Imports System.Windows.Forms.DataGridView


Public Class Form4

    Dim _load As Boolean = True
    Dim JK_Progres As New JK_Bibliotekax_4.JK_Progress

    ''' <summary>
    ''' Read only in Me_Load, so it must be set before the form is shown for the test button and the
    ''' test column to appear.
    ''' </summary>
    Public Czy_Testowanie As Boolean = False

    ''' <summary>
    ''' Runs once when the form opens: it prepares the grid, fills it with the saved flags, and only
    ''' then turns on the test controls if they were requested.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        TSMI_Konfiguracja.Visible = False

        DGV.AutoGenerateColumns = False
        DGV.DataSource = Nothing

        Call Wczytaj_Dane()

        ' The test column lives in the designer grid but stays hidden outside test mode, so the
        ' cells that Button_Testuj_Plik_Click writes to are present even when unseen.
        If Czy_Testowanie = True Then
            Button_Testuj_Plik.Visible = True
            DGV.Columns("DGV_Formaty_Test").Visible = True
        End If

        ' Rows added in Wczytaj_Dane can leave a current selection behind, so it is cleared and no
        ' format looks picked when the form opens.
        Call DGV.ClearSelection()

        _load = False
    End Sub

    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' Turns the grid's check column into the stored flag string, one entry per row in display
    ''' order; a row's position in the string is what links it to a format on the next load.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        Dim Ust As String = ""
        ' Example: three rows checked, unchecked, checked give "1,0,1", because a comma is put
        ' before every entry except the first.
        For Each dane_wiertsz As DataGridViewRow In DGV.Rows
            If Ust.Trim <> "" Then
                Ust &= ","
            End If

            ' Uses column index 0, while Wczytaj_Dane sets the same check by the name
            ' DGV_Check_Lic, so that column has to stay first in the designer. CBool turns an
            ' empty cell into "0".
            Ust &= IIf(CBool(dane_wiertsz.Cells(0).Value), "1", "0")
        Next

        ' Only an empty grid leaves the string empty; it is then saved as "1" rather than as an
        ' empty value.
        If Ust.Trim = "" Then
            Ust = "1"
        End If

        ' The name "Ustawienia formatów" must match the one read in Wczytaj_Dane, which falls back
        ' to "1,1,1" when nothing is stored yet.
        Call JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Ustawienia formatów", Ust, False)

        ' The message text tells the user that the new choice takes effect only after the
        ' application restarts. This form does not push the flags to any running import code.
        Call JK_Bibliotekax_4.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.komunikat, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.komunikat, "", "||Aby wprowadzić zmiany uruchom ponownie aplikację!", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.ok, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.brak, Nothing)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Toggles the check when any part of a first-column cell is clicked, not only the box itself.
    ''' Row index -1 is the header row and is skipped.
    ''' </summary>
    Private Sub DGV_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellClick

        If e.ColumnIndex = 0 And e.RowIndex >= 0 Then
            DGV.Rows(e.RowIndex).Cells(0).Value = Not DGV.Rows(e.RowIndex).Cells(0).Value
        End If

    End Sub
    Private Sub DGV_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellContentClick

    End Sub

    ''' <summary>
    ''' Rebuilds all 59 rows in a fixed order, so row n shows flag n of the stored string. A new
    ''' format must be appended at the end, or the saved flags will shift onto the wrong rows. Its
    ''' label must also match a Case in Testuj_Plik exactly.
    ''' </summary>
    Sub Wczytaj_Dane()

        ' Starts as a zero-length array, so if reading the setting throws, every row below gets
        ' "0" and loads unchecked.
        Dim Data(-1) As String

        Try
            ' Example: the default "1,1,1" splits into three entries, which enable only the first
            ' three rows.
            Data = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa("Ustawienia formatów", "1,1,1").ToString.Split(","c)
        Catch ex As Exception

        End Try

        ' Pads the array to 101 entries (indices 0 to 100) so the fixed indices below never go out
        ' of range when the stored string is shorter than the row list. A stored string longer
        ' than 101 entries is cut to its first 101.
        ReDim Preserve Data(100)

        ' ReDim Preserve leaves the new slots as Nothing; they become "0", so formats added after
        ' the flags were last saved load unchecked. For "1,0,1", indices 3 to 100 become "0".
        For i = 0 To Data.Length - 1
            If IsNothing(Data(i)) Then Data(i) = "0"
        Next

        ' Clearing first lets this method run again without duplicating rows.
        DGV.Rows.Clear()

        Dim index As Integer

        index = DGV.Rows.Add(1)
        ' Only the exact text "1" checks a row; any other entry, including " 1" with a space,
        ' leaves it unchecked.
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(0) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "ABC DATA S.A. (np. INVOICE_RF91000.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(1) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Max Computers Sp. z o.o. (np. eMV_171012_0017.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(2) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Komputronik S.A. (np. FV-321000_2017_10_10100.txt)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(3) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22 (np. np. FV-321000_2017_10_10100.txt)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(4) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "AB SPÓŁKA AKCYJNA (np. I1720841.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(5) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Incom Group S.A. (np. IGSP_166400.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(6) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(7) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "PATIO DYSTRYBUCJA SP. Z O.O. (np. FA_5975_L_17.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(8) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "MILAN Polska Sp. z o.o. (np. FA_5975_L_17.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(9) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(10) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "XML 1 (np. HAGER_invoice_DEMO.XML)"


        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(11) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "VILMORIN GARDEN Sp. z o.o. (np. 01526A18.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(12) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "CENTRUM OGRODNICZE OSTASZEWO SP.Z.O.O (np. GJT_F.000876.18_20180122_1.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(13) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "XML 2 (np. 35660302.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(14) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "AGCO Parts Division (np. T0134836.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(15) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Pentel (np. 20190124_122006_5900001442302_INVOIC_FV11809608.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(16) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "CDC (np. FV.txt)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(17) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "ZIBI (np. zibi.csv)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(18) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "RAYAN (np. FS_671_03_2019.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(19) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Rystor (np. FA_5975_L_17.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(20) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "W.P.C. (np. FA_5975_L_17.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(21) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "CDC (np. FV1904-00123.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(22) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Biurfol (np. Faktura_FS2019_2_H2_5.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(23) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Sarantis (np. fk_2310751961.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(24) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "KLEKS (np. WZ-16.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(25) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "SEWERA (np. SEWERA 071819130709.csv)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(26) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Intercars (np.Order_2966 - 1.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(27) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Vaupe"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(28) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Herlitz"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(29) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Emerson"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(30) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Also"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(31) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "ZIBI_nowy"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(32) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Colop"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(33) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Kamsoft_XML"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(34) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Kamsoft_KT0"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(35) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Eurocash_TXT"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(36) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Polcan (xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(37) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "PGP (xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(38) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Optima (xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(39) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Rejs Sp. z o.o. (csv)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(40) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "ZIAJA (xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(41) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Subiekt EPP"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(42) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "TOPTEL"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(43) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "E-Smart Digital Media S.A."

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(44) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Press Glass sp. z o.o."

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(45) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Yawal S.A."

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(46) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "TRYUMF sp. z o. o."

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(47) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "BERTUS"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(48) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Peppol_eu"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(49) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "SBS Sp. z o.o."

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(50) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Decco S.A."

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(51) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Faktura_XML_AR (np. ARInvoices1000.xml)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(52) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "JPK_FA_v4"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(53) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "TelForceOne"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(54) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "wFirma (np. zamowienie30271-2024.csv)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(55) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "DIFOX (np. 74994405.csv)"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(56) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "Beck+Heun"

        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(57) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "TEKNOMET_Sprzedaz_xls"

        ' Last row, index 58. The next new format would use Data(59), which the padding to 101
        ' entries still covers.
        index = DGV.Rows.Add(1)
        DGV.Rows(index).Cells("DGV_Check_Lic").Value = IIf(Data(58) = "1", True, False)
        DGV.Rows(index).Cells("DGV_Formaty_Nazwa").Value = "TEKNOMET_Zakup_xls"

    End Sub

    ''' <summary>
    ''' Test-mode action: it runs every format's parser on one file, whether or not that format is
    ''' checked, and marks each row OK or as a structure error.
    ''' </summary>
    Private Sub Button_Testuj_Plik_Click(sender As Object, e As EventArgs) Handles Button_Testuj_Plik.Click

        Dim Open As New OpenFileDialog

        Dim Filtr As String
        Dim Inicjal As String

        ' The "*.*" file name is preset so that the check below can tell whether the user picked a
        ' file.
        Filtr = "Wszystkie pliki|*.*"
        Inicjal = "*.*"

        Open.Filter = Filtr
        Open.FileName = Inicjal
        Open.ShowDialog()

        ' The dialog result is not read. A cancel leaves FileName as "*.*" and ends the test here.
        If Open.FileName = Inicjal Then Exit Sub

        ' Clears results from an earlier run so that only this file's outcome stays green.
        For Each row As DataGridViewRow In DGV.Rows
            row.Cells("DGV_Formaty_Test").Value = ""
            row.Cells("DGV_Formaty_Test").Style.BackColor = Color.White
            row.Cells("DGV_Formaty_Test").Style.SelectionBackColor = Color.FromArgb(255, 192, 128)
            row.Cells("DGV_Formaty_Test").Style.ApplyStyle(row.Cells("DGV_Formaty_Test").Style)
        Next

        ' Lets the grid repaint the cleared cells before the file read and the parsing loop take
        ' over the UI thread.
        Application.DoEvents()

        ' Every file is decoded as UTF-8 whatever its real encoding, and all parsers receive that
        ' same text.
        Dim enc As Text.Encoding = System.Text.Encoding.UTF8

        Dim plik As New StreamReader(Open.FileName, enc)
        Dim dok As String = plik.ReadToEnd()
        plik.Close()

        ' The loop calls Application.DoEvents, which would let clicks through to the form;
        ' disabling it blocks re-entry into this handler or a save while the test runs.
        Me.Enabled = False

        Dim Czy_Ok As Boolean = False

        ' Rows are tested one after another in grid order, and each call rebuilds the parser
        ' module's state, so an earlier row's result does not feed into a later one.
        For Each row As DataGridViewRow In DGV.Rows
            row.Cells("DGV_Formaty_Test").Value = "Testuję ..."

            ' Scrolling to and selecting the current row, then pumping messages, shows the user
            ' which format is being tried while the UI thread is busy.
            DGV.FirstDisplayedScrollingRowIndex = row.Index   'GoTo Next row
            DGV.Rows(row.Index).Selected = True
            Application.DoEvents()

            ' Each row is matched to its parser by its label text, so editing a label without
            ' editing its Case in Testuj_Plik sends that row to the Case Else path.
            If Testuj_Plik(dok, Open.FileName, Open.SafeFileName, CType(row.Cells("DGV_Formaty_Nazwa").Value, String)) = True Then
                JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                row.Cells("DGV_Formaty_Test").Value = "OK"
                row.Cells("DGV_Formaty_Test").Style.BackColor = Color.LightGreen
                row.Cells("DGV_Formaty_Test").Style.SelectionBackColor = Color.LightGreen
                row.Cells("DGV_Formaty_Test").Style.ApplyStyle(row.Cells("DGV_Formaty_Test").Style)
                Application.DoEvents()
                ' Any one passing format is enough for the summary message to report success.
                Czy_Ok = True
            Else
                JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                row.Cells("DGV_Formaty_Test").Value = "Błąd struktury!"
                Application.DoEvents()
            End If
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
        Next

        ' Re-enabled before the summary message, so the form responds again once the user closes
        ' it.
        Me.Enabled = True

        ' The success text warns that an OK status does not guarantee the whole file will be read
        ' correctly.
        If Czy_Ok = True Then
            Call JK_Bibliotekax_4.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.blokada, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.blokada, "", "||Status testu pliku: OK||NIE oznacza, że plik będzie odczytany w całości poprawnie!||Należy sprawdzić dokładnie wczytane dane tym formatem!", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.ok, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.brak, Nothing)
        Else
            Call JK_Bibliotekax_4.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.blokada, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.blokada, "", "||NIE znalezono formatu, który może być użyty do importu danych z tego pliku!|||Możesz przesłać plik do GarlaTo w celu analizy możliwości importu danych.", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.ok, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.brak, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the parser chosen by TypPliku accepts the text, and False when it rejects
    ''' it or throws. dok is passed ByVal, so the replacement below does not change the caller's
    ''' copy used for the other rows.
    ''' </summary>
    Private Function Testuj_Plik(dok As String, FileName As String, SafeFileName As String, TypPliku As String) As Boolean

        Dim Wynik As Boolean = False

        Try

            ' Every parser receives the text with each "&amp;" replaced by a space; the file on
            ' disk is not changed.
            dok = dok.Replace("&amp;", " ")

            ' Resets the module-level document list and current document that the parsers fill, so
            ' each attempt starts empty instead of keeping data from the previous row's parser.
            JK_Module_XML2OPT_PZ.JK_Dokumenty = New List(Of JK_Module_XML2OPT_PZ._Dokument)
            JK_Module_XML2OPT_PZ.JK_Dokument = Nothing

            ' The header of the current document gets the symbol, kind and type settings before
            ' parsing. A missing value or a kind or type that CType cannot turn into an Integer
            ' throws here, and the Catch then marks every format as failed.
            JK_Module_XML2OPT_PZ.JK_Dokument.Naglowek.DDf_Symbol = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString
            JK_Module_XML2OPT_PZ.JK_Dokument.Naglowek.RodzajDokumentu = CType(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Rodzaj dokumentu", False).ToString, Integer)
            JK_Module_XML2OPT_PZ.JK_Dokument.Naglowek.TypDokumentu = CType(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Typ dokumentu", False).ToString, Integer)

            ' Cases compare the label text exactly as Wczytaj_Dane writes it, so a label and its
            ' Case must change together. Several labels lead to the same parser, so one file can
            ' turn more than one row green.
            Select Case TypPliku
                Case "AGCO Parts Division (np. T0134836.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.AGCO_Parts_Division(dok, True)
                Case "XML 2 (np. 35660302.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.ImportXmlFormat2(dok, True)
                Case "XML 1 (np. HAGER_invoice_DEMO.XML)"
                    Wynik = JK_Module_XML2OPT_PZ.ImportXmlFormat1(dok, True)
                Case "Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)"
                    Wynik = JK_Module_XML2OPT_PZ.Action(dok, True)
                Case "ABC DATA S.A. (np. INVOICE_RF91000.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.ABC_DATA_SA(dok, True)
                Case "Max Computers Sp. z o.o. (np. eMV_171012_0017.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.Max_Computers(dok, True)
                Case "Komputronik S.A. (np. FV-321000_2017_10_10100.txt)"
                    ' This label and the next one call the same parser.
                    Wynik = JK_Module_XML2OPT_PZ.MATRIX_PL_SA_HANDEL_2001_HANDEL_v3_22(dok, True)
                Case "'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22 (np. np. FV-321000_2017_10_10100.txt)"
                    Wynik = JK_Module_XML2OPT_PZ.MATRIX_PL_SA_HANDEL_2001_HANDEL_v3_22(dok, True)
                Case "AB SPÓŁKA AKCYJNA (np. I1720841.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.AB_SPOLKA_AKCYJNA(dok, True)
                Case "Incom Group S.A. (np. IGSP_166400.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.Incom_Group_S_A(dok, True)
                Case "LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.DAN_MARK_Joanna_Danys(dok, True)
                ' These seven labels share one parser, so a file it accepts passes on all seven
                ' rows.
                Case "PATIO DYSTRYBUCJA SP. Z O.O. (np. FA_5975_L_17.xml)",
                     "MILAN Polska Sp. z o.o. (np. FA_5975_L_17.xml)",
                     "Biurfol (np. Faktura_FS2019_2_H2_5.xml)",
                     "Sarantis (np. fk_2310751961.xml)",
                     "CDC (np. FV1904-00123.xml)",
                     "Rystor (np. FA_5975_L_17.xml)",
                     "W.P.C. (np. FA_5975_L_17.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.PATIO_DYSTRYBUCJA_SP_ZOO(dok, True)
                Case "VILMORIN GARDEN Sp. z o.o. (np. 01526A18.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.VILMORIN_GARDEN_SP_ZOO(dok, True)
                Case "CENTRUM OGRODNICZE OSTASZEWO SP.Z.O.O (np. GJT_F.000876.18_20180122_1.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.CENTRUM_OGRODNICZE_OSTASZEWO_SP_ZOO(dok, True)
                Case "Pentel (np. 20190124_122006_5900001442302_INVOIC_FV11809608.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.Pentel(dok, True)
                Case "CDC (np. FV.txt)"
                    Wynik = JK_Module_XML2OPT_PZ.CDC_TXT(dok, True)
                Case "ZIBI (np. zibi.csv)"
                    Wynik = JK_Module_XML2OPT_PZ.ZIBI(dok, True)
                Case "ZIBI_nowy"
                    Wynik = JK_Module_XML2OPT_PZ.ZIBI_nowy(dok, True)
                Case "RAYAN (np. FS_671_03_2019.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.RAYAN(dok, True)
                Case "KLEKS (np. WZ-16.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.KLEKS(dok, True)
                Case "SEWERA (np. SEWERA 071819130709.csv)"
                    Wynik = JK_Module_XML2OPT_PZ.SEWERA(dok, True)
                Case "Intercars (np.Order_2966 - 1.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.Intercars(dok, True)
                Case "Vaupe"
                    Wynik = JK_Module_XML2OPT_PZ.Vaupe(dok, True)
                Case "Herlitz"
                    Wynik = JK_Module_XML2OPT_PZ.Herlitz(dok, True)
                Case "Emerson"
                    Wynik = JK_Module_XML2OPT_PZ.Emerson(dok, True)
                Case "Also"
                    Wynik = JK_Module_XML2OPT_PZ.Also(dok, True)
                Case "Colop"
                    Wynik = JK_Module_XML2OPT_PZ.Colop(dok, True)
                Case "Kamsoft_XML"
                    Wynik = JK_Module_XML2OPT_PZ.Kamsoft_XML(dok, True)
                Case "Kamsoft_KT0"
                    Wynik = JK_Module_XML2OPT_PZ.Kamsoft_KT0(dok, True)
                Case "Eurocash_TXT"
                    ' This parser, and the one for the "Rejs" label, also gets SafeFileName, the
                    ' chosen file's name without its folder path.
                    Wynik = JK_Module_XML2OPT_PZ.Eurocash_TXT(dok, SafeFileName, True)
                Case "Polcan (xml)"
                    Wynik = JK_Module_XML2OPT_PZ.Polcan(dok, True)
                Case "PGP (xml)"
                    Wynik = JK_Module_XML2OPT_PZ.Colop(dok, True)
                Case "Optima (xml)"
                    Wynik = JK_Module_XML2OPT_PZ.Optima(dok, True)
                Case "Rejs Sp. z o.o. (csv)"
                    Wynik = JK_Module_XML2OPT_PZ.Rejs_Sp_zoo_CSV(dok, SafeFileName, True)
                Case "ZIAJA (xml)"
                    Wynik = JK_Module_XML2OPT_PZ.ZIAJA_XML(dok, True)
                Case "Subiekt EPP"
                    Wynik = JK_Module_XML2OPT_PZ.Subiekt_EPP(dok, True)
                Case "TOPTEL"
                    Wynik = JK_Module_XML2OPT_PZ.TOPTEL(dok, True)
                Case "E-Smart Digital Media S.A."
                    Wynik = JK_Module_XML2OPT_PZ.E_Smart_Digital_Media(dok, True)
                Case "Press Glass sp. z o.o."
                    Wynik = JK_Module_XML2OPT_PZ.Press_Glass(dok, True)
                Case "Yawal S.A."
                    Wynik = JK_Module_XML2OPT_PZ.Yawal(dok, True)
                Case "TRYUMF sp. z o. o."
                    Wynik = JK_Module_XML2OPT_PZ.TRYUMF(dok, True)
                Case "BERTUS"
                    Wynik = JK_Module_XML2OPT_PZ.BERTUS(dok, True)
                Case "Peppol_eu"
                    Wynik = JK_Module_XML2OPT_PZ.Peppol_eu(dok, True)
                Case "SBS Sp. z o.o."
                    Wynik = JK_Module_XML2OPT_PZ.SBS_Sp_z_oo(dok, True)
                Case "Decco S.A."
                    Wynik = JK_Module_XML2OPT_PZ.Decco_S_A_(dok, True)
                Case "Faktura_XML_AR (np. ARInvoices1000.xml)"
                    Wynik = JK_Module_XML2OPT_PZ.Faktura_XML_AR(dok, True)
                Case "JPK_FA_v4"
                    Wynik = JK_Module_XML2OPT_PZ.JPK_FA_v4(dok, True)
                Case "TelForceOne"
                    Wynik = JK_Module_XML2OPT_PZ.TelForceOne(dok, True)
                Case "wFirma (np. zamowienie30271-2024.csv)"
                    Wynik = JK_Module_XML2OPT_PZ.wFirma_csv(dok, True)
                Case "DIFOX (np. 74994405.csv)"
                    Wynik = JK_Module_XML2OPT_PZ.DIFOX_csv(dok, True)
                ' The Excel parsers open the file themselves, so they get its path, not the text.
                Case "Beck+Heun"
                    Wynik = JK_Module_XML2OPT_PZ.Beck_Heun_xls(FileName, True)
                Case "TEKNOMET_Sprzedaz_xls"
                    Wynik = JK_Module_XML2OPT_PZ.TEKNOMET_Sprzedaz_xls(FileName, True)
                Case "TEKNOMET_Zakup_xls"
                    Wynik = JK_Module_XML2OPT_PZ.TEKNOMET_Zakup_xls(FileName, True)
                ' Labels without a Case above always report failure in a test.
                Case Else
                    JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                    Wynik = False
            End Select


            ' Sets the return value only after the parser has finished, so a parser that throws
            ' never leaves a partial True behind.
            Testuj_Plik = Wynik

        Catch ex As Exception
            ' Any exception, from the settings reads or from a parser given text it cannot handle,
            ' is reported as a failed match, and the loop moves on to the next row.
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()
            Testuj_Plik = False
        End Try
    End Function

End Class
