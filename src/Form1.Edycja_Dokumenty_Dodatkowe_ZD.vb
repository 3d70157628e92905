' Edit and mapping handlers for the item grid DGV_Pozycje, plus export of the loaded document
' JK_Dokument to a further document and a preview comparison against ZD documents. A grid row's
' Status cell holds either the matched goods code or the marker "brak w OPT", and this marker
' decides whether the edit dialog locks the identity fields or the unit. Removing a mapping
' deletes its database row and resets both the grid row and the matching JK_Dokument position, so
' grid row indexes must stay equal to position indexes. Export logs in first, fills Form5 from the
' grid and document, then logs out.
Imports JK_Bibliotekax_4

Partial Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

#Region "Edytuj pozycje"
    ''' <summary>
    ''' Opens Form3 prefilled from the first selected cell's row. The Kod cell packs four
    ''' carriage-return-separated parts (code, EAN, catalogue number, supplier code), while
    ''' IloscCena keeps the quantity before the first carriage return and the original price in its
    ''' Tag.
    ''' </summary>
    Private Sub Button_Edytuj_Click(sender As Object, e As EventArgs) Handles Button_Edytuj.Click

        If DGV_Pozycje.SelectedCells.Count = 0 Then Exit Sub

        Dim Forma3 As New Form3(Me, True)
        Forma3.TextBox_Nazwa.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Nazwa").Value
        Forma3.TextBox_Kod.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Split(Chr(13))(0)
        Forma3.TextBox_EAN.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Split(Chr(13))(1)
        Forma3.TextBox_NrKatalogowy.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Split(Chr(13))(2)
        Forma3.TextBox_KodUDostawcy.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Kod").Value.ToString.Split(Chr(13))(3)
        Forma3.GrupaID = JK_Nothing(DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Grupa").Tag, 0)
        Forma3.Text = "Edycja pozycji: " & DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Nazwa").Value
        ' Cena_Pierwotna is taken from the Tag, not the displayed text, so the dialog starts from
        ' the stored price.
        Forma3.Cena_Pierwotna = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_IloscCena").Tag
        Forma3.NumericUpDown_Cena.Value = Forma3.Cena_Pierwotna

        Forma3.NumericUpDown_Ilosc.Value = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_IloscCena").Value.ToString.Split(Chr(13))(0)

        Forma3.CheckBox_FormatCalkowity.Checked = IIf(DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_FormatCalkowity").Value = True, True, False)
        Forma3.CheckBox_MPP.Checked = IIf(DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_MPP").Value = True, True, False)
        Forma3.Stawka_VAT = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_VAT").Value.ToString
        Forma3.ComboBox_GTU.Text = DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_GTU").Value & ""

        ' A row with a goods code in Status is looked up by that code, or by EAN when the file
        ' supplies one; its name, code, EAN, flags, VAT and group are then locked in the dialog.
        If DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Status").Value <> "brak w OPT" Then
            Dim Szukaj_Twr_Kod As String = "(CDN.Towary.Twr_Kod = '" & DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Status").Value.ToString.Trim.Replace("'", "''") & "')"
            If Forma3.TextBox_EAN.Text.Trim <> "" Then
                ' An EAN replaces the code filter and matches either the goods' main EAN or the
                ' EAN stored for one of its units.
                Szukaj_Twr_Kod = "(ISNULL ((SELECT  top(1)  TwE_EAN FROM CDN.TwrEan AS TwrEan_1 WHERE (TwE_TwrID = CDN.Towary.Twr_TwrId) AND (TwE_JM = CDN.TwrJMZ.TwJZ_JM)), '') = '" & Forma3.TextBox_EAN.Text.Trim.Replace("'", "''") & "') OR (CDN.Towary.Twr_EAN = '" & Forma3.TextBox_EAN.Text.Trim.Replace("'", "''") & "')"
            End If

            ' The right outer join returns one row per extra unit of measure, or a single row with
            ' an empty TwJZ_JM when the goods have none.
            Dim TablicaJM As DataTable = Tabela_Select("CDN.Towary.Twr_JM, CDN.TwrJMZ.TwJZ_JM, CDN.TwrJMZ.TwJZ_JMPrzelicznikL, CDN.TwrJMZ.TwJZ_JMPrzelicznikM, CDN.Towary.Twr_EAN, ISNULL ((SELECT top(1) TwE_EAN FROM CDN.TwrEan WHERE (TwE_TwrID = CDN.Towary.Twr_TwrId) AND (TwE_JM = CDN.TwrJMZ.TwJZ_JM)), '') AS TwE_EAN, CDN.Towary.Twr_Kod",
              "CDN.TwrJMZ RIGHT OUTER JOIN CDN.Towary ON CDN.TwrJMZ.TwJZ_TwrID = CDN.Towary.Twr_TwrId",
              Szukaj_Twr_Kod,
              "", False, 0)
            If TablicaJM.Rows.Count > 0 Then

                ' The base unit always comes first with factor 1/1; each extra unit follows as "JM
                ' (L/M)", e.g. base SZT plus OPAK at 10/1 gives "SZT (1/1)" and "OPAK (10/1)".
                Forma3.ComboBox_JM.Items.Add(TablicaJM.Rows.Item(0).Item("Twr_JM") & " (1/1)")

                For Each Wiersz As DataRow In TablicaJM.Rows
                    If Wiersz.Item("TwJZ_JM").ToString.Trim <> "" Then Forma3.ComboBox_JM.Items.Add(Wiersz.Item("TwJZ_JM") & " (" & Wiersz.Item("TwJZ_JMPrzelicznikL") & "/" & Wiersz.Item("TwJZ_JMPrzelicznikM") & ")")
                Next
                ' A file EAN equal to the main EAN selects the base unit; one equal to a
                ' unit-level EAN selects that unit. A non-empty EAN matching neither leaves the
                ' unit text unset.
                If Forma3.TextBox_EAN.Text.Trim <> "" And TablicaJM.Rows.Item(0).Item("Twr_EAN") = Forma3.TextBox_EAN.Text.Trim Then
                    Forma3.ComboBox_JM.Text = TablicaJM.Rows.Item(0).Item("Twr_JM") & " (1/1)"
                ElseIf Forma3.TextBox_EAN.Text.Trim <> "" And TablicaJM.Rows.Item(0).Item("TwE_EAN") = Forma3.TextBox_EAN.Text.Trim Then
                    For Each Wiersz As DataRow In TablicaJM.Rows
                        If Wiersz.Item("TwE_EAN").ToString.Trim = Forma3.TextBox_EAN.Text.Trim Then
                            If Wiersz.Item("TwJZ_JM").ToString.Trim <> "" Then Forma3.ComboBox_JM.Text = Wiersz.Item("TwJZ_JM") & " (" & Wiersz.Item("TwJZ_JMPrzelicznikL") & "/" & Wiersz.Item("TwJZ_JMPrzelicznikM") & ")"
                        End If
                    Next
                ElseIf Forma3.TextBox_EAN.Text.Trim = "" Then
                    ' Without an EAN the unit already shown in the grid is kept, falling back to
                    ' DefaultUnit and then to the first item if DefaultUnit is not in the list.
                    If (DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_JM").Value & "").ToString.Trim = "" Then
                        Forma3.ComboBox_JM.Text = DefaultUnit
                        If Forma3.ComboBox_JM.SelectedIndex = -1 Then Forma3.ComboBox_JM.SelectedIndex = 0
                    Else
                        Forma3.ComboBox_JM.Text = (DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_JM").Value & "").ToString.Trim
                    End If
                End If

            Else
                ' No goods row found: only "SZT (1/1)" is offered, still preselecting DefaultUnit
                ' when it matches.
                Forma3.ComboBox_JM.Items.Add("SZT (1/1)")
                Forma3.ComboBox_JM.Text = DefaultUnit
                If Forma3.ComboBox_JM.SelectedIndex = -1 Then Forma3.ComboBox_JM.SelectedIndex = 0
            End If

            Forma3.TextBox_Nazwa.Enabled = False
            Forma3.TextBox_Kod.Enabled = False
            Forma3.TextBox_EAN.Enabled = False
            Forma3.CheckBox_FormatCalkowity.Enabled = False
            Forma3.CheckBox_MPP.Enabled = False
            Forma3.ComboBox_StawkaVAT.Enabled = False

            Forma3.TreeView_Grupy.ExpandAll()
            Forma3.TreeView_Grupy.Enabled = False
            Forma3.Button_GenerujEAN.Enabled = False
        Else
            ' Unmapped rows keep every field editable except the unit, which is fixed to the
            ' default.
            oo()
            Forma3.ComboBox_JM.Items.Add("SZT (1/1)")
            Forma3.ComboBox_JM.Text = DefaultUnit
            If Forma3.ComboBox_JM.SelectedIndex = -1 Then Forma3.ComboBox_JM.SelectedIndex = 0
            Forma3.ComboBox_JM.Enabled = False
        End If

        Forma3.ShowDialog()
        Forma3.Dispose()

        ' Runs the refresh button's Click handler once the dialog has been closed and disposed.
        Button_Odswiez.PerformClick()

    End Sub

    ''' <summary>
    ''' Acts only when whole rows are selected; SelectedRows(0) and SelectedCells(0) are assumed to
    ''' point at the same row.
    ''' </summary>
    Private Sub Button_MapowanieUsun_Click(sender As Object, e As EventArgs) Handles Button_MapowanieUsun.Click

        If DGV_Pozycje.SelectedRows.Count > 0 Then
            Dim TMP_Zaznaczona_Pozycja() As String = DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_Kod").Value.ToString.Split(Chr(13))
            Dim Ktora_Pozycja As Integer = DGV_Pozycje.SelectedCells.Item(0).RowIndex

            ' The mapping row is identified by the current format, the file code (first part of
            ' Kod), the goods code from Status and type 1. The Status value is read here, so this
            ' delete must run before Status is overwritten below.
            Tabela_WykonajPolecenie("delete from JK_XML2OPT_PZ_Mapowania where JK_XML2OPT_PZ_Mapowania_Format = " & _Wybrany_Format &
                                               " and JK_XML2OPT_PZ_Mapowania_Wartosc1 = '" & TMP_Zaznaczona_Pozycja(0).Trim.Replace("'", "''") & "'" &
                                               " and JK_XML2OPT_PZ_Mapowania_Wartosc2 = '" & DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_Status").Value.ToString.Trim.Replace("'", "''") & "'" &
                                               " and JK_XML2OPT_PZ_Mapowania_Typ = " & 1, False, 0)

            ' The row is reset to the unmapped state both in the grid and in JK_Dokument,
            ' addressed by the grid row index as the position index.
            DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_Status").Value = "brak w OPT"

            JK_Dokument.Pozycja_Ustaw_wartosc_pola(Ktora_Pozycja, "Mapowania_Wartosc_OPT", "")
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(Ktora_Pozycja, "Mapowania_Wartosc_Plik", "")

            DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_Status_Mapowanie").Value = ""

            DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_Status").Style.BackColor = Color.Red
            DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_Status").Style.SelectionBackColor = Color.Red


            DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_JM").Style.BackColor = Color.White
            DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_JM").Style.SelectionBackColor = Color.White

            ' The group reverts to the main group, with ID 0 in both the cell Tag and the document
            ' field, matching how the edit dialog reads GrupaID.
            DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Grupa").Value = "[Grupa Główna] Nadrzędna Grupa Główna"
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(Ktora_Pozycja, "Grupa", "[Grupa Główna] Nadrzędna Grupa Główna")

            DGV_Pozycje.Rows.Item(DGV_Pozycje.SelectedCells.Item(0).RowIndex).Cells("DGV_Pozycje_Grupa").Tag = 0
            JK_Dokument.Pozycja_Ustaw_wartosc_pola(Ktora_Pozycja, "GrupaID", 0)

            DGV_Pozycje.ClearSelection()

            oo()
        End If

    End Sub

#End Region

    Private Sub SplitContainer1_Panel1_Paint(sender As Object, e As PaintEventArgs) Handles SplitContainer1.Paint

    End Sub

#Region "Dokument JK_Dokument"
    Private Sub CheckBox_brakwOPT_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_brakwOPT.CheckedChanged

        ' Hiding and suspending the grid while toggling row visibility avoids a repaint for every
        ' row.
        DGV_Pozycje.Visible = False
        DGV_Pozycje.SuspendLayout()

        If CheckBox_brakwOPT.Checked = True Then

            For Each row As DataGridViewRow In DGV_Pozycje.Rows
                ' When checked, only rows still marked "brak w OPT" stay visible; unchecking shows
                ' all rows again.
                row.Visible = IIf(row.Cells("DGV_Pozycje_Status").Value = "brak w OPT", True, False)
            Next

        Else
            For Each row As DataGridViewRow In DGV_Pozycje.Rows
                row.Visible = True
            Next

        End If

        DGV_Pozycje.ResumeLayout()
        DGV_Pozycje.Refresh()
        DGV_Pozycje.Visible = True

    End Sub

    Private Sub DGV_Pozycje_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_Pozycje.CellContentClick

    End Sub

#End Region

    Private Sub Button_ZapiszDokumeny_Click(sender As Object, e As EventArgs) Handles Button_ZapiszDokumeny.Click


        ' JK_Powiedz(True) and JK_Powiedz(False) bracket the whole export, whether or not the
        ' login succeeds.
        JK_Powiedz(True)

        If JK_CDN_Logowanie_OPT("KB;HA", ComboBox_Bazy_Wielofirmowosc, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False) = True Then

            Dim Forma5 As New Form5
            Forma5.Czy_Dokument_Dodatkowy = True
            Forma5.DokumentID = -1

            ' The three comma-separated lists are indexed by the same combo selection, so they
            ' must keep the same order and length.
            Forma5.DokumentRodzaj = Dokumenty_dodatkowe_Rodzaje.Split(",")(ComboBox_GenerujDokument.SelectedIndex)
            Forma5.DokumentTyp = Dokumenty_dodatkowe_Typy.Split(",")(ComboBox_GenerujDokument.SelectedIndex)
            Forma5.DokumentSymbol = Dokumenty_dodatkowe_Symbole.Split(",")(ComboBox_GenerujDokument.SelectedIndex)

            Forma5.DateTimePicker_DataOpe.Value = JK_Dokument.Naglowek.DataSprzedazy
            Forma5.DateTimePicker_DataWys.Value = JK_Dokument.Naglowek.DataWystawienia

            Forma5.NumericUpDown_Procent.Value = 0
            Forma5.NumericUpDown1.Value = 0

            ' Both "missing contractor" messages fall back to the placeholder. Otherwise the code
            ' is cut from after the first character up to the first "]", e.g. "[ABC] Firma" gives
            ' "ABC".
            If Label6.Text = "Brak kontrahenta w Optimie, użyję: !NIEOKREŚLONY!" OrElse Label6.Text = "Brak kontrahenta w Optimie, zostanie założony." Then
                Forma5.ComboBox_KNT_Text = "!NIEOKREŚLONY!"
            Else
                Forma5.ComboBox_KNT_Text = Mid(Mid(Label6.Text, 2), 1, InStr(Mid(Label6.Text, 2), "]") - 1)
            End If

            ' In demo mode the upper bound is min(count - 1, 1), so at most two positions are
            ' exported; otherwise all of them are.
            For i As Integer = 0 To CInt(IIf(_Czy_Wersja_Demo = True, JK_MIN(JK_Dokument.Pozycje.Length - 1, 1), JK_Dokument.Pozycje.Length - 1))
                With JK_Dokument.Pozycje(i)
                    Try

                        Dim NumerWiersza As Integer = Forma5.DGV_Pozycje.Rows.Add(1)

                        ' The new document's code comes from the grid's Status cell, so rows still
                        ' marked "brak w OPT" carry that marker as their code.
                        Forma5.DGV_Pozycje.Rows.Item(NumerWiersza).Cells("DGV_Pozycje_Kod").Value = DGV_Pozycje.Rows.Item(i).Cells("DGV_Pozycje_Status").Value.ToString
                        Forma5.DGV_Pozycje.Rows.Item(NumerWiersza).Cells("DGV_Pozycje_Nazwa").Value = DGV_Pozycje.Rows.Item(i).Cells("DGV_Pozycje_Nazwa").Value.ToString

                        If Not IsNothing(DGV_Pozycje.Rows.Item(i).Cells("DGV_Pozycje_JM").Value) Then
                            ' Only the first space-separated word of the unit is mapped, e.g.
                            ' "OPAK (10/1)" becomes "OPAK" before the PCE/SZT/L/LITR mapping.
                            Forma5.DGV_Pozycje.Rows.Item(NumerWiersza).Cells("DGV_Pozycje_JM").Value = Oddaj_Mapowanie_JM(DGV_Pozycje.Rows.Item(i).Cells("DGV_Pozycje_JM").Value.ToString.Split(" ")(0), DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                        End If

                        ' Price and quantity come from the JK_Dokument position, not from the grid
                        ' cells.
                        Forma5.DGV_Pozycje.Rows.Item(NumerWiersza).Cells("DGV_Pozycje_Cena").Value = .Cena
                        Forma5.DGV_Pozycje.Rows.Item(NumerWiersza).Cells("DGV_Pozycje_Ilosc").Value = .Ilosc

                    Catch ex As Exception
                        oo()
                        Form_Status_Dodaj_Opis("#CBłąd: " & ex.Message, False, "", False, False)
                    End Try

                End With
            Next

            Forma5.ShowDialog()

            ' Logs out only after the Form5 dialog has closed.
            Wylogowanie(Nothing, False)

        End If

        JK_Powiedz(False)

    End Sub


    Private Sub Button_Porownaj_z_ZD_Click(sender As Object, e As EventArgs) Handles Button_Porownaj_z_ZD.Click
        ' Opens Form6 read-only: its editing and confirmation buttons are disabled, and the abort
        ' button is relabelled as the way to close it.
        Dim frm6 = New Form6
        frm6.CheckBox_Kasowanie.Enabled = False
        frm6.CheckBox_Dodawanie.Enabled = False
        frm6.Tylko_Podglad = True
        frm6.Button_OK.Enabled = False
        frm6.Button_Zamknij.Enabled = False
        frm6.Button_Przerwij_Import.Text = "Zamknij okno"
        ' The supplier-only filter is on only when the stored registry value trims and uppercases
        ' to "TAK".
        frm6.Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = (JK_Rejestry.Rejestr_Odczytaj("Czy pokazywać dokumenty ZD tylko kontrahenta z pliku", False)).ToString.Trim.ToUpper = "TAK"

        ' Only the "use !NIEOKREŚLONY!" message forces "BRAK" here; the "will be created" message
        ' still passes the file's NIP.
        If Label6.Text = "Brak kontrahenta w Optimie, użyję: !NIEOKREŚLONY!" Then
            frm6.pom_Numer_NIP = "BRAK"
            frm6.pom_Numer_NIP_kraj = ""
        Else
            If JK_Dokument.Naglowek.Podmiot.Nip.Trim <> "" Then
                If JK_NIP.JK_NIP_oddaj_Kraj(JK_Dokument.Naglowek.Podmiot.Nip).Trim <> "" Then
                    ' Every occurrence of the prefix returned by JK_NIP_oddaj_Kraj is removed from
                    ' the NIP, e.g. if it returns "PL" for "PL1234567890", the number becomes
                    ' "1234567890" and the country "PL".
                    frm6.pom_Numer_NIP = JK_Dokument.Naglowek.Podmiot.Nip.Replace(JK_NIP.JK_NIP_oddaj_Kraj(JK_Dokument.Naglowek.Podmiot.Nip), "")
                    frm6.pom_Numer_NIP_kraj = JK_NIP.JK_NIP_oddaj_Kraj(JK_Dokument.Naglowek.Podmiot.Nip)
                Else
                    frm6.pom_Numer_NIP = JK_Dokument.Naglowek.Podmiot.Nip.Trim
                    frm6.pom_Numer_NIP_kraj = ""
                End If
            Else
                frm6.pom_Numer_NIP = "BRAK"
                frm6.pom_Numer_NIP_kraj = ""
            End If
        End If

        ' Form6 receives the document object itself and is shown modally with this form as owner.
        frm6.pom_Dokument = JK_Dokument
        frm6.ShowDialog(Me)

    End Sub

End Class
