' Links the positions of an imported document, shown in DGV_Pozycje, to catalogue items from the
' CDN tables listed in DGV_Towary, and opens Form3 to add an item for a position. Mapping copies
' the group, VAT rate, unit, whole-unit flag and split-payment flag from the catalogue into both
' the grid row and JK_Dokument, so the two must be updated together. It then stores the file code
' and catalogue code pair in JK_XML2OPT_PZ_Mapowania under the current _Wybrany_Format. The
' selection handler enables or disables the mapping, unmapping and item-adding actions from the
' selected position's status cell: "brak w OPT" marks an unmapped position, and a status-mapping
' value of "1" marks a mapped one. The position's code cell holds several line-separated values
' read by index: the code first, then the EAN, then the catalogue number.
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Needs a selected cell in both grids. The left row is the document position and the right row
    ''' is the catalogue item it is mapped to.
    ''' </summary>
    Private Sub Button_Mapuj_Click(sender As Object, e As EventArgs) Handles Button_Mapuj.Click


        Dim IND_Pozycje As Integer = DGV_Pozycje.SelectedCells.Item(0).RowIndex
        ' The code cell is split into lines: index 0 is the code from the file and index 1 is its
        ' EAN.
        Dim ciag() As String = DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCrLf)

        ' Refuses to map only when both the grid's first code line and the document's own
        ' KodTowaru are blank. Either one being present is enough to continue.
        If ciag(0).Trim = "" And Trim(JK_Dokument.Pozycje(IND_Pozycje).KodTowaru) = "" Then
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.zColor1, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.error_18, "", "||Brak kodu towaru!, nie mogę zapisać mapowania!", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Blank, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, Windows.Forms.DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            Exit Sub
        End If

        Dim INTRow As Integer = DGV_Towary.SelectedCells.Item(0).RowIndex

        ' The first line of the TOWAR cell is the catalogue item code, used as the lookup key
        ' below.
        Dim ciag_OPT() As String = DGV_Towary.Rows.Item(INTRow).Cells("TOWAR").Value.ToString.Split(vbCrLf)


        ' The joins yield one row per pairing of the item's EANs and units. The right outer join
        ' keeps the item, with null EAN and unit columns, when it has none. Quotes in the code are
        ' doubled so the SQL literal stays valid.
        Dim Tabela_temp As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Twr_Flaga, Twr_Stawka, Twr_JMCalkowite, Twr_SplitPay, CDN.Towary.Twr_TwGGIDNumer, '[' + CDN.TwrGrupy.TwG_Kod + '] ' + CDN.TwrGrupy.TwG_Nazwa AS nazwa, CDN.Towary.Twr_JM, CDN.TwrJMZ.TwJZ_JM,  CDN.TwrJMZ.TwJZ_JMPrzelicznikL, CDN.TwrJMZ.TwJZ_JMPrzelicznikM, CDN.TwrEan.TwE_EAN, CDN.TwrEan.TwE_JM, CDN.Towary.Twr_EAN", "CDN.TwrJMZ INNER JOIN CDN.TwrEan ON CDN.TwrJMZ.TwJZ_JM = CDN.TwrEan.TwE_JM RIGHT OUTER JOIN CDN.Towary INNER JOIN CDN.TwrGrupy ON CDN.Towary.Twr_TwGGIDNumer = CDN.TwrGrupy.TwG_GIDNumer ON CDN.TwrEan.TwE_TwrID = CDN.Towary.Twr_TwrId AND CDN.TwrJMZ.TwJZ_TwrID = CDN.Towary.Twr_TwrId", "Twr_Kod = '" & Replace(ciag_OPT(0), "'", "''") & "'", "", False, 0)

        ' Item-level fields repeat on every joined row, so they are read from row 0. Each value
        ' goes both to the grid cell and, through Pozycja_Ustaw_wartosc_pola, to JK_Dokument, and
        ' the two must stay in step.
        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Grupa").Value = Tabela_temp.Rows.Item(0).Item("nazwa")
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "Grupa", Tabela_temp.Rows.Item(0).Item("nazwa"))
        ' The group ID is kept in the cell's Tag, and DodajTowar later reads it back as Form3's
        ' GrupaID.
        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Grupa").Tag = Tabela_temp.Rows.Item(0).Item("Twr_TwGGIDNumer")
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "GrupaID", Tabela_temp.Rows.Item(0).Item("Twr_TwGGIDNumer"))

        ' The status cell now holds the catalogue code instead of the unmapped marker, which both
        ' SelectionChanged and the insert below rely on.
        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Status").Value = ciag_OPT(0)
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "Mapowania_Wartosc_OPT", ciag_OPT(0))


        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Status").Style.BackColor = Color.LightBlue
        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Status").Style.SelectionBackColor = Color.LightBlue

        ' A status-mapping value of "1" is what SelectionChanged tests to offer removing the
        ' mapping.
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "STATUS_Mapowanie", "1")
        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Status_Mapowanie").Value = "1"

        ' Only a database value of 1 ticks the grid checkbox, while the document keeps the raw
        ' value.
        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_FormatCalkowity").Value = IIf(Tabela_temp.Rows.Item(0).Item("Twr_JMCalkowite") = 1, True, False)
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "FormatCalkowity", Tabela_temp.Rows.Item(0).Item("Twr_JMCalkowite"))

        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_MPP").Value = IIf(Tabela_temp.Rows.Item(0).Item("Twr_SplitPay") = 1, True, False)
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "MPP", Tabela_temp.Rows.Item(0).Item("Twr_SplitPay"))

        DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_VAT").Value = Tabela_temp.Rows.Item(0).Item("Twr_Stawka").ToString

        ' A zero rate is told apart by Twr_Flaga: flag 1 shows as "zw" and flag 4 as "np". For
        ' example, rate 0 with flag 2 falls to the Else branch and shows 0, as does any nonzero
        ' rate shown as its number.
        If Tabela_temp.Rows.Item(0).Item("Twr_Stawka") = 0 And Tabela_temp.Rows.Item(0).Item("Twr_Flaga") = 1 Then
            DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_VAT").Value = "zw"
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "StawkaVAT", "zw")
        ElseIf Tabela_temp.Rows.Item(0).Item("Twr_Stawka") = 0 And Tabela_temp.Rows.Item(0).Item("Twr_Flaga") = 4 Then
            DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_VAT").Value = "np"
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "StawkaVAT", "np")
        Else
            DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_VAT").Value = Tabela_temp.Rows.Item(0).Item("Twr_Stawka")
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "StawkaVAT", Tabela_temp.Rows.Item(0).Item("Twr_Stawka").ToString)
        End If

        ciag = Nothing
        ' Re-reads the code lines, whose index 1 is the EAN that came from the file.
        ciag = DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCrLf)

        ' When the file gives no EAN, or gives the item's main EAN, the base unit is used with
        ' ratio 1/1. Otherwise the unit is looked up by EAN among the joined rows.
        If ciag(1).Trim = "" Or ciag(1).Trim = Tabela_temp.Rows.Item(0).Item("Twr_EAN") Then

            DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_JM").Value = Tabela_temp.Rows.Item(0).Item("Twr_JM") & " (1/1)"
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "JM", Tabela_temp.Rows.Item(0).Item("Twr_JM"))

            DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_JM").Style.BackColor = Color.LightBlue
            DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_JM").Style.SelectionBackColor = Color.LightBlue

        Else

            ' Takes the joined row whose EAN matches, giving its unit and the L/M conversion pair;
            ' for example, L 12 and M 1 display as "(12/1)" after the unit. If no row matches, the
            ' unit cell and the document's unit keep their previous values.
            Dim w As DataRow() = Tabela_temp.Select("TwE_EAN ='" & Replace(ciag(1).Trim, "'", "''") & "'")
            If w.Length > 0 Then
                DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_JM").Value = w(0).Item("TwE_JM") & " (" & w(0).Item("TwJZ_JMPrzelicznikL") & "/" & w(0).Item("TwJZ_JMPrzelicznikM") & ")"
                JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "JM", w(0).Item("TwE_JM"))

                DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_JM").Style.BackColor = Color.LightBlue
                DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_JM").Style.SelectionBackColor = Color.LightBlue
            End If
        End If


        ' The file code on the first line is stored with the position and becomes Wartosc1 of the
        ' mapping row.
        Dim ciag_Pliku() As String = DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCrLf)
        JK_Dokument.Pozycja_Ustaw_wartosc_pola(IND_Pozycje, "Mapowania_Wartosc_Plik", ciag_Pliku(0))


        ' Saves the pair with Format set to the current _Wybrany_Format, Typ set to 1, Wartosc1
        ' set to the file code and Wartosc2 set to the status cell, i.e. the catalogue code set
        ' above. Appending "" turns a null cell into an empty string before quoting.
        JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Insert("JK_XML2OPT_PZ_Mapowania", "JK_XML2OPT_PZ_Mapowania_Format, JK_XML2OPT_PZ_Mapowania_Typ, JK_XML2OPT_PZ_Mapowania_Wartosc1, JK_XML2OPT_PZ_Mapowania_Wartosc2", _Wybrany_Format & "," & 1 & ",N'" & Replace(ciag_Pliku(0), "'", "''") & "',N'" & Replace(DGV_Pozycje.Rows.Item(IND_Pozycje).Cells("DGV_Pozycje_Status").Value & "", "'", "''") & "'", "JK_XML2OPT_PZ_Mapowania_ID", "JK_XML2OPT_PZ_Mapowania_ID", False, 0)

        ' A mapped row cannot be mapped again, but its mapping can be removed when
        ' Czy_umozliwic_mapowania_towarow allows it. The caption returns to its prompt.
        Button_Mapuj.Enabled = False
        Button_MapowanieUsun.Enabled = Czy_umozliwic_mapowania_towarow
        Button_DodajTowar.Enabled = True
        Button_DodajTowar_Wiele.Enabled = True
        Button_DodajTowar_Wiele_Opcje.Enabled = True
        ToolStripMenuItem2.Enabled = False
        Button_Mapuj.Text = "Mapuj towary (wskaż poycję po lewej i po prawej) "
        DGV_Pozycje.ClearSelection()

        ' Re-runs CheckBox_brakwOPT_CheckedChanged now that this row's status has changed.
        CheckBox_brakwOPT_CheckedChanged(sender, e)
    End Sub

    Private Sub Button_Towary_Filtruj_Click(sender As Object, e As EventArgs) Handles Button_Towary_Filtruj.Click

    End Sub

    Private Sub Button_Towary_FiltrujKasuj_Click(sender As Object, e As EventArgs) Handles Button_Towary_FiltrujKasuj.Click

    End Sub

    ''' <summary>
    ''' A double-click on cell content is handled exactly like a double-click on the cell.
    ''' </summary>
    Private Sub DGV_Pozycje_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Pozycje.CellContentDoubleClick
        DGV_Pozycje_CellDoubleClick(sender, e)
    End Sub

    ''' <summary>
    ''' Sets the available actions from the selected position's state: unmapped, mapped, any other
    ''' status, or no selection in one of the grids.
    ''' </summary>
    Private Sub DGV_Pozycje_SelectionChanged(sender As Object, e As EventArgs) Handles DGV_Pozycje.SelectionChanged

        If _load Then Exit Sub
        If Not DGV_Pozycje.Visible Then Exit Sub

        ' Mapping needs a selection on both sides, while the status is read from SelectedRows(0),
        ' the first selected row.
        If DGV_Pozycje.SelectedCells.Count > 0 And DGV_Towary.SelectedCells.Count > 0 Then

            ' For an unmapped position, mapping is offered subject to
            ' Czy_umozliwic_mapowania_towarow. The caption shows the pair, the file code and the
            ' catalogue code joined by " <==> ".
            If DGV_Pozycje.SelectedRows(0).Cells("DGV_Pozycje_Status").Value = "brak w OPT" Then


                Button_Mapuj.Enabled = Czy_umozliwic_mapowania_towarow
                Button_MapowanieUsun.Enabled = False
                Button_DodajTowar.Enabled = True
                Button_DodajTowar_Wiele.Enabled = True
                Button_DodajTowar_Wiele_Opcje.Enabled = True
                ToolStripMenuItem2.Enabled = True
                Button_Edytuj.Enabled = True
                Button_Mapuj.Text = "Mapuj towary: " & vbCrLf & DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Trim & " <==> " & DGV_Towary.Rows.Item(DGV_Towary.SelectedCells.Item(0).RowIndex).Cells("TOWAR").Value.ToString.Split(vbCrLf)(0)


                Exit Sub
            ElseIf DGV_Pozycje.SelectedRows(0).Cells("DGV_Pozycje_Status").Value <> "brak w OPT" And DGV_Pozycje.SelectedRows(0).Cells("DGV_Pozycje_Status_Mapowanie").Value & "" = "1" Then

                ' Reached for a position with status-mapping "1": removal is offered instead of
                ' mapping.
                Button_Edytuj.Enabled = True
                Button_DodajTowar.Enabled = True
                Button_DodajTowar_Wiele.Enabled = True
                Button_DodajTowar_Wiele_Opcje.Enabled = True
                ToolStripMenuItem2.Enabled = False
                Button_MapowanieUsun.Enabled = Czy_umozliwic_mapowania_towarow
                Button_Mapuj.Enabled = False

                JK_Bibliotekax_4.Module_JK_Funkcje.oo()

                Exit Sub

            End If

            ' Reached when the status is not "brak w OPT" and status-mapping is not "1". Both
            ' mapping buttons are then off and the caption reverts to its prompt.
            Button_Mapuj.Enabled = False
            Button_MapowanieUsun.Enabled = False
            Button_DodajTowar.Enabled = True
            Button_DodajTowar_Wiele.Enabled = True
            Button_DodajTowar_Wiele_Opcje.Enabled = True
            ToolStripMenuItem2.Enabled = False
            Button_Edytuj.Enabled = True
            Button_Mapuj.Text = "Mapuj towary (wskaż poycję po lewej i po prawej) "



        Else
            ' Without a selection in both grids no mapping action is possible. The edit button and
            ' ToolStripMenuItem2 still depend on whether the selected position is unmapped.
            Button_Mapuj.Enabled = False
            Button_MapowanieUsun.Enabled = False

            If DGV_Pozycje.SelectedRows.Count > 0 AndAlso DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_Status").Value = "brak w OPT" Then
                Button_DodajTowar.Enabled = True
                Button_DodajTowar_Wiele.Enabled = True
                Button_DodajTowar_Wiele_Opcje.Enabled = True
                ToolStripMenuItem2.Enabled = True
                Button_Edytuj.Enabled = True
            Else
                Button_DodajTowar.Enabled = True
                Button_DodajTowar_Wiele.Enabled = True
                Button_DodajTowar_Wiele_Opcje.Enabled = True
                ToolStripMenuItem2.Enabled = False
                Button_Edytuj.Enabled = False
            End If

            Button_Mapuj.Text = "Mapuj towary (wskaż poycję po lewej i po prawej) "
        End If

    End Sub


    ''' <summary>
    ''' Passes False as _Czy_Wiele_Towarow to Form3.
    ''' </summary>
    Private Sub Button_DodajTowar_Click(sender As Object, e As EventArgs) Handles Button_DodajTowar.Click
        DodajTowar(False)

    End Sub

    ''' <summary>
    ''' Fills Form3 from the selected position. This method writes nothing to the database itself;
    ''' after OK the list is reloaded through Button_Odswiez.
    ''' </summary>
    Private Sub DodajTowar(_Czy_Wiele_Towarow As Boolean)



        If DGV_Pozycje.SelectedCells.Count = 0 Then
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.zColor1, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.error_18, "", "||Zaznacz pozycję, którą chcesz dodać!", "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Blank, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, Windows.Forms.DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            Exit Sub
        End If

        Dim ciag() As String
        ciag = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCrLf)

        Dim pozycja_id As Integer = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_ID").Value
        Dim Grupa_ID As Integer = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Grupa").Tag


        Dim f3 As New Form3(Me, False)


        f3.TextBox_Nazwa.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Nazwa").Value
        f3.TextBox_Kod.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCrLf)(0)
        f3.TextBox_EAN.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCrLf)(1)

        ' Moving the EAN into the code is offered only when the position has an EAN.
        f3.Button_Przenies_EAN_do_Kodu.Enabled = IIf(f3.TextBox_EAN.Text = "", False, True)

        f3.TextBox_NrKatalogowy.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCrLf)(2)

        f3.GrupaID = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Nothing(DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Grupa").Tag, 0)
        f3.Text = "Edycja pozycji: " & DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Nazwa").Value

        ' The original price comes from the IloscCena cell's Tag, while the quantity is the first
        ' line of its text.
        f3.Cena_Pierwotna = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_IloscCena").Tag


        f3.NumericUpDown_Cena.Value = f3.Cena_Pierwotna
        f3.NumericUpDown_Ilosc.Value = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_IloscCena").Value.ToString.Split(vbCrLf)(0)


        ' The checkboxes follow the boolean grid cells that mapping fills.
        f3.CheckBox_FormatCalkowity.Checked = IIf(DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_FormatCalkowity").Value = True, True, False)
        f3.CheckBox_MPP.Checked = IIf(DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_MPP").Value = True, True, False)


        ' The rate is passed as text, so "zw" and "np" reach Form3 unchanged alongside numeric
        ' rates.
        f3.Stawka_VAT = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_VAT").Value.ToString


        f3.TextBox_KodUDostawcy.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_KodUDostawcy").Value.ToString
        f3.ComboBox_GTU.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_GTU").Value & ""

        ' The unit choices are CDN.Grupy names of type 32, sorted by name, upper-cased and
        ' suffixed with " (1/1)" to match the format the grid uses for a base unit.
        Dim tbl As DataTable = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("{ fn UCASE(Gru_Nazwa) } + ' (1/1)' as JM", "CDN.Grupy", "Gru_Typ = 32", "Gru_Nazwa", False, 0)
        For Each row As DataRow In tbl.Rows
            f3.ComboBox_JM.Items.Add(row("JM"))
        Next

        ' DefaultUnit is tried first; for example, a DefaultUnit of SZT looks for "SZT (1/1)". If
        ' no item ends up selected, the first unit in the list is used.
        f3.ComboBox_JM.Text = DefaultUnit + " (1/1)"

        If f3.ComboBox_JM.SelectedIndex = -1 Then f3.ComboBox_JM.SelectedIndex = 0

        f3.ComboBox_JM.Enabled = True


        f3._Czy_Wiele_Towarow = _Czy_Wiele_Towarow
        ' On OK the list is reloaded through Button_Odswiez, and the dialog is disposed whatever
        ' the result.
        If f3.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Button_Odswiez.PerformClick()
        Else
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()

        End If
        f3.Dispose()



        Exit Sub

    End Sub


End Class
