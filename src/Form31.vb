' Lets the user pick rows from a grid of product records and creates a matching product in the
' Optima program for each checked row. Form31_Load fills the lookup controls for VAT rates,
' suppliers, product groups, units and GTU codes from the database, then Ustaw_Grid binds the grid
' to the items held in pTowary_Class. Button_Zapisz_Click logs in unless the caller has already
' done so, copies each checked item into a new CDNTwrb1.Towar and saves it. The numbered
' JK_CheckBox options decide which fields come from the item, which are copied from other fields
' and which are overridden by the form's controls.
Imports System.Windows.Forms.AutoCompleteMode
Imports System.Windows.Forms.AutoCompleteSource
Imports CDNBase
Imports ADODB
Imports CDNHlmn
Imports System.Linq
Imports JK_Bibliotekax_4

Public Class Form31

    ''' <summary>
    ''' Set to False at the end of Form31_Load.
    ''' </summary>
    Dim _load As Boolean = True
    Dim JK_Progres As New JK_Progress
    ''' <summary>
    ''' Holds the most recent EAN built by GenerujEAN. Its initial value is the exclusive lower
    ''' bound of the generated EAN range.
    ''' </summary>
    Dim pom_EAN As String = "2000000000008"
    ''' <summary>
    ''' Key of the group node that Form31_Load preselects. Tree node names are TwG_GIDNumer values,
    ''' and the root node is "0".
    ''' </summary>
    Public GrupaID As Integer
    Public GrupaNazwa As String
    Public Cena_Pierwotna As String
    ''' <summary>
    ''' Initial text for ComboBox_StawkaVAT. It is applied only after the rates list has been bound.
    ''' </summary>
    Public Stawka_VAT As String
    Public GridController As JKDGV_Class
    ''' <summary>
    ''' Source of the grid rows, and the lookup used to find each checked row's item by its
    ''' auto-increment ID when saving.
    ''' </summary>
    Public pTowary_Class As New JK_Struktury.Towary_Class
    ''' <summary>
    ''' The item currently being written in Button_Zapisz_Click. It is replaced for each checked
    ''' row.
    ''' </summary>
    Public pTowar_Class As JK_Struktury.Towary_Class.Towar_Class = Nothing
    Dim pom_tab_KNT As New DataTable
    ''' <summary>
    ''' When True, the caller owns the Optima login, so Button_Zapisz_Click neither logs in nor logs
    ''' out.
    ''' </summary>
    Public _Czy_Wiele_Towarow As Boolean

    Private Sub Form31_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The order below matters. The VAT list must be bound before its text is set, and the tree
        ' must be built before GrupaID can be found in it.
        Me.SS_Dolny.Visible = False
        Me.SS_Gorny.Visible = True
        Me.Button_Zapisz.Enabled = False


        ''Stawki VAT
        Wypelnij_StawkiVAT()

        ''ustawia initcijalnie stawke VAT
        ComboBox_StawkaVAT.Text = Stawka_VAT
        System.Windows.Forms.Application.DoEvents()


        ''--------------------------------Dostawcy
        pom_tab_KNT = Module_JK_Tabele.Tabela_Select("'[' + Knt_Kod +'] ' + Knt_nazwa1 as nazwa, knt_kntid, knt_nip", "cdn.kontrahenci", "Knt_Nieaktywny = 0", "'[' + Knt_Kod +'] ' + Knt_nazwa1", False, 0)
        ' Supplier list of active contractors, displayed as "[code] name". SelectedValue is
        ' knt_kntid, which is later written to DostawcaID.
        ComboBox_KNT.DataSource = pom_tab_KNT
        ComboBox_KNT.DisplayMember = "nazwa"
        ComboBox_KNT.ValueMember = "knt_kntid"
        ComboBox_KNT.Text = ""
        System.Windows.Forms.Application.DoEvents()
        ''--------------------------------Wypełniam drzewko dla Grupy Towarowej
        Wypelnij_TreeView_Grupy()

        ''--------------------------------ustawia grupe towaru z pliku, w ktorym ma sie założyc towar
        Dim pom() As TreeNode = TreeView_Grupy.Nodes.Find(GrupaID, True)
        ' Nodes.Find searches the whole tree by node name. An unknown GrupaID matches nothing and
        ' leaves the tree unselected.
        If pom.Length > 0 Then

            If TypeOf pom(0) Is TreeNode Then
                TreeView_Grupy.SelectedNode = pom(0)
                ' A disabled tree cannot show its normal selection highlight, so the chosen group
                ' is painted OrangeRed instead, the same way the AfterSelect handler does it.
                If Not TreeView_Grupy.Enabled = True Then
                    TreeView_Grupy.HideSelection = True
                    TreeView_Grupy.SelectedNode.BackColor = Color.OrangeRed
                End If
            End If
        End If
        System.Windows.Forms.Application.DoEvents()


        ''----
        ComboBox_JM.DataSource = Module_JK_Tabele.Tabela_Select("Gru_Nazwa, Gru_Nazwa + case when Gru_Opis<>'' then ' - ' + Gru_Opis else '' end as Nazwa", "CDN.Grupy", "(Gru_Typ = 32)", "Gru_Nazwa", False, 0)
        ' Each entry shows "name - description" when a description exists. Button_Zapisz_Click
        ' keeps only the text before the first space, so "szt - sztuki" gives "szt".
        ComboBox_JM.DisplayMember = "Nazwa"
        ComboBox_JM.ValueMember = "Gru_Nazwa"

        ''---------------------------------------------------
        ''sprawdzam jaka GTU jest stosowana domyślnie

        If ComboBox_GTU.Text.Trim = "" Then
            ' Reads the stored default GTU under the key "Domyślne GTU" with an empty default.
            ' When nothing is stored, the first list entry is selected instead.
            Dim GTU As String = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa("Domyślne GTU", "")
            If GTU.Trim = "" Then
                ComboBox_GTU.SelectedIndex = 0
            Else
                ComboBox_GTU.Text = GTU
            End If
        End If

        ' Set after the list is bound and its text cleared, so from here on only existing
        ' suppliers can be chosen.
        ComboBox_KNT.DropDownStyle = ComboBoxStyle.DropDownList


        _load = False

        Call Ustaw_Grid()
    End Sub


    ''' <summary>
    ''' Configures the JKDGV_Class controller for DGV_Towary and loads it from pTowary_Class.Towary.
    ''' It also ties the enabled state of the save button to the row check boxes.
    ''' </summary>
    Private Sub Ustaw_Grid()

        ''FUNKCJA DO JKDGV_Class ZAŁADOWANIA KOLUMN BEZ SŁOWNIKA I BEZ PODSUMOWAŃ

        Dim pom_grid_Kolumny As New JKDGV_Class.Kolumny_Class

        Dim pom_Kolumny_Towary As JKDGV_Class.Kolumny_Class

        Dim pom_Kolumna As JKDGV_Class.Kolumny_Class.Kolumna_Class

        '---------------Twr_Kod, twr_ean, twr_numerkat
        ''Towar	
        With pom_grid_Kolumny

            pom_Kolumna = New JKDGV_Class.Kolumny_Class.Kolumna_Class
            pom_Kolumna.DGV_DomyslnieWidoczna = True
            pom_Kolumna.DGV_WrapMode = True
            ' CHAR(13) joins code, EAN and catalogue number so that the wrapping cell shows them
            ' on three lines.
            pom_Kolumna.SQL_DataColumn_Select = "twr_kod + CHAR(13) + twr_ean + CHAR(13) + twr_numerkat"
            pom_Kolumna.SQL_DataColumn_Alias = "Towar"
            pom_Kolumna.DGV_ColumnHeaderText = "Kod towaru / EAN / Nr Kat"
            .AddNew(pom_Kolumna)
            ''Tw_KodDostawcy
            pom_Kolumna = New JKDGV_Class.Kolumny_Class.Kolumna_Class
            pom_Kolumna.DGV_DomyslnieWidoczna = True
            pom_Kolumna.SQL_DataColumn_Select = "Twr_KodDostawcy"
            pom_Kolumna.SQL_DataColumn_Alias = "Twr_KodDostawcy"
            pom_Kolumna.DGV_ColumnHeaderText = "Kod u dostawcy"
            .AddNew(pom_Kolumna)
            ''twr_nazwa
            pom_Kolumna = New JKDGV_Class.Kolumny_Class.Kolumna_Class
            pom_Kolumna.DGV_DomyslnieWidoczna = True
            pom_Kolumna.DGV_CellAlignment = DataGridViewContentAlignment.BottomRight
            pom_Kolumna.DGV_WrapMode = True
            pom_Kolumna.SQL_DataColumn_Select = "twr_nazwa"
            pom_Kolumna.SQL_DataColumn_Alias = "twr_nazwa"
            pom_Kolumna.DGV_ColumnHeaderText = "Nazwa towaru"
            pom_Kolumna.DGV_TylkoDoOdczytu = False
            .AddNew(pom_Kolumna)
            ''twr_jm
            pom_Kolumna = New JKDGV_Class.Kolumny_Class.Kolumna_Class
            pom_Kolumna.DGV_DomyslnieWidoczna = True
            pom_Kolumna.DGV_CellAlignment = DataGridViewContentAlignment.MiddleCenter
            pom_Kolumna.DGV_WrapMode = False
            pom_Kolumna.SQL_DataColumn_Select = "twr_jm"
            pom_Kolumna.SQL_DataColumn_Alias = "twr_jm"
            pom_Kolumna.DGV_ColumnHeaderText = "JM"
            .AddNew(pom_Kolumna)
            ''Twr_KV7ID  Twr_KV7ID
            pom_Kolumna = New JKDGV_Class.Kolumny_Class.Kolumna_Class
            pom_Kolumna.DGV_DomyslnieWidoczna = True
            pom_Kolumna.DGV_CellAlignment = DataGridViewContentAlignment.MiddleCenter
            pom_Kolumna.DGV_WrapMode = False
            ' Correlated subquery that turns the product's KV7 id into its GTU code.
            pom_Kolumna.SQL_DataColumn_Select = "SELECT KV7_Kod FROM CDN.KodyJPKV7 WHERE (KV7_Rodzaj = 1) and KV7_KV7ID = Twr_KV7ID"
            pom_Kolumna.SQL_DataColumn_Alias = "KV7_Kod"
            pom_Kolumna.DGV_ColumnHeaderText = "GTU"
            .AddNew(pom_Kolumna)
            ''twr_stawka_VAT
            pom_Kolumna = New JKDGV_Class.Kolumny_Class.Kolumna_Class
            pom_Kolumna.DGV_DomyslnieWidoczna = True
            pom_Kolumna.DGV_CellAlignment = DataGridViewContentAlignment.MiddleCenter
            pom_Kolumna.DGV_WrapMode = False
            ' Uses the same flag values that Button_Zapisz_Click writes: 4 shows "NP", 1 shows
            ' "ZW", and any other flag shows the whole rate, so 23.00 becomes "23".
            pom_Kolumna.SQL_DataColumn_Select = "case when Twr_Flaga = 4 then 'NP' when Twr_Flaga = 1 then 'ZW' else cast( cast( Twr_Stawka as int ) as nvarchar(5)) end "

            pom_Kolumna.SQL_DataColumn_Alias = "stawka_VAT"
            pom_Kolumna.DGV_ColumnHeaderText = "stawka VAT"
            .AddNew(pom_Kolumna)
            ''Twr_twrID
            pom_Kolumna = New JKDGV_Class.Kolumny_Class.Kolumna_Class
            pom_Kolumna.DGV_DomyslnieWidoczna = False
            pom_Kolumna.SQL_DataColumn_Select = "Twr_twrID"
            pom_Kolumna.SQL_DataColumn_Alias = "Twr_TwrID"
            pom_Kolumna.DGV_ColumnHeaderText = "Twr_twrID"
            .AddNew(pom_Kolumna)
        End With

        pom_Kolumny_Towary = New JKDGV_Class.Kolumny_Class

        ' The controller is given pTowary_Class.Towary as its data. Each checked row's
        ' Column_ID_AutoIncrement_Value is later used to fetch the matching item.
        GridController = New JKDGV_Class(DGV_Towary, pom_Kolumny_Towary, CheckBox_EditOnGrid, Button_Towary_Filtruj, Button_Towary_FiltrujKasuj, TextBox2, New CheckBox() With {.Name = "CheckBox_AutoSzukanie", .Checked = True}, Button_Odswiez, True, Nothing, Nothing, Nothing, Nothing, Nothing, JKDGV_Class.DataSource_Type_Enum.Tabela_w_SQL, Nothing, "", "", "", False, -1, Nothing, pTowary_Class.Towary)

        ' Adjusts the named grid columns one by one; the Nothing arguments are left for the
        ' controller to handle.
        pom_Kolumny_Towary.Zmien_Parametry_Kolumny(DGV_Towary, "Nazwa", Nothing, Nothing, False, Nothing, Nothing, Nothing, Nothing, False, Nothing, JKDGV_Class.Kolumny_Class.Kolumna_Class.SQL_DataColumn_Typ_Danych_Enum.Tekst)
        pom_Kolumny_Towary.Zmien_Parametry_Kolumny(DGV_Towary, "GTU", True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing)
        pom_Kolumny_Towary.Zmien_Parametry_Kolumny(DGV_Towary, "EAN", True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing)
        pom_Kolumny_Towary.Zmien_Parametry_Kolumny(DGV_Towary, "NrKatalogowy", True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing)
        pom_Kolumny_Towary.Zmien_Parametry_Kolumny(DGV_Towary, "Stawka_VAT", True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing)
        pom_Kolumny_Towary.Zmien_Parametry_Kolumny(DGV_Towary, "KodDostawcy", True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing)
        pom_Kolumny_Towary.Zmien_Parametry_Kolumny(DGV_Towary, "GrupaTowarowa", True, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, False, Nothing, Nothing)

        GridController.Ukryj_Menu_Tylko_Odczyt_Danych()

        ' Button_Zapisz starts disabled in Form31_Load and is enabled only while rows are checked.
        GridController.Dodaj_Control_Do_EnabledAfterCheck(Button_Zapisz) 'dodaje button do enabled po zaznaczeniu wiersza w grid

        'Załadowanie danych do grid---------------------------------------------------------------------------------------

        GridController.Odswiez_DGV(True, Nothing, False)

        ' The totals row is hidden because none of these columns are summed.
        GridController.WierszSumowania_Ukryj()

    End Sub


    ''' <summary>
    ''' Builds the VAT rate list from configuration entries numbered 301 that end in "PL". Character
    ''' 7 of Kon_Wartosc picks the kind of rate: 2 gives the whole-number rate from characters 1–4,
    ''' 4 gives "np" and 1 gives "zw". For example, a value starting "23.0" with "2" at position 7
    ''' shows as "23". Any other kind yields NULL. Rows are sorted by numeric rate, highest first.
    ''' </summary>
    Private Sub Wypelnij_StawkiVAT()
        ''Stawka VAT
        ComboBox_StawkaVAT.DataSource = Tabela_Select("case CAST(SUBSTRING(Kon_Wartosc, 7,1 ) AS int) when 2 then cast( cast( cast( ltrim(SUBSTRING(Kon_Wartosc, 1, 4) ) as decimal(10,0)) as int) as nvarchar(5)) when 4 then 'np' when 1 then 'zw' end AS Stawka ", _
                                                       "CDN.Konfig", _
                                                       "(Kon_Numer = 301) and Kon_Wartosc like '%PL' ", _
                                                       "CAST(SUBSTRING(Kon_Wartosc, 1, 4) AS numeric(5, 2)) desc", True, 0)
        ComboBox_StawkaVAT.DisplayMember = "Stawka"
        ComboBox_StawkaVAT.ValueMember = "Stawka"
    End Sub


    ''' <summary>
    ''' Builds the group tree under a root node keyed "0". Every other node is keyed by its
    ''' TwG_GIDNumer and attached to the node whose key equals its TwG_GrONumer.
    ''' </summary>
    Private Sub Wypelnij_TreeView_Grupy()
        ''--------------------------------Wypełniam drzewko "Grupa Towarowa"
        Dim tab_TwrGrupy As DataTable = Tabela_Select("TwG_GIDNumer, TwG_GrONumer, '[' + TwG_Kod +'] ' + TwG_Nazwa as nazwa", _
                                                      "CDN.TwrGrupy", _
                                                      "(TwG_GIDTyp = - 16) AND (TwG_GrOTyp = - 16) and (TwG_GIDNumer>0)", _
                                                      "'[' + TwG_Kod +'] ' + TwG_Nazwa", False, 0)
        ''dodanie node z grupa glowna
        TreeView_Grupy.Nodes.Add("0", "Grupa Główna")

        ' Rows come sorted by display name, not by hierarchy. A group is added only if its parent
        ' node already exists when its row is reached.
        For Each rowD As DataRow In tab_TwrGrupy.Rows
            ''tworzę node
            Dim node1 As New System.Windows.Forms.TreeNode
            With node1
                .Name = rowD("TwG_GIDNumer")
                .Text = rowD("nazwa")
                ''Lokalizuje dany node w TreeView i dopisuje do niego node podrzędny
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

    ''' <summary>
    ''' Writes one new Optima product per checked grid row in a single session and saves after each
    ''' one. An exception for one product is reported and the loop moves on to the next row.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click

        Module_JK_Funkcje.oo()

        '----------------------------------------------------------------------------------------------------------------------
        '-GRUPA POCZĄTKOWE-----------------------------------------------------------------------------------------------------

        '''========================== Logowanie przez funkcję
        Form_Status_Status_Blad = False

        Dim czyPolaczylem As Boolean

        If _Czy_Wiele_Towarow = True Then
            czyPolaczylem = True
        Else
            ' Logs in to the company selected on Form1. A failed login skips the whole loop.
            czyPolaczylem = JK_CDN_Logowanie_OPT("OPA;OPB", My.Forms.Form1.ComboBox_Bazy_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False)
        End If

        If czyPolaczylem = True Then
            '''============================== Połączenie z Optimą poczerez funkcję

            '----------------------------------------------------------------------------------------------------------------------
            '-GRUPA POCZĄTKOWE-----------------------------------------------------------------------------------------------------

            JK_OPT_Sesja = JK_OPT_Login.CreateSession
            Dim pa_towary As CDNTwrb1.Towary = JK_OPT_Sesja.CreateObject("CDN.Towary")

            Dim pa_towar As CDNTwrb1.Towar

            ''----------------------------------------------------------------------------
            ''Załatwiam wybrane pozycję

            For Each pom_klucz_wartosci In GridController.GetChecked_Dictionary

                ' Finds the item behind the checked row through the row's auto-increment ID.
                pTowar_Class = pTowary_Class.OddajTowar_AutoIncrement_ID(pom_klucz_wartosci.Value.Column_ID_AutoIncrement_Value)

                Try

                    pa_towar = pa_towary.AddNew


                    If JK_CheckBox5.Checked Then
                        ' A generated EAN is read back from the database each time. Because Save
                        ' runs for each product before the next one is built, the next maximum can
                        ' include the code just assigned.
                        pa_towar.EAN = GenerujEAN()
                    Else
                        Try
                            ' An EAN that the Optima object rejects is only logged. The product
                            ' continues without an EAN.
                            pa_towar.EAN = pTowar_Class.EAN
                        Catch ex As Exception
                            Form_Status_Dodaj_Opis("#PNiepoprawny kod EAN: " & pTowar_Class.EAN, False, "", False, False)
                        End Try
                    End If
                    If JK_CheckBox2.Checked Then
                        ' With box 2 checked and no EAN set, Kod is left unassigned.
                        If (pa_towar.EAN & "") <> "" Then
                            pa_towar.Kod = pa_towar.EAN
                        End If
                    Else
                        pa_towar.Kod = pTowar_Class.KodTowaru
                    End If


                    pa_towar.Nazwa = pTowar_Class.Nazwa
                    pa_towar.Opis = If(pTowar_Class.Opis, "")
                    pa_towar.Produkt = 0


                    ' Type 1 when products are being created, 0 otherwise.
                    pa_towar.Typ = IIf(co_zakladac_Towary_Uslugi = "Towary", 1, 0)
                    pa_towar.EdycjaOpisu = 1
                    pa_towar.EdycjaNazwy = 1

                    ' Kod must already be set, because boxes 13 and 1 copy it into the supplier
                    ' code and catalogue number. Without a Kod they fall back to the item's own
                    ' values.
                    If JK_CheckBox13.Checked Then
                        If (pa_towar.Kod & "") <> "" Then
                            pa_towar.KodDostawcy = pa_towar.Kod
                        Else
                            pa_towar.KodDostawcy = pTowar_Class.KodDostawcy
                        End If
                    Else
                        pa_towar.KodDostawcy = pTowar_Class.KodDostawcy
                    End If


                    If JK_CheckBox1.Checked Then
                        If (pa_towar.Kod & "") <> "" Then
                            pa_towar.NumerKat = pa_towar.Kod
                        Else
                            pa_towar.NumerKat = pTowar_Class.NrKatalogowy
                        End If
                    Else
                        pa_towar.NumerKat = pTowar_Class.NrKatalogowy
                    End If

                    pa_towar.JM = pTowar_Class.JM

                    ' Sales and purchase VAT take the item's rate and flag. Box 11 below can
                    ' replace both.
                    pa_towar.Stawka = pTowar_Class.StawkaVAT
                    pa_towar.StawkaZak = pTowar_Class.StawkaVAT
                    pa_towar.Flaga = pTowar_Class.StawkaVAT_FLAGA
                    pa_towar.FlagaZak = pTowar_Class.StawkaVAT_FLAGA


                    If IsNothing(pTowar_Class.GTU) = False AndAlso (pTowar_Class.GTU.Trim <> "") Then
                        Dim _tab_GTU As DataTable = Tabela_Select("KV7_KV7ID", "CDN.KodyJPKV7", "KV7_Kod = '" & pTowar_Class.GTU.Trim.Replace("'", "''") & "'", "", False, 0)

                        ' Rows(0) throws when the GTU code is not found. The outer Catch then
                        ' reports the error, and Save is skipped for this product.
                        pa_towar.KV7ID = _tab_GTU.Rows(0)("KV7_KV7ID")
                    End If

                    ''-----------------------------------------------------------------------
                    ''Opcje specjalne

                    If JK_CheckBox3.Checked Then

                        ' These options run after the Kod-based ones above, so an EAN here
                        ' overwrites a supplier code or catalogue number set earlier.
                        If (pa_towar.EAN & "") <> "" Then
                            pa_towar.KodDostawcy = pa_towar.EAN
                        End If
                    End If

                    If JK_CheckBox4.Checked Then
                        If (pa_towar.EAN & "") <> "" Then
                            pa_towar.NumerKat = pa_towar.EAN
                        End If
                    End If
                    If JK_CheckBox6.Checked Then
                        pa_towar.JMCalkowite = 1
                    End If
                    If JK_CheckBox7.Checked Then
                        pa_towar.SplitPay = 1
                    End If
                    If JK_CheckBox11.Checked Then
                        ' Flag 1 is "ZW" and flag 4 is "NP", both at rate 0. Any other text is
                        ' parsed as a number with its dot swapped for a comma, so "23" gives rate
                        ' 23 with flag 2.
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
                    End If

                    If JK_CheckBox12.Checked Then
                        ' Keeps only the unit name before the first space of the combo text.
                        pa_towar.JM = ComboBox_JM.Text.Trim.Split(" "c)(0)
                    End If

                    If JK_CheckBox14.Checked Then
                        Module_JK_Funkcje.oo()
                    End If

                    If JK_CheckBox9.Checked Then


                        If ComboBox_GTU.Text.Trim <> "" Then
                            Dim _tab_GTU As DataTable = Tabela_Select("KV7_KV7ID", "CDN.KodyJPKV7", "KV7_Kod = '" & ComboBox_GTU.Text.Trim.Replace("'", "''") & "'", "", False, 0)

                            pa_towar.KV7ID = _tab_GTU.Rows(0)("KV7_KV7ID")
                        End If
                    End If
                    If JK_CheckBox8.Checked Then
                        If ComboBox_KNT.Text <> "" Then
                            ' SelectedValue is knt_kntid because of the ValueMember set in
                            ' Form31_Load.
                            pa_towar.DostawcaID = ComboBox_KNT.SelectedValue
                        End If
                    End If
                    If JK_CheckBox10.Checked Then
                        If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
                            ' The node name is the group's TwG_GIDNumer. Selecting the root writes
                            ' 0.
                            pa_towar.TwGGIDNumer = TreeView_Grupy.SelectedNode.Name
                        Else
                            pa_towar.TwGGIDNumer = 0
                        End If
                    End If

                    Form_Status_Dodaj_Opis("Zakładam towar: [" & pa_towar.Kod & "] " & pa_towar.Nazwa, False, "", False, False)

                    ' Saves the session once per product, so products saved earlier survive a
                    ' later product's failure.
                    JK_OPT_Sesja.Save()

                    JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

                Catch ex As Exception
                    JK_Module1._Bledy_Obsluga_Komunikatow_Catch("#CBłąd zakładania towaru", ex, JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad)
                End Try

            Next

            '----------------------------------------------------------------------------------------------------------------------
            '-GRUPA koncowe---------------------------------------------------------------------------------------------------------

            ''==================================


        End If

        ' Only a login made here is ended here; with several products the caller keeps its login.
        If czyPolaczylem = True And _Czy_Wiele_Towarow = False Then
            ' Logs out only when this method made the login.
            JK_Module_Optima.Wylogowanie(Nothing, False)
        End If

        If Form_Status_Status_Blad = False Then

            ' If the error flag was set during the loop, the status window and this form stay
            ' open.
            Form_Status_Zamknij_Okno()

            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If


    End Sub

    ''' <summary>
    ''' Biorąc przekazaną liczbę o 12 cyfrach
    ''' algorytm generuje 13 tą cyfrę weryfikacyjną
    ''' </summary>
    Private Function JK_Generuj_EAN(ByVal _12_cyfr_EAN As String) As String


        ' Computes the EAN-13 check digit: digits at odd positions weigh 1 and those at even
        ' positions weigh 3. For "200000000001" the sum is 2 + 1×3 = 5, so the check digit is 10 −
        ' 5 = 5, giving "2000000000015". A sum that ends in 0 gives check digit 0.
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
        ''ostatnia liczba w iloczynie to modulo = iloczyn MOD 10
        Return _12_cyfr_EAN & check_digit
    End Function

    ''' <summary>
    ''' Finds the highest 13-character EAN strictly inside the range, adds 1 to its first 12 digits
    ''' and appends a new check digit. For example, "2000000000015" gives 200000000002 and then
    ''' "2000000000022".
    ''' </summary>
    Private Function GenerujEAN() As String

        Dim tab_EAN As DataTable = Tabela_Select("max(TwE_EAN) as EAN", "cdn.TwrEan", "TwE_EAN> '2000000000008' and TwE_EAN< '2999999999991' and LEN(TwE_EAN)=13", "", False, 0)
        ' An empty range (no row, or a NULL maximum) starts the sequence.
        If tab_EAN.Rows.Count = 0 OrElse IsDBNull(tab_EAN.Rows(0)("EAN")) Then
            ' The lower bound itself is not read back, so the first EAN is the one above it.
            pom_EAN = "2000000000015"
        Else
            ' String plus Integer is added as numbers here, and the sum is converted back to text
            ' when it is passed in.
            pom_EAN = JK_Generuj_EAN(Mid(tab_EAN.Rows(0)("EAN"), 1, 12) + 1)
        End If
        Return pom_EAN
    End Function


    ''' <summary>
    ''' When box 14 is checked, takes the text between the first "(" and the following ")" of the
    ''' selected unit. For example, "kg (szt)" gives "szt". Without "(" the whole text is taken,
    ''' because InStr returns 0 and Mid then starts at 1.
    ''' </summary>
    Private Sub ComboBox_JM_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_JM.SelectedIndexChanged


        ''jeżeli przeliczam ilość przez jednostkę to musze znormalizować cenę jeżeli jednostka zakupu jest inna niż magazynowa

        If JK_CheckBox14.Checked Then

            Dim _JM_Mag As String

            Dim pom2 As Integer = InStr(ComboBox_JM.Text, "(") + 1
            _JM_Mag = Mid(ComboBox_JM.Text, pom2)
            If InStr(_JM_Mag, ")") > 0 Then
                _JM_Mag = Mid(_JM_Mag, 1, InStr(_JM_Mag, ")") - 1)
            End If


        End If

    End Sub

    Private Sub ComboBox_KNT_TextChanged(sender As Object, e As EventArgs) Handles ComboBox_KNT.TextChanged
    End Sub


    Private Sub ComboBox_KNT_DropDown(sender As Object, e As EventArgs) Handles ComboBox_KNT.DropDown
    End Sub

    Private Sub ComboBox_KNT_KeyDown(sender As Object, e As KeyEventArgs) Handles ComboBox_KNT.KeyDown
    End Sub

    Private Sub ComboBox_KNT_KeyUp(sender As Object, e As KeyEventArgs) Handles ComboBox_KNT.KeyUp
    End Sub

    Private Sub ComboBox_KNT_LostFocus(sender As Object, e As EventArgs) Handles ComboBox_KNT.LostFocus

    End Sub

    Private Sub ComboBox_KNT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_KNT.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Each of these option boxes enables the control whose value Button_Zapisz_Click reads when
    ''' that box is checked.
    ''' </summary>
    Private Sub JK_CheckBox10_Checked_Event(ByVal e As System.EventArgs) Handles JK_CheckBox10.Checked_Event
        TreeView_Grupy.Enabled = JK_CheckBox10.Checked
    End Sub

    Private Sub JK_CheckBox8_Checked_Event(ByVal e As System.EventArgs) Handles JK_CheckBox8.Checked_Event
        ComboBox_KNT.Enabled = JK_CheckBox8.Checked
    End Sub

    Private Sub JK_CheckBox9_Checked_Event(ByVal e As System.EventArgs) Handles JK_CheckBox9.Checked_Event
        ComboBox_GTU.Enabled = JK_CheckBox9.Checked
    End Sub

    Private Sub JK_CheckBox12_Checked_Event(ByVal e As System.EventArgs) Handles JK_CheckBox12.Checked_Event
        ComboBox_JM.Enabled = JK_CheckBox12.Checked
    End Sub

    Private Sub JK_CheckBox11_Checked_Event(ByVal e As System.EventArgs) Handles JK_CheckBox11.Checked_Event
        ComboBox_StawkaVAT.Enabled = JK_CheckBox11.Checked
    End Sub

    ''' <summary>
    ''' HideSelection turns off the system highlight, so the OrangeRed back colour marks the chosen
    ''' group even when the tree loses focus.
    ''' </summary>
    Private Sub TreeView_Grupy_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView_Grupy.AfterSelect
        If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
            TreeView_Grupy.HideSelection = True
            TreeView_Grupy.SelectedNode.BackColor = Color.OrangeRed
        End If
    End Sub

    ''' <summary>
    ''' Clears the colour of the node being left before the new node is painted in AfterSelect.
    ''' </summary>
    Private Sub TreeView_Grupy_BeforeSelect(sender As Object, e As TreeViewCancelEventArgs) Handles TreeView_Grupy.BeforeSelect
        If TypeOf TreeView_Grupy.SelectedNode Is TreeNode Then
            TreeView_Grupy.SelectedNode.BackColor = Color.White
        End If
    End Sub


    Private Sub DGV_Towary_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Towary.CellContentClick

    End Sub

End Class
