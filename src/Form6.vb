' Lets the user pick one or more documents of type 309 from the CDN tables and compares their
' items with the lines of the document held in pom_Dokument. The caller sets the public inputs
' (NIP, country code, pom_Dokument, mode and preview flags) before showing the form. Load fills
' the document grid through Wczytaj_Dane. Wczytaj_Dane_Pozycji then fills the item grid, either at
' once in single-supplier mode or on each later selection change, and writes XML quantities,
' prices and price differences into matching rows. On OK the chosen document IDs and numbers and
' the two option checkboxes are copied into public fields; Cancel and Abort leave those fields as
' they were.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_Form_Status
Public Class Form6

    ''' <summary>
    ''' True until Form6_Load finishes. Binding the grid and clearing its selection raise
    ''' SelectionChanged, and this flag keeps DGV_DOK_SelectionChanged from reloading items during
    ''' that time.
    ''' </summary>
    Dim _load As Boolean = True
    ''' <summary>
    ''' The value "BRAK" is a sentinel: Load then turns off single-supplier mode, and Wczytaj_Dane
    ''' lists documents of every contractor without the NIP filter.
    ''' </summary>
    Public pom_Numer_NIP As String = ""
    Public pom_Numer_NIP_kraj As String = ""
    ''' <summary>
    ''' Source of the lines compared in Wczytaj_Dane_Pozycji; it is read whenever items are loaded,
    ''' so the caller must assign it before the form is shown.
    ''' </summary>
    Public pom_Dokument As JK_Module_XML2OPT_PZ._Dokument
    ''' <summary>
    ''' Output of OK: comma-separated TrN_TrNID values. It keeps its previous value (initially "-1")
    ''' if the dialog closes any other way.
    ''' </summary>
    Public Wybrane_ZD_TrnID As String = "-1"
    Public Wybrane_ZD_NumerPelny As String = ""

    ''' <summary>
    ''' When True the code never enables OK, because every path that sets Button_OK.Enabled yields
    ''' False.
    ''' </summary>
    Public Tylko_Podglad As Boolean = False

    ''' <summary>
    ''' Outputs copied from CheckBox_Kasowanie and CheckBox_Dodawanie only when OK is pressed.
    ''' </summary>
    Public Czy_kasowac_brakujace_pozycje As Boolean = False
    Public Czy_dodawac_nadmiarowe_pozycje As Boolean = False
    ''' <summary>
    ''' Input mode: True lists all documents of the given supplier with the list panel collapsed and
    ''' loads all their items; False lets the user tick or select documents.
    ''' </summary>
    Public Czy_Pokazac_Dokumenty_Jedenego_Dostawcy As Boolean = False
    Private Sub Form6_Load(sender As Object, e As EventArgs) Handles Me.Load
        SS_Dolny.Visible = False
        SS_Gorny.Visible = True
        DGV_DOK.AutoGenerateColumns = False
        DGV_DOK.DataSource = Nothing
        ' A "BRAK" NIP cannot filter by supplier, so single-supplier mode is forced off before
        ' anything is loaded.
        If pom_Numer_NIP = "BRAK" Then Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = False
        ' The list panel is hidden in single-supplier mode because OK takes every listed row
        ' regardless of checks.
        If Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = True Then
            SplitContainer1.Panel1Collapsed = True
        End If
        Wczytaj_Dane()
        DGV_DOK.ClearSelection()
        ' In pick mode OK stays disabled until a selection loads items; in single-supplier mode
        ' Wczytaj_Dane_Pozycji has already set it.
        If Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = False Then Button_OK.Enabled = False


        Button_OK.Image = JK_Funkcje_Graficzne.JK_Polacz_Image(My.Resources.Resources.OK, 1, 1, 24, 32, My.Resources.Resources.OK, 8, 1, 28, 32, 32)

        _load = False
    End Sub


    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        ' Outputs are rebuilt from scratch, so the "-1" default is replaced even if nothing is
        ' chosen.
        Wybrane_ZD_TrnID = ""
        Wybrane_ZD_NumerPelny = ""

        For Each OT As DataGridViewRow In DGV_DOK.Rows
            ' In single-supplier mode every row counts; otherwise only rows whose checkbox cell is
            ' ticked. Values are joined with ", ": rows with IDs 15 and 22 give "15, 22".
            If Czy_Pokazac_Dokumenty_Jedenego_Dostawcy OrElse OT.Cells("DGV_DOK_Check").Value Then
                Wybrane_ZD_TrnID &= IIf(Not Wybrane_ZD_TrnID.Trim = "", ", ", "") & OT.Cells("DGV_DOK_ID").Value
                Wybrane_ZD_NumerPelny &= IIf(Not Wybrane_ZD_NumerPelny.Trim = "", ", ", "") & OT.Cells("DGV_DOK_Dokument").Value
            End If
        Next
        ' With nothing ticked, the first selected row becomes the only choice; if none is selected
        ' either, both outputs stay empty yet the dialog still returns OK.
        If Wybrane_ZD_TrnID.Trim = "" Then
            If DGV_DOK.SelectedRows.Count > 0 Then
                Wybrane_ZD_TrnID = DGV_DOK.SelectedRows(0).Cells("DGV_DOK_ID").Value
                Wybrane_ZD_NumerPelny = DGV_DOK.SelectedRows(0).Cells("DGV_DOK_Dokument").Value
            End If
        End If
        Czy_dodawac_nadmiarowe_pozycje = CheckBox_Dodawanie.Checked
        Czy_kasowac_brakujace_pozycje = CheckBox_Kasowanie.Checked

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>
    ''' Binds DGV_DOK to headers with Trn_Bufor = 0, type 309 and TrN_ZwroconoCalaIlosc at most 2,
    ''' newest first. It is public and reads the mode and NIP fields each time it runs.
    ''' </summary>
    Public Sub Wczytaj_Dane()
        DGV_DOK.AutoGenerateColumns = False
        If Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = True Then
            DGV_DOK.DataSource = Module_JK_Tabele.Tabela_Select("Knt_Kod AS Podmiot, TrN_TrNID, TrN_NumerPelny, TrN_DataDok", "CDN.TraNag INNER JOIN CDN.Kontrahenci ON CDN.TraNag.TrN_PodID = CDN.Kontrahenci.Knt_KntId",
                                                                "Trn_Bufor = 0 and Trn_TypDokumentu = 309 and TrN_ZwroconoCalaIlosc <= 2 and Knt_Nip = '" & Tekst_SQL(pom_Numer_NIP) & "' and  Knt_NipKraj = '" & Tekst_SQL(pom_Numer_NIP_kraj) & "' ",
                                                                "TrN_DataDok desc", False, 0)
            ' Single-supplier mode has no selection step, so items of all listed documents are
            ' loaded straight away.
            Wczytaj_Dane_Pozycji()
        Else
            ' Same supplier-filtered query as above, but items are not loaded here; they come from
            ' the selection handler.
            If pom_Numer_NIP <> "BRAK" And Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = False Then
                DGV_DOK.DataSource = Module_JK_Tabele.Tabela_Select("Knt_Kod AS Podmiot, TrN_TrNID, TrN_NumerPelny, TrN_DataDok", "CDN.TraNag INNER JOIN CDN.Kontrahenci ON CDN.TraNag.TrN_PodID = CDN.Kontrahenci.Knt_KntId",
                                                                    "Trn_Bufor = 0 and Trn_TypDokumentu = 309 and TrN_ZwroconoCalaIlosc <= 2 and Knt_Nip = '" & Tekst_SQL(pom_Numer_NIP) & "' and  Knt_NipKraj = '" & Tekst_SQL(pom_Numer_NIP_kraj) & "' ",
                                                                    "TrN_DataDok desc", False, 0)
            Else
                ' Reached for the "BRAK" NIP: documents of all contractors are listed.
                DGV_DOK.DataSource = Module_JK_Tabele.Tabela_Select("Knt_Kod AS Podmiot, TrN_TrNID, TrN_NumerPelny, TrN_DataDok", "CDN.TraNag INNER JOIN CDN.Kontrahenci ON CDN.TraNag.TrN_PodID = CDN.Kontrahenci.Knt_KntId",
                                                                    "Trn_Bufor = 0 and Trn_TypDokumentu = 309 and TrN_ZwroconoCalaIlosc <= 2 ",
                                                                    "TrN_DataDok desc", False, 0)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Fills DGV_Elem with items, decides whether OK is enabled, and overlays pom_Dokument.Pozycje
    ''' on matching rows by testing every XML line against every grid row.
    ''' </summary>
    Private Sub Wczytaj_Dane_Pozycji()
        DGV_Elem.DataSource = Nothing
        DGV_Elem.AutoGenerateColumns = False
        If Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = True AndAlso DGV_DOK.Rows.Count > 0 Then
            ' Filters by supplier rather than by a chosen document, so items of every listed
            ' document appear together, in no set order.
            DGV_Elem.DataSource = Module_JK_Tabele.Tabela_Select(" Tre_TrnID, Trn_NumerPelny , " & " TraElem.*", "CDN.TraNag INNER JOIN CDN.TraElem ON CDN.TraNag.TrN_TrNID = CDN.TraElem.TrE_TrNId INNER JOIN CDN.Kontrahenci ON CDN.TraNag.TrN_PodID = CDN.Kontrahenci.Knt_KntId",
                                                                 "Trn_Bufor = 0 and Trn_TypDokumentu = 309 and TrN_ZwroconoCalaIlosc <= 2 and Knt_Nip = '" & Tekst_SQL(pom_Numer_NIP) & "' and  Knt_NipKraj = '" & Tekst_SQL(pom_Numer_NIP_kraj) & "' ",
                                                                 "", False, 0)

            Button_OK.Enabled = Not Tylko_Podglad
        ElseIf Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = False AndAlso DGV_DOK.SelectedRows.Count > 0 Then
            ' Only the first selected header is used; its ID is concatenated unquoted as a number.
            DGV_Elem.DataSource = Module_JK_Tabele.Tabela_Select("*", "cdn.traelem", "Tre_TrnID = " & DGV_DOK.SelectedRows(0).Cells("DGV_DOK_ID").Value, "", False, 0)
            Button_OK.Enabled = Not Tylko_Podglad
        Else
            ' No items to show: the grid stays unbound, the loops below find no rows, and OK is
            ' disabled.
            Button_OK.Enabled = False
        End If

        For Each TE As JK_Module_XML2OPT_PZ.InvoiceLine In pom_Dokument.Pozycje
            For Each REW As DataGridViewRow In DGV_Elem.Rows

                ' Key priority: EAN if the line has one, else product code, else catalogue number.
                ' A line with an EAN is matched only by EAN even when its code would match. A row
                ' hit by several lines keeps the values of the last one.
                If Not IsNothing(TE.EAN) AndAlso Not TE.EAN.Trim = "" Then
                    If REW.Cells("DGV_Elem_EAN").Value = TE.EAN Then

                        REW.Cells("DGV_Elem_IloscJM").Value = TE.Ilosc
                        REW.Cells("DGV_Elem_Cena_XML").Value = TE.Cena
                        ' The smaller price is taken relative to the larger, so the result is
                        ' never negative: XML 90 against document 100 gives 100 - 90.00 = 10; XML
                        ' 110 against 100 gives 100 - 90.91 = 9.09. A zero XML price against a
                        ' positive document price gives 100.
                        If TE.Cena < REW.Cells("DGV_Elem_Cena_ZD").Value Then
                            REW.Cells("DGV_Elem_Roznica_Cen").Value = Math.Abs(Math.Round(100 - Math.Round(TE.Cena * 100 / REW.Cells("DGV_Elem_Cena_ZD").Value, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero))
                        Else
                            REW.Cells("DGV_Elem_Roznica_Cen").Value = Math.Abs(Math.Round(100 - Math.Round(REW.Cells("DGV_Elem_Cena_ZD").Value * 100 / TE.Cena, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero))
                        End If
                        REW.Cells("DGV_Elem_Pozycja_XML").Value = TE.LP

                        ' Empty quantities count as zero. Dots become commas before CDbl, which
                        ' relies on a culture with a comma decimal separator, so "2.5" is read as
                        ' 2.5.
                        Dim tmpilosc As String = REW.Cells("DGV_Elem_IloscJM").Value & ""
                        If tmpilosc.Trim = "" Then tmpilosc = "0"
                        Dim tmpilosc_zd As String = REW.Cells("DGV_Elem_IloscZD").Value & ""
                        If tmpilosc_zd.Trim = "" Then tmpilosc_zd = "0"
                        ' A quantity differing from DGV_Elem_IloscZD is painted red whether or not
                        ' the cell is selected.
                        If CDbl(tmpilosc.Replace(".", ",")) <> CDbl(tmpilosc_zd.Replace(".", ",")) Then
                            REW.Cells("DGV_Elem_IloscJM").Style.BackColor = Color.Red
                            REW.Cells("DGV_Elem_IloscJM").Style.SelectionBackColor = Color.Red
                            REW.Cells("DGV_Elem_IloscJM").Style.ApplyStyle(REW.Cells("DGV_Elem_IloscJM").Style)
                        End If

                    End If
                ElseIf Not IsNothing(TE.KodTowaru) AndAlso Not TE.KodTowaru.Trim = "" Then
                    ' The row matches if its TwrKod equals either the line's product code or its
                    ' Mapowania_Wartosc_OPT value.
                    If REW.Cells("DGV_Elem_TwrKod").Value = TE.KodTowaru Or REW.Cells("DGV_Elem_TwrKod").Value = TE.Mapowania_Wartosc_OPT Then

                        REW.Cells("DGV_Elem_IloscJM").Value = TE.Ilosc
                        REW.Cells("DGV_Elem_Cena_XML").Value = TE.Cena
                        If TE.Cena < REW.Cells("DGV_Elem_Cena_ZD").Value Then
                            REW.Cells("DGV_Elem_Roznica_Cen").Value = Math.Abs(Math.Round(100 - Math.Round(TE.Cena * 100 / REW.Cells("DGV_Elem_Cena_ZD").Value, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero))
                        Else
                            REW.Cells("DGV_Elem_Roznica_Cen").Value = Math.Abs(Math.Round(100 - Math.Round(REW.Cells("DGV_Elem_Cena_ZD").Value * 100 / TE.Cena, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero))
                        End If
                        REW.Cells("DGV_Elem_Pozycja_XML").Value = TE.LP

                        Dim tmpilosc As String = REW.Cells("DGV_Elem_IloscJM").Value & ""
                        If tmpilosc.Trim = "" Then tmpilosc = "0"
                        Dim tmpilosc_zd As String = REW.Cells("DGV_Elem_IloscZD").Value & ""
                        If tmpilosc_zd.Trim = "" Then tmpilosc_zd = "0"
                        If CDbl(tmpilosc.Replace(".", ",")) <> CDbl(tmpilosc_zd.Replace(".", ",")) Then
                            REW.Cells("DGV_Elem_IloscJM").Style.BackColor = Color.Red
                            REW.Cells("DGV_Elem_IloscJM").Style.SelectionBackColor = Color.Red
                            REW.Cells("DGV_Elem_IloscJM").Style.ApplyStyle(REW.Cells("DGV_Elem_IloscJM").Style)
                        End If
                    End If
                ElseIf Not IsNothing(TE.NrKatalogowy) AndAlso Not TE.NrKatalogowy.Trim = "" Then
                    ' Same updates as the EAN branch, keyed by catalogue number.
                    If REW.Cells("DGV_Elem_NrKat").Value = TE.NrKatalogowy Then

                        REW.Cells("DGV_Elem_IloscJM").Value = TE.Ilosc
                        REW.Cells("DGV_Elem_Cena_XML").Value = TE.Cena
                        If TE.Cena < REW.Cells("DGV_Elem_Cena_ZD").Value Then
                            REW.Cells("DGV_Elem_Roznica_Cen").Value = Math.Abs(Math.Round(100 - Math.Round(TE.Cena * 100 / REW.Cells("DGV_Elem_Cena_ZD").Value, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero))
                        Else
                            REW.Cells("DGV_Elem_Roznica_Cen").Value = Math.Abs(Math.Round(100 - Math.Round(REW.Cells("DGV_Elem_Cena_ZD").Value * 100 / TE.Cena, 2, MidpointRounding.AwayFromZero), 2, MidpointRounding.AwayFromZero))
                        End If
                        REW.Cells("DGV_Elem_Pozycja_XML").Value = TE.LP

                        Dim tmpilosc As String = REW.Cells("DGV_Elem_IloscJM").Value & ""
                        If tmpilosc.Trim = "" Then tmpilosc = "0"
                        Dim tmpilosc_zd As String = REW.Cells("DGV_Elem_IloscZD").Value & ""
                        If tmpilosc_zd.Trim = "" Then tmpilosc_zd = "0"
                        If CDbl(tmpilosc.Replace(".", ",")) <> CDbl(tmpilosc_zd.Replace(".", ",")) Then
                            REW.Cells("DGV_Elem_IloscJM").Style.BackColor = Color.Red
                            REW.Cells("DGV_Elem_IloscJM").Style.SelectionBackColor = Color.Red
                            REW.Cells("DGV_Elem_IloscJM").Style.ApplyStyle(REW.Cells("DGV_Elem_IloscJM").Style)
                        End If
                    End If
                Else
                    ' Reached when the line carries none of the three keys; nothing is written to
                    ' the row for it.
                    Module_JK_Funkcje.oo()

                End If

                ' Runs for every row on each pass, matched or not, so any row still holding a
                ' nonzero difference from an earlier match is coloured.
                If REW.Cells("DGV_Elem_Roznica_Cen").Value <> 0 Then
                    With REW.Cells("DGV_Elem_Roznica_Cen").Style
                        .BackColor = Color.OrangeRed
                        .SelectionBackColor = Color.OrangeRed
                        .ApplyStyle(REW.Cells("DGV_Elem_Roznica_Cen").Style)
                    End With
                End If
            Next
        Next
        DGV_Elem.ClearSelection()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so the value can sit inside a SQL string literal: ab'c becomes ab''c.
    ''' Appending "" turns Nothing into an empty string.
    ''' </summary>
    Private Function Tekst_SQL(ByVal Wartosc As String) As String
        Return Replace(Wartosc & "", "'", "''")
    End Function

    ''' <summary>
    ''' After Load, each new selection in pick mode reloads the items of the first selected document
    ''' and reruns the comparison.
    ''' </summary>
    Private Sub DGV_DOK_SelectionChanged(sender As Object, e As EventArgs) Handles DGV_DOK.SelectionChanged
        If _load = True Then Exit Sub
        Wczytaj_Dane_Pozycji()
    End Sub

    Private Sub Button_Przerwij_Import_Click(sender As Object, e As EventArgs) Handles Button_Przerwij_Import.Click
        ' Logs the interruption through the status module. Setting DialogResult to Abort closes a
        ' modal dialog, and the caller can tell this result apart from Cancel.
        Form_Status_Dodaj_Opis("#COperator przerwał import!", False, "", False, False)

        Me.DialogResult = Windows.Forms.DialogResult.Abort

    End Sub


End Class
