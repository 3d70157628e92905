' Fills the form from a parsed document: it looks up the contractor by NIP or code, lists every
' document position as a row of DGV_Pozycje, and tries to match each position to an item in the
' database. All items are read once into a DataTable, and each position filters a DataView over it
' using the "column=field" pairs read from a registry setting. Matched and unmatched positions are
' written back into the _Dokument object (STATUS, JM, mapping fields, grid row index) as well as
' into the grid. Positions left with the status "brak w OPT" can then be resolved through the
' mapping table in a second pass, which only works because the first pass sets that exact status
' string. Finally the grid layout is restored and the document totals are shown.
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    Public Sub Dekodowanie_Dokumentu(ByVal _Dokument As _Dokument _
                                    , ByVal _Wybrany_Format As Integer _
                                    , ByVal DGV_Pozycje_Visible As Boolean)


        ' The DoEvents call after each progress text lets the label repaint before the long work
        ' that follows.
        JK_Progres.Label.Text = "Dekodowanie danych kontrahenta..." : Application.DoEvents()

        'Ustalam kontrahenta
        Label_KNT_z_pliku.Text = _Dokument.Naglowek.Podmiot.Nazwa & " (" & _Dokument.Naglowek.Podmiot.Nip & ")"
        Label_Nr_z_pliku.Text = _Dokument.Naglowek.NumerObcy


        Dim Tbl_Temp As New DataTable
        ' NIP is preferred over the code. If both are Nothing or blank, Tbl_Temp stays the empty
        ' new DataTable, so the not-found branch below runs.
        If IsNothing(_Dokument.Naglowek.Podmiot.Nip) = False AndAlso _Dokument.Naglowek.Podmiot.Nip.Trim <> "" Then
            Tbl_Temp = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Knt_Nazwa1, Knt_Kod, Knt_KntID", "cdn.Kontrahenci", "Knt_Nip = '" & _Dokument.Naglowek.Podmiot.Nip.Replace("'", "''") & "'")
        ElseIf IsNothing(_Dokument.Naglowek.Podmiot.Akronim) = False AndAlso _Dokument.Naglowek.Podmiot.Akronim.Trim <> "" Then
            Tbl_Temp = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Knt_Nazwa1, Knt_Kod, Knt_KntID", "cdn.Kontrahenci", "Knt_Kod = '" & _Dokument.Naglowek.Podmiot.Akronim.Replace("'", "''") & "'")
        End If
        ' With no matching contractor, KntID is set to 1 in every case, and formats 56 and 57
        ' differ from the others only in the orange or red message shown.
        If Tbl_Temp.Rows.Count = 0 Then
            _Dokument.Naglowek.Podmiot.KntID = 1
            If _Wybrany_Format = 56 Or _Wybrany_Format = 57 Then
                Label6.BackColor = Color.FromArgb(255, 192, 128)
                Label6.Text = "Brak kontrahenta w Optimie, zostanie założony."
            Else
                Label6.BackColor = Color.Red
                Label6.Text = "Brak kontrahenta w Optimie, użyję: !NIEOKREŚLONY!"
            End If
        Else
            ' When several contractors share the NIP or code, the first returned row is used.
            _Dokument.Naglowek.Podmiot.KntID = Tbl_Temp.Rows(0)("Knt_KntID")
            Label6.Text = "[" & Tbl_Temp.Rows(0)("Knt_Kod") & "] " & Tbl_Temp.Rows(0)("Knt_Nazwa1")
            Label6.BackColor = Color.White
        End If

        ' Clearing first makes row indexes start at 0 and follow position order, which the second
        ' pass relies on when it indexes _Dokument.Pozycje by the grid row index.
        DGV_Pozycje.Rows.Clear()

        JK_Progres.Label.Text = "Wyświetlanie pozycji towarowych..." : Application.DoEvents()

        ' Auto-sizing is switched off and the grid hidden while rows are added, so it is not
        ' re-measured per row; both are restored after the mapping pass.
        DGV_Pozycje.Columns("DGV_Pozycje_Nazwa").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        DGV_Pozycje.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        DGV_Pozycje.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        DGV_Pozycje.Visible = False
        Dim DGV_Pozycje_ID As Integer


        ' The same group-type filter applies to the whole item table, so every lookup below only
        ' sees items in groups of this type.
        Dim Filtr_Temp As String = " (CDN.TwrGrupy.TwG_GIDTyp = - 16) "

        'pobieram listę 
        Dim Pola_Oszukania_Towaru As String() = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Pola do oszukania towaru w Optimie", False).ToString.Trim.Split(";"c)

        Dim Title_Temp As String

        'pobieram towary i tworzę DataView

        Dim Tbl1 As DataTable
        ' The outer joins give one row per EAN of an item, or a single row with null EAN fields
        ' when it has none, each with its group as "[code] name". The conversion factors are
        ' forced to 1 when the EAN's unit equals the item's base unit.
        Tbl1 = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Twr_Flaga, Twr_Stawka, Twr_Nazwa, Twr_KodDostawcy, Twr_NumerKat" _
                                                               & ", Twr_Kod, Twr_TwGGIDNumer, '[' + CDN.TwrGrupy.TwG_Kod + '] ' + CDN.TwrGrupy.TwG_Nazwa as nazwa, Twr_EAN" _
                                                               & ", Twr_JM, TwE_EAN, TwE_JM" _
                                                               & ", case when Twr_JM = Twe_JM then 1 else CDN.TwrJMZ.TwJZ_JMPrzelicznikL end as TwJZ_JMPrzelicznikL" _
                                                               & ", case when Twr_JM = Twe_JM then 1 else CDN.TwrJMZ.TwJZ_JMPrzelicznikM end as TwJZ_JMPrzelicznikM " _
                                                               & " ", "CDN.TwrJMZ RIGHT OUTER JOIN" _
                                                               & " CDN.TwrEan ON CDN.TwrJMZ.TwJZ_JM = CDN.TwrEan.TwE_JM AND CDN.TwrJMZ.TwJZ_TwrId = CDN.TwrEan.TwE_TwrId RIGHT OUTER JOIN" _
                                                               & " CDN.Towary INNER JOIN" _
                                                               & " CDN.TwrGrupy ON CDN.Towary.Twr_TwGGIDNumer = CDN.TwrGrupy.TwG_GIDNumer ON CDN.TwrEan.TwE_TwrId = CDN.Towary.Twr_TwrId" _
                                                               , Filtr_Temp
                                                               )
        ' The view is reused for every position, and only its RowFilter changes, so the item table
        ' is queried from the database once.
        Dim DV_Temp As New DataView(Tbl1)


        Dim Idg As Integer
        ' An empty Pozycje array skips the loop and leaves the grid empty.
        For Idg = 0 To _Dokument.Pozycje.Length - 1
            ' Integer and real division are equal only for multiples of 10: for Idg = 20, 20/10 =
            ' 2.0 equals 20\10 = 2, while for 23 the values are 2.3 and 2. So the UI is pumped on
            ' rows 0, 10, 20 and so on.
            If Idg / 10 = Idg \ 10 Then
                Application.DoEvents()
            End If


            ' Rows.Add returns the new row's index, which is stored in the position so other code
            ' can find the position's grid row.
            DGV_Pozycje_ID = DGV_Pozycje.Rows.Add(1)
            _Dokument.Pozycje(Idg).Mapowania_DGV_RowID = DGV_Pozycje_ID
            'kod
            DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Kod").Value = _Dokument.Pozycje(Idg).KodTowaru & vbCr _
                                                                            & _Dokument.Pozycje(Idg).EAN & vbCr _
                                                                            & _Dokument.Pozycje(Idg).NrKatalogowy & vbCr _
                                                                            & _Dokument.Pozycje(Idg).Kod_u_Dostawcy
            ' Appending "" turns Nothing into an empty string. When the supplier code is blank,
            ' the file's item code is shown instead.
            DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_KodUDostawcy").Value = IIf((_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim <> "", _Dokument.Pozycje(Idg).Kod_u_Dostawcy & "", _Dokument.Pozycje(Idg).KodTowaru & "")


            'ilość i cena
            DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_IloscCena").Value = _Dokument.Pozycje(Idg).Ilosc & vbCr & _Dokument.Pozycje(Idg).Cena
            ' The Tag keeps the price alone, because the cell's value joins quantity and price
            ' with a carriage return.
            DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_IloscCena").Tag = _Dokument.Pozycje(Idg).Cena & ""


            'vat
            If _Dokument.Pozycje(Idg).StawkaVAT & "" = 0 And _Dokument.Pozycje(Idg).FlagaVAT & "" = 1 Then
                ' A zero VAT rate with flag 1 is shown as "zw", with flag 4 as "np", and anything
                ' else as the rate itself. If a match is found, this is overwritten from the
                ' item's own data.
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_VAT").Value = "zw"
            ElseIf _Dokument.Pozycje(Idg).StawkaVAT & "" = 0 And _Dokument.Pozycje(Idg).FlagaVAT & "" = 4 Then
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_VAT").Value = "np"
            Else
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_VAT").Value = _Dokument.Pozycje(Idg).StawkaVAT & ""
            End If


            'JM
            DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_JM").Value = _Dokument.Pozycje(Idg).JM & _Dokument.Pozycje(Idg).Przelicznik
            'Nazwa
            DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Nazwa").Value = _Dokument.Pozycje(Idg).Nazwa

            'filtr
            Dim filtr As String
            ' The filter starts as the always-false "1=0" and each pair adds an "or" clause. If
            ' the registry list has no recognised pairs, the filter matches nothing and the
            ' position ends up unmatched.
            filtr = "1=0"
            Title_Temp = ""
            ' Title_Temp collects a readable list of the criteria used, shown only in the
            ' duplicate-match message.
            For Each p_l In Pola_Oszukania_Towaru
                Dim p_l_p As String
                ' Spaces are removed and case is ignored, so the entry " twr_kod = KodTowaru "
                ' becomes "TWR_KOD=KODTOWARU" and matches the first Case.
                p_l_p = p_l.Replace(" ", "").Trim.ToUpper
                Select Case p_l_p
                    Case "Twr_Kod=KodTowaru".ToUpper
                        ' Each clause carries "and 1=1" or "and 1=0" depending on whether the file
                        ' value is blank. For KodTowaru "ABC" this gives "(Twr_Kod = 'ABC' and
                        ' 1=1)", while a blank code gives "(Twr_Kod = '' and 1=0)", so empty file
                        ' values never match items with empty columns.
                        filtr = filtr & " or (Twr_Kod = '" & (_Dokument.Pozycje(Idg).KodTowaru & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).KodTowaru & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_Kod = KodTowaru (" & (_Dokument.Pozycje(Idg).KodTowaru & "").Trim & ")"
                    Case "Twr_Kod=NrKatalogowy".ToUpper
                        filtr = filtr & " or (Twr_Kod = '" & (_Dokument.Pozycje(Idg).NrKatalogowy & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).NrKatalogowy & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_Kod = NrKatalogowy (" & (_Dokument.Pozycje(Idg).NrKatalogowy & "").Trim & ")"

                    Case "Twr_NumerKat=NrKatalogowy".ToUpper
                        filtr = filtr & " or (Twr_NumerKat = '" & (_Dokument.Pozycje(Idg).NrKatalogowy & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).NrKatalogowy & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_NumerKat = NrKatalogowy (" & (_Dokument.Pozycje(Idg).NrKatalogowy & "").Trim & ")"

                    Case "Twr_Ean=EAN".ToUpper
                        filtr = filtr & " or (Twr_Ean = '" & (_Dokument.Pozycje(Idg).EAN & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).EAN & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_Ean = EAN (" & (_Dokument.Pozycje(Idg).EAN & "").Trim & ")"

                    Case "Twe_Ean=EAN".ToUpper
                        filtr = filtr & " or (Twe_Ean = '" & (_Dokument.Pozycje(Idg).EAN & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).EAN & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twe_Ean = EAN (" & (_Dokument.Pozycje(Idg).EAN & "").Trim & ")"
                    Case "Twr_Kod=EAN".ToUpper
                        filtr = filtr & " or (Twr_Kod = '" & (_Dokument.Pozycje(Idg).EAN & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).EAN & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_Kod = EAN (" & (_Dokument.Pozycje(Idg).EAN & "").Trim & ")"

                    Case "Twr_KodDostawcy=Kod_u_Dostawcy".ToUpper
                        filtr = filtr & " or (Twr_KodDostawcy = '" & (_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_KodDostawcy = Kod_u_Dostawcy (" & (_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim & ")"
                    Case "Twr_Kod=Kod_u_Dostawcy".ToUpper
                        filtr = filtr & " or (Twr_Kod = '" & (_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_Kod = Kod_u_Dostawcy (" & (_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim & ")"
                    Case "Twr_NumerKat=Kod_u_Dostawcy".ToUpper
                        filtr = filtr & " or (Twr_NumerKat = '" & (_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_NumerKat = Kod_u_Dostawcy (" & (_Dokument.Pozycje(Idg).Kod_u_Dostawcy & "").Trim & ")"

                    Case "Twr_KodDostawcy=KodTowaru".ToUpper
                        filtr = filtr & " or (Twr_KodDostawcy = '" & (_Dokument.Pozycje(Idg).KodTowaru & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).KodTowaru & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_KodDostawcy = KodTowaru (" & (_Dokument.Pozycje(Idg).KodTowaru & "").Trim & ")"

                    Case "Twr_Nazwa=Nazwa".ToUpper
                        filtr = filtr & " or (Twr_Nazwa = '" & (_Dokument.Pozycje(Idg).Nazwa & "").Trim.Replace("'", "''") & "' and " & IIf((_Dokument.Pozycje(Idg).Nazwa & "").Trim <> "", "1=1", "1=0") & ") "
                        Title_Temp = Title_Temp & vbCrLf & "Twr_Nazwa = Nazwa (" & (_Dokument.Pozycje(Idg).Nazwa & "").Trim.Replace("'", "''") & ")"


                    ' Entries that match none of the pairs add nothing to the filter or the title.
                    Case Else
                        JK_Bibliotekax_4.Module_JK_Funkcje.oo()
                End Select
            Next
            ' The final filter text is written to the debug status log so lookups can be checked.
            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis_Debug("filtr odszukiwania towarów: " & filtr)

            ' operacje z sprawdzaniem ile takich samych
            DV_Temp.RowFilter = filtr
            JK_Bibliotekax_4.Module_JK_Funkcje.oo()

            ' The status text "brak w OPT" is the marker that the mapping pass looks for, and
            ' group tag 0 goes with the main group label.
            If DV_Temp.Count = 0 Then
                _Dokument.Pozycje(Idg).STATUS = "brak w OPT"
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Status").Value = _Dokument.Pozycje(Idg).STATUS
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Status").Style.BackColor = Color.Red
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Status").Style.SelectionBackColor = Color.Red

                ' Unmatched rows get the main group label and tag 0 and keep the file's VAT and
                ' unit, all left uncoloured apart from the red status.
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Grupa").Value = "[Grupa Główna] Nadrzędna Grupa Główna"
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Grupa").Tag = 0
            Else
                ' The code list may repeat one code, because an item with several EAN rows appears
                ' once per row in the view. The first row of the view, in table order, is used.
                If DV_Temp.Count > 1 Then
                    Dim kod_temp As String = ""
                    For Each drv As DataRowView In DV_Temp
                        kod_temp = kod_temp & drv("Twr_Kod") & ", "
                    Next
                    JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(, , , "||Znalazłem więcej niż jeden pasujący towar!|Użyję towaru odszukanego jako pierwszy!|Sprawdź poprawność odszukania towaru!||" & Title_Temp & "||Zdublowane dane znalezione w kartotekach (kod towaru):|" & kod_temp)
                End If
                ' For a direct match the status holds the matched item code, so it no longer
                ' equals "brak w OPT" and the mapping pass skips this row.
                _Dokument.Pozycje(Idg).STATUS = DV_Temp(0)("TWR_Kod") & ""
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Status").Value = _Dokument.Pozycje(Idg).STATUS


                _Dokument.Pozycje(Idg).Mapowania_Wartosc_OPT = DV_Temp(0)("TWR_Kod") & ""
                ' If() substitutes an empty string when the file's item code is Nothing.
                _Dokument.Pozycje(Idg).Mapowania_Wartosc_Plik = If(_Dokument.Pozycje(Idg).KodTowaru, "")


                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Status").Style.BackColor = Color.LightGreen
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Status").Style.SelectionBackColor = Color.LightGreen
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Grupa").Style.BackColor = Color.LightGreen
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Grupa").Style.SelectionBackColor = Color.LightGreen

                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Grupa").Value = DV_Temp(0)("nazwa") & ""
                ' The group cell's Tag carries the group number of the matched item. The
                ' position's own Grupa fields are not written in this pass.
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Grupa").Tag = DV_Temp(0)("Twr_TwGGIDNumer") & ""

                'podstawiam jm-tkę z rejestru
                Dim EAN_Temp As String()
                ' The code cell was built as KodTowaru, EAN, NrKatalogowy and supplier code joined
                ' by carriage returns, so index 1 is the file's EAN.
                EAN_Temp = DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCr)
                ' An empty file EAN, or one equal to the item's main EAN, means the base unit at
                ' 1/1. Otherwise the EAN is looked up among the EANs of the matched item.
                If EAN_Temp(1).Trim = "" Or EAN_Temp(1).Trim = DV_Temp(0)("Twr_EAN") & "" Then
                    DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_JM").Value = DV_Temp(0)("Twr_JM") & " (1/1)"
                    _Dokument.Pozycje(Idg).JM = DV_Temp(0)("Twr_JM") & ""
                    DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_JM").Style.BackColor = Color.LightGreen
                    DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_JM").Style.SelectionBackColor = Color.LightGreen
                Else
                    ' The whole item table is searched, not the filtered view, because the view
                    ' only holds rows that met the lookup filter. The search is limited to the
                    ' matched item's code.
                    Dim rowstemp As DataRow() = Tbl1.Select("TwE_EAN ='" & EAN_Temp(1).Trim.Replace("'", "''") & "' AND Twr_Kod ='" & (DV_Temp(0)("Twr_Kod") & "").Replace("'", "''") & "'")
                    ' If the matched item has no such EAN, the JM cell keeps the file's unit and
                    ' stays uncoloured.
                    If rowstemp.Length > 0 Then
                        ' The unit is shown with its conversion factors, e.g. TwE_JM "OPK" with
                        ' factors 12 and 1 shows "OPK (12/1)", and the position's JM is replaced
                        ' by that unit.
                        DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_JM").Value = rowstemp(0)("TwE_JM") & " (" & rowstemp(0)("TwJZ_JMPrzelicznikL") & "/" & rowstemp(0)("TwJZ_JMPrzelicznikM") & ")"
                        _Dokument.Pozycje(Idg).JM = rowstemp(0)("TwE_JM") & ""
                        DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_JM").Style.BackColor = Color.LawnGreen
                        DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_JM").Style.SelectionBackColor = Color.LawnGreen
                    End If

                End If

                ' For a matched item, the VAT cell is overwritten from the item's own rate and
                ' flag using the same "zw" and "np" rules as for the file's values.
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_VAT").Style.BackColor = Color.LightGreen
                DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_VAT").Style.SelectionBackColor = Color.LightGreen
                'podstawiam vat-tkę z rejestru
                If DV_Temp(0)("Twr_Stawka") = 0 And DV_Temp(0)("Twr_Flaga") = 1 Then
                    DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_VAT").Value = "zw"
                ElseIf DV_Temp(0)("Twr_Stawka") = 0 And DV_Temp(0)("Twr_Flaga") = 4 Then
                    DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_VAT").Value = "np"
                Else
                    DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_VAT").Value = DV_Temp(0)("Twr_Stawka")
                End If


            End If
            ' The hidden ID cell keeps the position index, so a grid row can be traced back to
            ' _Dokument.Pozycje.
            DGV_Pozycje.Rows(DGV_Pozycje_ID).Cells("DGV_Pozycje_ID").Value = Idg

            If Idg / 10 = Idg \ 10 Then
                My.Application.DoEvents()
            End If

        Next Idg

        JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

        '[[[     POZYCJE Z MAPOWANIAMI JEDNOSTEK MIARY

        JK_Progres.Label.Text = "Ustalanie mapowań jednostek miary..." : Application.DoEvents()



        ' The mapping pass only runs when this flag is set, and only positions still marked "brak
        ' w OPT" after the direct lookup are tried.
        If Czy_umozliwic_mapowania_towarow = True Then

            Dim Tbl2 As DataTable
            ' Reads mapping rows of the selected format with type 1, each joined to the item whose
            ' code equals Wartosc2, together with its group, whole-unit and split-payment flags,
            ' and its EANs and unit conversions. Here the group name has CR LF between code and
            ' name.
            Tbl2 = JK_Bibliotekax_4.Module_JK_Tabele.Tabela_Select("Twr_Stawka, Twr_JMCalkowite, Twr_SplitPay,JK_XML2OPT_PZ_Mapowania_Wartosc1, JK_XML2OPT_PZ_Mapowania.JK_XML2OPT_PZ_Mapowania_Wartosc2, CDN.Towary.Twr_TwGGIDNumer, '[' + CDN.TwrGrupy.TwG_Kod + '] ' + char(13) + char(10) + CDN.TwrGrupy.TwG_Nazwa AS nazwa, CDN.Towary.Twr_JM, CDN.TwrJMZ.TwJZ_JM, CDN.TwrJMZ.TwJZ_JMPrzelicznikL, CDN.TwrJMZ.TwJZ_JMPrzelicznikM, CDN.TwrEan.TwE_EAN, CDN.TwrEan.TwE_JM, CDN.Towary.Twr_EAN" _
                                                , "CDN.TwrJMZ INNER JOIN CDN.TwrEan ON CDN.TwrJMZ.TwJZ_JM = CDN.TwrEan.TwE_JM RIGHT OUTER JOIN JK_XML2OPT_PZ_Mapowania INNER JOIN CDN.Towary ON JK_XML2OPT_PZ_Mapowania.JK_XML2OPT_PZ_Mapowania_Wartosc2 = CDN.Towary.Twr_Kod INNER JOIN CDN.TwrGrupy ON CDN.Towary.Twr_TwGGIDNumer = CDN.TwrGrupy.TwG_GIDNumer ON CDN.TwrEan.TwE_TwrID = CDN.Towary.Twr_TwrId AND CDN.TwrJMZ.TwJZ_TwrID = CDN.Towary.Twr_TwrId" _
                                                , "(JK_XML2OPT_PZ_Mapowania_Format = " & _Wybrany_Format & ") AND (JK_XML2OPT_PZ_Mapowania_Typ = " & 1 & ")"
                                                )
            Dim Tbl2_RowFilter As New DataView(Tbl2)

            ' Grid rows are walked by index and the same index is used for Pozycje, which holds
            ' because the grid was cleared and filled with one row per position in order.
            For Idg = 0 To DGV_Pozycje.Rows.Count - 1
                If _Dokument.Pozycje(Idg).STATUS = "brak w OPT" Then
                    Dim EAN_Temp As String()
                    EAN_Temp = DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCr)
                    ' The mapping key is compared with the first segment of the code cell, which
                    ' is the file's item code, even though the array is named EAN_Temp.
                    Tbl2_RowFilter.RowFilter = "(JK_XML2OPT_PZ_Mapowania_Wartosc1 = '" & EAN_Temp(0).Replace("'", "''") & "')"
                    If Tbl2_RowFilter.Count > 0 Then

                        ' Status and the OPT mapping value both become the mapped item code, and
                        ' the file-side mapping value is the file's item code.
                        _Dokument.Pozycje(Idg).STATUS = CStr(Tbl2_RowFilter(0)("JK_XML2OPT_PZ_Mapowania_Wartosc2"))
                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_Status").Value = _Dokument.Pozycje(Idg).STATUS

                        _Dokument.Pozycje(Idg).Mapowania_Wartosc_OPT = CStr(Tbl2_RowFilter(0)("JK_XML2OPT_PZ_Mapowania_Wartosc2"))
                        _Dokument.Pozycje(Idg).Mapowania_Wartosc_Plik = EAN_Temp(0)
                        _Dokument.Pozycje(Idg).Mapowania_DGV_RowID = Idg

                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_Status").Style.BackColor = Color.LightBlue
                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_Status").Style.SelectionBackColor = Color.LightBlue

                        ' STATUS_Mapowanie "1" and the light blue colour mark rows resolved
                        ' through the mapping table, as opposed to the light green direct matches.
                        _Dokument.Pozycje(Idg).STATUS_Mapowanie = "1"
                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_Status_Mapowanie").Value = _Dokument.Pozycje(Idg).STATUS_Mapowanie

                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_Grupa").Value = Tbl2_RowFilter(0)("nazwa")
                        ' Unlike the direct match, this pass also stores the group, whole-unit
                        ' flag, split-payment flag and VAT rate in the position itself.
                        _Dokument.Pozycje(Idg).Grupa = CStr(Tbl2_RowFilter(0)("nazwa"))
                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_Grupa").Tag = Tbl2_RowFilter(0)("Twr_TwGGIDNumer")
                        _Dokument.Pozycje(Idg).GrupaID = CInt(Tbl2_RowFilter(0)("Twr_TwGGIDNumer"))

                        ' The checkboxes are ticked only when the stored value is exactly 1.
                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_FormatCalkowity").Value = IIf(Tbl2_RowFilter(0)("Twr_JMCalkowite") = 1, True, False)
                        _Dokument.Pozycje(Idg).FormatCalkowity = CInt(Tbl2_RowFilter(0)("Twr_JMCalkowite"))
                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_MPP").Value = IIf(Tbl2_RowFilter(0)("Twr_SplitPay") = 1, True, False)
                        _Dokument.Pozycje(Idg).MPP = CInt(Tbl2_RowFilter(0)("Twr_SplitPay"))
                        DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_VAT").Value = Tbl2_RowFilter(0)("Twr_Stawka").ToString
                        _Dokument.Pozycje(Idg).StawkaVAT = CStr(Tbl2_RowFilter(0)("Twr_Stawka"))


                        Dim EAN_Temp2 As String()
                        EAN_Temp2 = DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_Kod").Value.ToString.Split(vbCr)
                        ' The same unit rule as in the first pass is applied, but against the
                        ' mapping query's rows, with blue for the base unit and dark slate blue
                        ' for an EAN-specific unit.
                        If EAN_Temp2(1).Trim = "" Or EAN_Temp2(1).Trim = Tbl2_RowFilter(0)("Twr_EAN") & "" Then
                            DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_JM").Value = Tbl2_RowFilter(0)("Twr_JM") & " (1/1)"
                            _Dokument.Pozycje(Idg).JM = CStr(Tbl2_RowFilter(0)("Twr_JM"))
                            DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_JM").Style.BackColor = Color.LightBlue
                            DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_JM").Style.SelectionBackColor = Color.LightBlue
                        Else
                            ' Limiting to the mapped code keeps EAN rows of other mapped items out
                            ' of the match.
                            Dim rowstemp2 As DataRow() = Tbl2.Select("TwE_EAN ='" & EAN_Temp2(1).Trim.Replace("'", "''") & "' AND JK_XML2OPT_PZ_Mapowania_Wartosc2 ='" & CStr(Tbl2_RowFilter(0)("JK_XML2OPT_PZ_Mapowania_Wartosc2")).Replace("'", "''") & "'")
                            If rowstemp2.Length > 0 Then
                                DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_JM").Value = rowstemp2(0)("TwE_JM") & " (" & rowstemp2(0)("TwJZ_JMPrzelicznikL") & "/" & rowstemp2(0)("TwJZ_JMPrzelicznikM") & ")"
                                _Dokument.Pozycje(Idg).JM = CStr(rowstemp2(0)("TwE_JM"))
                                DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_JM").Style.BackColor = Color.DarkSlateBlue
                                DGV_Pozycje.Rows(Idg).Cells("DGV_Pozycje_JM").Style.SelectionBackColor = Color.DarkSlateBlue
                            End If
                        End If
                    End If
                End If

                ' As in the first loop, the UI is pumped every tenth row.
                If Idg / 10 = Idg \ 10 Then
                    My.Application.DoEvents()
                End If
            Next
            JK_Bibliotekax_4.JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()

        End If
        '] END POZYCJE Z MAPOWANIAMI JEDNOSTEK MIARY

        DGV_Pozycje.Columns("DGV_Pozycje_Nazwa").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ' Auto-sizing is restored only after all rows are filled, and the fixed group width is set
        ' after it so auto-sizing does not override it.
        DGV_Pozycje.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
        DGV_Pozycje.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells
        DGV_Pozycje.Columns("DGV_Pozycje_Grupa").Width = 80
        ' The caller decides whether the grid is shown after decoding.
        DGV_Pozycje.Visible = DGV_Pozycje_Visible


        JK_Progres.Label.Text = "Podstawienie wartości razem z pliku..." : Application.DoEvents()


        ' The format groups thousands with a space and uses the current culture's decimal
        ' separator, so 1234.5 shows as 1 234 followed by the separator and 50.
        Label_Netto.Text = Format(_Dokument.Naglowek.RazemNetto, "### ##0.00")
        Label_VAT.Text = Format(_Dokument.Naglowek.RazemVAT, "### ##0.00")
        Label_Brutto.Text = Format(_Dokument.Naglowek.RazemBrutto, "### ##0.00")
    End Sub
End Class
