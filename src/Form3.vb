Imports System.Data.SqlClient
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.JK_Module_Optima
''' <summary>
''' Dialog for the selected line of the document in the owner's grid. Add mode creates the line's
''' product in Optima from the fields (as Form31 does for one row) and then matches the line to it.
''' Edit mode changes only the line. Both write the line's quantity, price and unit into the
''' owner's grid and into JK_Dokument. OK closes with DialogResult.OK.
''' </summary>
Public Class Form3

    Dim Wlasciciel As Form1
    Dim Czy_Edycja As Boolean
    Public GrupaID As Integer
    Public Cena_Pierwotna As String
    Public Stawka_VAT As String
    ''' <summary>
    ''' True when the caller has logged in to Optima for several products: no login or logout
    ''' happens here.
    ''' </summary>
    Public _Czy_Wiele_Towarow As Boolean

    Public Sub New(Wlasciciel As Form1, Czy_Edycja As Boolean)
        InitializeComponent()
        Me.Wlasciciel = Wlasciciel
        Me.Czy_Edycja = Czy_Edycja

        ' Filled here, so that the caller can already expand the tree before the dialog opens.
        Wypelnij_TreeView_Grupy()
    End Sub

    Private Sub Form3_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.SS_Dolny.Visible = False
        Me.SS_Gorny.Visible = True

        ''Stawki VAT
        Wypelnij_StawkiVAT()
        ComboBox_StawkaVAT.Text = Stawka_VAT

        ''--------------------------------ustawia grupe towaru z pliku
        Dim pom() As TreeNode = TreeView_Grupy.Nodes.Find(GrupaID, True)
        If pom.Length > 0 Then
            TreeView_Grupy.SelectedNode = pom(0)
        End If

        ''sprawdzam jaka GTU jest stosowana domyślnie
        If ComboBox_GTU.Text.Trim = "" Then
            Dim GTU As String = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa("Domyślne GTU", "")
            If GTU.Trim = "" Then
                ComboBox_GTU.SelectedIndex = 0
            Else
                ComboBox_GTU.Text = GTU
            End If
        End If

    End Sub

    Private Sub Wypelnij_StawkiVAT()
        ''Stawka VAT
        ComboBox_StawkaVAT.DataSource = Tabela_Select("case CAST(SUBSTRING(Kon_Wartosc, 7,1 ) AS int) when 2 then cast( cast( cast( ltrim(SUBSTRING(Kon_Wartosc, 1, 4) ) as decimal(10,0)) as int) as nvarchar(5)) when 4 then 'np' when 1 then 'zw' end AS Stawka ", _
                                                       "CDN.Konfig", _
                                                       "(Kon_Numer = 301) and Kon_Wartosc like '%PL' ", _
                                                       "CAST(SUBSTRING(Kon_Wartosc, 1, 4) AS numeric(5, 2)) desc", True, 0)
        ComboBox_StawkaVAT.DisplayMember = "Stawka"
        ComboBox_StawkaVAT.ValueMember = "Stawka"
    End Sub

    Private Sub Wypelnij_TreeView_Grupy()
        ''--------------------------------Wypełniam drzewko "Grupa Towarowa"
        Dim tab_TwrGrupy As DataTable = Tabela_Select("TwG_GIDNumer, TwG_GrONumer, '[' + TwG_Kod +'] ' + TwG_Nazwa as nazwa", _
                                                      "CDN.TwrGrupy", _
                                                      "(TwG_GIDTyp = - 16) AND (TwG_GrOTyp = - 16) and (TwG_GIDNumer>0)", _
                                                      "'[' + TwG_Kod +'] ' + TwG_Nazwa", False, 0)
        ''dodanie node z grupa glowna
        TreeView_Grupy.Nodes.Add("0", "Grupa Główna")

        ' As in Form31, a group is attached under the node named with its parent number.
        For Each rowD As DataRow In tab_TwrGrupy.Rows
            Dim node1 As New System.Windows.Forms.TreeNode
            With node1
                .Name = rowD("TwG_GIDNumer")
                .Text = rowD("nazwa")
                Dim pom() As TreeNode = TreeView_Grupy.Nodes.Find(rowD("TwG_GrONumer"), True)
                If pom.Length > 0 Then
                    pom(0).Nodes.Add(node1)
                End If
            End With
        Next rowD

    End Sub

#Region "PRZYCISKI Zamkniecia |  Cofania operacji i Commit"
    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        ' In add mode the line is changed only after its product has been saved. Otherwise the
        ' dialog stays open with the error reported.
        If Czy_Edycja = False AndAlso Zaloz_Towar() = False Then Exit Sub

        Ustaw_Pozycje()

        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Creates the product from the fields through CDN.Towary and saves it. Returns True when it
    ''' was saved.
    ''' </summary>
    Private Function Zaloz_Towar() As Boolean
        Zaloz_Towar = False

        '''========================== Logowanie przez funkcję
        Dim czyPolaczylem As Boolean
        If _Czy_Wiele_Towarow = True Then
            czyPolaczylem = True
        Else
            czyPolaczylem = JK_CDN_Logowanie_OPT("OPA;OPB", Wlasciciel.ComboBox_Bazy_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False)
        End If
        If czyPolaczylem = False Then Exit Function

        Try
            JK_OPT_Sesja = JK_OPT_Login.CreateSession
            Dim pa_towary As CDNTwrb1.Towary = JK_OPT_Sesja.CreateObject("CDN.Towary")
            Dim pa_towar As CDNTwrb1.Towar = pa_towary.AddNew

            pa_towar.EAN = TextBox_EAN.Text.Trim
            pa_towar.Kod = TextBox_Kod.Text.Trim
            pa_towar.Nazwa = TextBox_Nazwa.Text.Trim
            pa_towar.Opis = ""
            pa_towar.Produkt = 0
            ' Typ 1 is used when co_zakladac_Towary_Uslugi is "Towary", and 0 otherwise.
            pa_towar.Typ = IIf(co_zakladac_Towary_Uslugi = "Towary", 1, 0)
            pa_towar.EdycjaOpisu = 1
            pa_towar.EdycjaNazwy = 1
            pa_towar.NumerKat = TextBox_NrKatalogowy.Text.Trim
            pa_towar.KodDostawcy = TextBox_KodUDostawcy.Text.Trim

            ' The unit list shows "NAME (L/M)", so the unit is the text before the first space.
            pa_towar.JM = ComboBox_JM.Text.Trim.Split(" "c)(0)

            ' Flag 1 means ZW, 4 means NP and 2 a numeric rate, as in Form31.
            If ComboBox_StawkaVAT.Text.ToUpper = "ZW".ToUpper Then
                pa_towar.Stawka = 0
                pa_towar.StawkaZak = 0
                pa_towar.Flaga = 1
                pa_towar.FlagaZak = 1
            ElseIf ComboBox_StawkaVAT.Text.ToUpper = "NP".ToUpper Then
                pa_towar.Stawka = 0
                pa_towar.StawkaZak = 0
                pa_towar.Flaga = 4
                pa_towar.FlagaZak = 4
            Else
                pa_towar.Stawka = CDbl(ComboBox_StawkaVAT.Text.Replace(".", ","))
                pa_towar.StawkaZak = CDbl(ComboBox_StawkaVAT.Text.Replace(".", ","))
                pa_towar.Flaga = 2
                pa_towar.FlagaZak = 2
            End If

            If ComboBox_GTU.Text.Trim <> "" Then
                Using Polecenie As New SqlCommand("SELECT KV7_KV7ID FROM CDN.KodyJPKV7 WHERE KV7_Kod = @KV7_Kod", Module_JK_Tabele.Connection_Baza)
                    Polecenie.Parameters.AddWithValue("@KV7_Kod", ComboBox_GTU.Text.Trim)
                    Dim KV7ID As Object = Polecenie.ExecuteScalar()
                    If IsNothing(KV7ID) Then Throw New ApplicationException("Brak kodu GTU w Optimie: " & ComboBox_GTU.Text.Trim)
                    pa_towar.KV7ID = KV7ID
                End Using
            End If

            If CheckBox_FormatCalkowity.Checked Then
                pa_towar.JMCalkowite = 1
            End If
            If CheckBox_MPP.Checked Then
                pa_towar.SplitPay = 1
            End If

            ' Node names hold TwG_GIDNumer, and "0" is the main-group node.
            If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
                pa_towar.TwGGIDNumer = TreeView_Grupy.SelectedNode.Name
            Else
                pa_towar.TwGGIDNumer = 0
            End If

            Form_Status_Dodaj_Opis("Zakładam towar: [" & pa_towar.Kod & "] " & pa_towar.Nazwa, False, "", False, False)

            JK_OPT_Sesja.Save()

            Zaloz_Towar = True

        Catch ex As Exception
            JK_Module1._Bledy_Obsluga_Komunikatow_Catch("#CBłąd zakładania towaru", ex, JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad)
        End Try

        ' Only a login made here is ended here, and the status window is left to the caller that
        ' adds several products.
        If _Czy_Wiele_Towarow = False Then
            JK_Module_Optima.Wylogowanie(Nothing, False)
            If Zaloz_Towar = True Then Form_Status_Zamknij_Okno()
        End If

    End Function

    ''' <summary>
    ''' Writes the quantity, price and unit into the owner's selected grid row and into the
    ''' matching line of JK_Dokument. In add mode the line is also matched to the new product.
    ''' </summary>
    Private Sub Ustaw_Pozycje()
        Dim IND_Pozycje As Integer = Wlasciciel.DGV_Pozycje.SelectedCells.Item(0).RowIndex
        Dim Wiersz As DataGridViewRow = Wlasciciel.DGV_Pozycje.Rows.Item(IND_Pozycje)

        ' The cell shows quantity and price joined by vbCr, and its Tag keeps the price.
        Wiersz.Cells("DGV_Pozycje_IloscCena").Value = CDbl(NumericUpDown_Ilosc.Value) & vbCr & CDbl(NumericUpDown_Cena.Value)
        Wiersz.Cells("DGV_Pozycje_IloscCena").Tag = CDbl(NumericUpDown_Cena.Value) & ""
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "Ilosc", CDbl(NumericUpDown_Ilosc.Value))
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "Cena", CDbl(NumericUpDown_Cena.Value))

        ' A disabled unit list is only shown, so the line keeps its unit.
        If ComboBox_JM.Enabled Then
            Wiersz.Cells("DGV_Pozycje_JM").Value = ComboBox_JM.Text
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "JM", ComboBox_JM.Text.Trim.Split(" "c)(0))
        End If

        If Czy_Edycja = False Then
            ' The status holds the Optima code the PZ takes, as for a line found by
            ' Dekodowanie_Dokumentu.
            Wiersz.Cells("DGV_Pozycje_Status").Value = TextBox_Kod.Text.Trim
            Wiersz.Cells("DGV_Pozycje_Status").Style.BackColor = Color.LightGreen
            Wiersz.Cells("DGV_Pozycje_Status").Style.SelectionBackColor = Color.LightGreen
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "STATUS", TextBox_Kod.Text.Trim)
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "Mapowania_Wartosc_OPT", TextBox_Kod.Text.Trim)

            If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
                Wiersz.Cells("DGV_Pozycje_Grupa").Value = TreeView_Grupy.SelectedNode.Text
                Wiersz.Cells("DGV_Pozycje_Grupa").Tag = TreeView_Grupy.SelectedNode.Name
                JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "Grupa", TreeView_Grupy.SelectedNode.Text)
                JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "GrupaID", CInt(TreeView_Grupy.SelectedNode.Name))
            End If
        End If
    End Sub

    Private Sub Button_Przenies_EAN_do_Kodu_Click(sender As Object, e As EventArgs) Handles Button_Przenies_EAN_do_Kodu.Click
        TextBox_Kod.Text = TextBox_EAN.Text.Trim
    End Sub

    Private Sub Button_GenerujEAN_Click(sender As Object, e As EventArgs) Handles Button_GenerujEAN.Click
        TextBox_EAN.Text = GenerujEAN()
        Button_Przenies_EAN_do_Kodu.Enabled = True
    End Sub

    ''' <summary>
    ''' Biorąc przekazaną liczbę o 12 cyfrach
    ''' algorytm generuje 13 tą cyfrę weryfikacyjną
    ''' </summary>
    Private Function JK_Generuj_EAN(ByVal _12_cyfr_EAN As String) As String

        ' EAN-13 check digit, as in Form31: counting from the left, odd positions have weight 1
        ' and even positions weight 3, and the digit is (10 - sum Mod 10) Mod 10.
        Dim pom As Integer = 0
        Dim iloczyn As Integer
        For i As Integer = 12 To 1 Step -1
            iloczyn = CInt(Mid(_12_cyfr_EAN, i, 1))
            If (i And 1) = 1 Then
                pom = pom + iloczyn
            Else
                pom = pom + iloczyn * 3
            End If

        Next
        Dim mod1 As Integer = pom Mod 10
        Dim check_digit As String = (If(mod1 = 0, 0, 10 - mod1)).ToString()
        Return _12_cyfr_EAN & check_digit
    End Function

    ''' <summary>
    ''' The next internal EAN: one above the highest 13-digit EAN starting with 2 in CDN.TwrEan,
    ''' or 2000000000015 when there is none.
    ''' </summary>
    Private Function GenerujEAN() As String

        Dim tab_EAN As DataTable = Tabela_Select("max(TwE_EAN) as EAN", "cdn.TwrEan", "TwE_EAN> '2000000000008' and TwE_EAN< '2999999999991' and LEN(TwE_EAN)=13", "", False, 0)
        If tab_EAN.Rows.Count = 0 OrElse IsDBNull(tab_EAN.Rows(0)("EAN")) Then
            ' The lower bound itself is not read back, so the first EAN is the one above it.
            Return "2000000000015"
        End If
        ' Drops the old check digit, adds 1 to the 12-digit prefix and appends a new one.
        Return JK_Generuj_EAN(Mid(tab_EAN.Rows(0)("EAN"), 1, 12) + 1)
    End Function

    ''' <summary>
    ''' The chosen group is marked by its back colour, which stays visible when the tree is
    ''' disabled in edit mode.
    ''' </summary>
    Private Sub TreeView_Grupy_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView_Grupy.AfterSelect
        If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
            TreeView_Grupy.SelectedNode.BackColor = Color.OrangeRed
        End If
    End Sub

    Private Sub TreeView_Grupy_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView_Grupy.BeforeSelect
        If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
            TreeView_Grupy.SelectedNode.BackColor = Color.White
        End If
    End Sub

End Class
