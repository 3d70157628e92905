' Builds a PZ warehouse document in the database from the supplier document already parsed into
' JK_Dokument and returns {document ID, document type}, or {-1, -1} when nothing is produced. With
' Czy_ZD set, the user picks a ZD in Form6. That ZD is aggregated into a PZ, whose elements may
' then be pruned, updated from file lines matched on Mapowania_Wartosc_OPT, and extended with
' missing lines. Otherwise a new document is created: its contractor comes from Label6's text,
' then come header dates, numbering and currency, and finally one element per file line, with the
' item code read from the DGV_Pozycje row at the same index. Both paths open a fresh session in
' the shared JK_OPT_Sesja field, save through it several times and report progress and errors
' through Form_Status_Dodaj_Opis.
Imports System.Xml
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.JK_NIP
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_FORMS
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    ''' <summary>
    ''' Returns an Object array {ID, TypDokumentu} of the saved document. The default {-1, -1} stays
    ''' when the ZD dialog is aborted, when the ZD is still in the buffer, or when an exception
    ''' reaches the outer Catch. Per-line exceptions are only logged, so a document can be saved and
    ''' returned with fewer or incomplete lines. If Czy_ZD is True and the dialog ends with anything
    ''' other than OK or Abort, the call falls through to the new-document path.
    ''' </summary>
    Function Dodaj_PZ(ByVal Czy_ZD As Boolean)
        ' This is read before the Try, so a failure while reading the registry escapes to the
        ' caller. It is True only when the stored setting, trimmed and upper-cased, equals
        ' "NAGŁÓWKA". It decides whether line currencies may override the header currency and
        ' which totals are compared at the end.
        Dim Od_Naglowka As Boolean = ((JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Dla pozycji walutowych używać waluty z ", False)).ToString.Trim.ToUpper = "Nagłówka".ToUpper)

        Dodaj_PZ = {-1, -1}

        ' Lets the UI process pending messages so the status texts are repainted before the long
        ' COM work starts.
        My.Application.DoEvents()
        Dim Sel As String
        Try

            Form_Status_Dodaj_Opis("Generuję zapis dla kontrahenta: " & JK_Dokument.Naglowek.Podmiot.Nazwa & vbCrLf & _
                                         "Dokument: " & JK_Dokument.Naglowek.NumerObcy, False, "", False, False)
            Form_Status_Dodaj_Opis("Liczba pozycji dokumentu do importu: " & JK_Dokument.Pozycje.Length, False, "", False, False)
            TSL_Status.Text = "Generuję zapis dla kontrahenta: " & JK_Dokument.Naglowek.Podmiot.Nazwa
            Dim JK_Dok As CDNHlmn.DokumentHaMag
            Dim pom_TrnID As String = "-1"
            Dim Czy_Kasowac_Brakuj_Poz_Z_Dokumentu_Dostawcy As Boolean = False
            Dim Czy_Dodawac_Nadmiarowe_Pozycje As Boolean = False
            If Czy_ZD = True Then
                Dim JK_Form_PZ_do_ZD = New Form6
                ' The branch is chosen by exact comparison with Label6's text, so any change to
                ' that wording changes the path taken here. In this branch
                ' Czy_Pokazac_Dokumenty_Jedenego_Dostawcy keeps whatever value Form6 starts with.
                If Label6.Text = "Brak kontrahenta w Optimie, użyję: !NIEOKREŚLONY!" Then
                    JK_Form_PZ_do_ZD.pom_Numer_NIP = "BRAK"
                    JK_Form_PZ_do_ZD.pom_Numer_NIP_kraj = ""
                    JK_Form_PZ_do_ZD.pom_Dokument = JK_Dokument
                Else
                    If Not JK_Dokument.Naglowek.Podmiot.Nip.Trim = "" Then
                        ' If JK_NIP_oddaj_Kraj returned "DE" for "DE123456", Replace would leave
                        ' "123456" as the number and "DE" as the country; a blank result keeps the
                        ' whole trimmed NIP with no country.
                        If Not JK_NIP_oddaj_Kraj(JK_Dokument.Naglowek.Podmiot.Nip).Trim = "" Then
                            JK_Form_PZ_do_ZD.pom_Numer_NIP = JK_Dokument.Naglowek.Podmiot.Nip.Replace(JK_NIP_oddaj_Kraj(JK_Dokument.Naglowek.Podmiot.Nip), "")
                            JK_Form_PZ_do_ZD.pom_Numer_NIP_kraj = JK_NIP_oddaj_Kraj(JK_Dokument.Naglowek.Podmiot.Nip)
                        Else
                            JK_Form_PZ_do_ZD.pom_Numer_NIP = JK_Dokument.Naglowek.Podmiot.Nip.Trim
                            JK_Form_PZ_do_ZD.pom_Numer_NIP_kraj = ""
                        End If
                    Else
                        ' An empty NIP is passed to Form6 as the literal "BRAK" with no country.
                        JK_Form_PZ_do_ZD.pom_Numer_NIP = "BRAK"
                        JK_Form_PZ_do_ZD.pom_Numer_NIP_kraj = ""
                    End If
                    JK_Form_PZ_do_ZD.pom_Dokument = JK_Dokument
                    ' The registry value "TAK" sets Form6's supplier-only flag, and the next line
                    ' shows the ZD full-number grid column only when that flag is on.
                    JK_Form_PZ_do_ZD.Czy_Pokazac_Dokumenty_Jedenego_Dostawcy = ((JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy pokazywać dokumenty ZD tylko kontrahenta z pliku", False))).ToString.Trim.ToUpper = "TAK"
                End If
                JK_Form_PZ_do_ZD.DGV_Elem_NrPelnyZD.Visible = JK_Form_PZ_do_ZD.Czy_Pokazac_Dokumenty_Jedenego_Dostawcy
                ' OK carries the chosen ZD's TrN_TrNID plus the two line-reconciliation switches.
                ' Abort leaves the function with {-1, -1} after clearing the status label,
                ' skipping the memory reduction at the end. Any other result turns this call into
                ' a normal new PZ.
                Dim JK_PZ_ZD_Dialog As DialogResult = JK_Form_PZ_do_ZD.ShowDialog(Me)
                If JK_PZ_ZD_Dialog = Windows.Forms.DialogResult.OK Then
                    pom_TrnID = JK_Form_PZ_do_ZD.Wybrane_ZD_TrnID
                    Czy_Kasowac_Brakuj_Poz_Z_Dokumentu_Dostawcy = JK_Form_PZ_do_ZD.Czy_kasowac_brakujace_pozycje
                    Czy_Dodawac_Nadmiarowe_Pozycje = JK_Form_PZ_do_ZD.Czy_dodawac_nadmiarowe_pozycje
                    Form_Status_Dodaj_Opis("Przekształcam " & JK_Form_PZ_do_ZD.Wybrane_ZD_NumerPelny, False, "", False, False)
                ElseIf JK_PZ_ZD_Dialog = Windows.Forms.DialogResult.Abort Then
                    My.Application.DoEvents()
                    TSL_Status.Visible = True
                    TSL_Status.Text = ""
                    Exit Function
                Else
                    Czy_ZD = False
                End If
            End If
            If Czy_ZD = True Then
                JK_Stop("przekształcenie ZD do PZ i aktualizacja pozycji PZ na podstawie mozliwych (niezerowych i z ilością PZ) ZD")
                ' A fresh session is stored in the shared JK_OPT_Sesja field, and every object
                ' below is created and saved through it.
                JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                Dim JK_DokumentHaMag_ZD As CDNHlmn.DokumentHaMag = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").Item("TrN_TrNID = " & pom_TrnID & " ")
                ' Only a ZD with Bufor equal to 0 is converted; otherwise just an error is logged
                ' and the result stays {-1, -1}.
                If JK_DokumentHaMag_ZD.Bufor = 0 Then
                    Dim Agreguj_Wynik1, Agreguj_Wynik2, JK_Dokument_PZ_TrnID As Integer
                    Form_Status_Dodaj_Opis("Przygotowuję dokument ...", False, "", False, False)

                    Dim SelectRS As ADODB.Recordset = JK_OPT_Sesja.CreateObject("ADODB.Recordset")
                    ' The one-row query "select ID = <TrnID>" supplies the list of source document
                    ' IDs for the aggregation. The Open arguments are the ADO constants
                    ' adOpenStatic (3), adLockBatchOptimistic (4) and adCmdText (1).
                    SelectRS.Open(" select ID = " & pom_TrnID & " ", JK_OPT_Sesja.Connection, 3, 4, 1)
                    JK_Dokument_PZ_TrnID = 0
                    Form_Status_Dodaj_Opis("Przekształcam dokument (TrnID = " & pom_TrnID & " )...", False, "", False, False)
                    Dim HaMag As CDNHlmn.SerwisHaMag = New CDNHlmn.SerwisHaMag
                    ' Converts the ZD into a document of the header's TypDokumentu. The new
                    ' document's TrN_TrNID comes back through the last ByRef argument, which was
                    ' preset to 0 so that a missing value can be detected.
                    HaMag.AgregujDokumenty2(JK_DokumentHaMag_ZD.TypDokumentu, SelectRS, 0, JK_Dokument.Naglowek.TypDokumentu, Agreguj_Wynik1, Agreguj_Wynik2, JK_Dokument_PZ_TrnID)
                    Form_Status_Dodaj_Opis("Przekształciłem dokument (TrnID = " & JK_Dokument_PZ_TrnID & " ).", False, "", False, False)

                    ' Fallback when the service returned no ID. The ZD's relations are filtered to
                    ' rows of this ZD that point at the target type, and the cursor moves to the
                    ' last one. GetRows from there yields a fields-by-rows array holding only that
                    ' row, so (4, 0) is its fifth field, taken as the new ID. With no matching
                    ' relation, MoveLast raises and the outer Catch ends the call.
                    If JK_Dokument_PZ_TrnID = 0 Then
                        Dim rel = JK_DokumentHaMag_ZD.Relacje
                        Dim RS2 As Object = rel.Recordset
                        RS2.Filter = " trr_trnid = " & JK_DokumentHaMag_ZD.ID & " and trr_fatyp = " & JK_Dokument.Naglowek.TypDokumentu
                        RS2.MoveLast()
                        Dim rows As Object = RS2.GetRows
                        JK_Dokument_PZ_TrnID = DirectCast(DirectCast(rows, Object(,))(4, 0), Integer)
                    End If

                    ' Commits the conversion before the PZ is fetched again by its ID and edited.
                    JK_OPT_Sesja.Save()
                    JK_Dok = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").Item("TrN_TrNID=" & JK_Dokument_PZ_TrnID)
                    Form_Status_Dodaj_Opis("Przygotowano dokument: " & JK_Dok.NumerPelny, False, "", False, False)

                    ' Here the warehouse comes from SelectedValue, whereas the new-document path
                    ' reads the first column of the selected DataRowView.
                    JK_Dok.MagazynZrodlowyID = ComboBox_Magazyn.SelectedValue
                    JK_Dok.NumerObcy = JK_Dokument.Naglowek.NumerObcy
                    ' Only an active definition (DDf_Nieaktywna = 0) with the header's symbol is
                    ' used, with apostrophes doubled to keep the SQL literal intact. Unlike the
                    ' new-document path, the definition is set on the numerator whether or not
                    ' _Uzyj_Obcy_NumerPelny is on.
                    Dim pom_DefinicjaDokumentu = JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and DDf_Symbol='" & Replace(JK_Dokument.Naglowek.DDf_Symbol, "'", "''") & "'")
                    Dim JK_NR As OP_KASBOLib.Numerator = JK_Dok.Numerator
                    JK_NR.DefinicjaDokumentu = pom_DefinicjaDokumentu
                    If _Uzyj_Obcy_NumerPelny = True Then
                        JK_Bibliotekax_4.JK_Module_Optima.Ustaw_Obcy_NumerPelny(JK_NR, JK_Dokument.Naglowek.NumerObcy)
                    End If


                    ' The ZD path copies DataWys and DataSprzedazy directly, without the
                    ' 2001-01-01 checks that the new-document path applies.
                    JK_Dok.DataWys = JK_Dokument.Naglowek.DataWystawienia
                    JK_Dok.DataSprzedazy = JK_Dokument.Naglowek.DataSprzedazy
                    ' A due date is copied only when it parses as a date and is later than
                    ' 2011-01-01; otherwise the converted document keeps its own due date.
                    If IsDate(JK_Dokument.Naglowek.Termin) Then
                        If JK_Dokument.Naglowek.Termin > "2011-01-01" Then
                            JK_Dok.Termin = JK_Dokument.Naglowek.Termin
                        End If
                    End If

                    Sel = "Tre_TreID, Tre_TwrKod"
                    ' Snapshot of the PZ elements by item code, taken before any deletion. The
                    ' update loop below uses it to decide whether a file line already exists on
                    ' the PZ.
                    Dim Tabela_Pozycji As DataTable = Tabela_Select(Sel, "cdn.Traelem", "Tre_TrnID = " & JK_Dok.ID, "", False, 0)

                    If Czy_Kasowac_Brakuj_Poz_Z_Dokumentu_Dostawcy Then
                        Form_Status_Dodaj_Opis("Kasuję z " & JK_Dok.NumerPelny &
                                               " pozycje, których nie było na fakturze...", False, "", False, False)

                        ' Runs from the last element down to the first, so deleting element P does
                        ' not shift the positions of elements still to be visited.
                        For P = JK_Dok.Elementy.Count - 1 To 0 Step -1
                            Dim Zostawic As Boolean = True
                            Dim pom_NumerPelny As String = ""
                            ' In demo mode (_Czy_Wersja_Demo) the upper bound is JK_MIN(Length -
                            ' 1, 1) instead of Length - 1. The same bound limits every loop over
                            ' file lines in this function.
                            For pp As Integer = 0 To IIf(_Czy_Wersja_Demo = True, JK_MIN(JK_Dokument.Pozycje.Length - 1, 1), JK_Dokument.Pozycje.Length - 1)
                                Dim Pozycja As JK_Module_XML2OPT_PZ.InvoiceLine = JK_Dokument.Pozycje(pp)
                                Dim pom_PozOpt As CDNHlmn.ElementHaMag = JK_Dok.Elementy.Item(P)
                                pom_NumerPelny = pom_PozOpt.TowarKod
                                ' Matching is exact and case-sensitive on TowarKod against
                                ' Mapowania_Wartosc_OPT; the first match sets Zostawic to False
                                ' and stops the inner loop.
                                If pom_PozOpt.TowarKod = Pozycja.Mapowania_Wartosc_OPT Then
                                    Zostawic = False : Exit For
                                End If
                            Next

                            If Zostawic Then
                                JK_Dok.Elementy.Delete(P)
                                Form_Status_Dodaj_Opis("Skasowano pozycję " & pom_NumerPelny, False, "", False, False)
                            End If
                        Next P

                    End If


                    Form_Status_Dodaj_Opis("Ustawiam dane na pozycjach...", False, "", False, False)


                    ' Updates existing PZ elements from the file lines. A line whose code is not
                    ' in the snapshot is skipped here and is added later only when
                    ' Czy_Dodawac_Nadmiarowe_Pozycje is on.
                    For I As Integer = 0 To IIf(_Czy_Wersja_Demo = True, JK_MIN(JK_Dokument.Pozycje.Length - 1, 1), JK_Dokument.Pozycje.Length - 1)
                        Dim Pozycja As JK_Module_XML2OPT_PZ.InvoiceLine = JK_Dokument.Pozycje(I)

                        Try
                            ' DataTable.Select needs quotes doubled, so a code O'NEIL becomes the
                            ' filter Tre_TwrKod = 'O''NEIL'. The same filter string then picks the
                            ' element from Elementy.
                            If Tabela_Pozycji.Select(" Tre_TwrKod = '" & Replace(Pozycja.Mapowania_Wartosc_OPT, "'", "''") & "' ").Length > 0 Then
                                Dim JK_Element As CDNHlmn.ElementHaMag = JK_Dok.Elementy.Item(" Tre_TwrKod = '" & Replace(Pozycja.Mapowania_Wartosc_OPT, "'", "''") & "' ")
                                Form_Status_Dodaj_Opis("Ustawiam pozycję: " & JK_Element.TowarKod, False, "", False, False)
                                JK_Element.IloscJM = Pozycja.Ilosc

                                If (Pozycja.JM & "").Trim <> "" Then
                                    'Każdą pozycję definiowaną w PZ traktuję jako JEDNOSTKA MIARY towaru
                                    '                 [towar JM i będę ja potem sobie przeliczać na jednostkę podstawową/zasadniczą PODSTAWA TOWARU (Trn_Tre_Jm) - FK_CDN.CDN.JednostkaMiary -> jm_JmZ
                                    'PROBLEMY z DOSTAWCAMI - NIE WIESZ, czy podali PODSTAWĘ TOWARU (CDN.CDN.Towary->Twr_Jm) czy JM jej pochodną (CDN.JednostkaMiary->Jm_Kod)
                                    'CZAKCJE FALSZYWYCH (NIEDOSTĘPNYCH W DEFINICJACH JM TOWARU) POZYCJI Trn_Tre_Jm

                                    'Zakładam, że to już może być jakaś zdefiniowana w Definicjach JM Towaru
                                    Dim Czy_Z_Definicji_JM_djm_djmid As Boolean = False
                                    ' TowarInfoJM lists the item's units, and field index 1 of
                                    ' each row is compared, trimmed and case-insensitively, with
                                    ' the whole file unit. A RecordCount of 0, or -1 when ADO
                                    ' cannot tell, skips the scan and leaves the flag False.
                                    Dim pom_RS As ADODB.Recordset = JK_Element.TowarInfoJM
                                    If pom_RS.RecordCount > 0 Then
                                        pom_RS.MoveFirst()
                                        While Not (pom_RS.EOF)
                                            If pom_RS.Fields.Item(1).Value.ToString.Trim.ToUpper = (Pozycja.JM & "").Trim.ToUpper Then
                                                Czy_Z_Definicji_JM_djm_djmid = True : Exit While
                                            End If
                                            pom_RS.MoveNext()
                                        End While
                                    End If


                                    ' When the file unit matches an item unit, the element's JM is
                                    ' left untouched. Otherwise only the first space-separated
                                    ' token counts: "SZT 10" gives "SZT". Only when that token
                                    ' differs case-sensitively from the element's JM is JM
                                    ' replaced by Oddaj_Mapowanie_JM's result, with DefaultUnit
                                    ' and the mapping text as further arguments.
                                    If Czy_Z_Definicji_JM_djm_djmid = False Then
                                        Dim pom_Jm As String = Pozycja.JM.Split(" ")(0)
                                        If Not JK_Element.JM = pom_Jm Then JK_Element.JM = Oddaj_Mapowanie_JM(Pozycja.JM.Split(" ")(0), DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                    End If
                                End If
                                ' AndAlso binds tighter than OrElse, so CenaW is set when the line
                                ' currency is non-blank and not PLN, or whenever the header
                                ' currency is not PLN. A line in EUR with a PLN header gives
                                ' CenaW, and a blank line with a PLN header gives CenaT. A blank
                                ' line with a blank header also gives CenaW, because "" differs
                                ' from "PLN".
                                If (Pozycja.Waluta & "").Trim <> "" AndAlso ((Pozycja.Waluta & "").Trim.ToUpper <> "PLN") OrElse ((JK_Dokument.Naglowek.Waluta & "").Trim.ToUpper <> "PLN") Then
                                    JK_Element.CenaW = Pozycja.Cena
                                Else
                                    JK_Element.CenaT = Pozycja.Cena
                                End If

                                ' When CenaT is still zero after pricing, the file's amount is the
                                ' fallback: TypNB equal to 1 sends it to WartoscNetto, any other
                                ' value to WartoscBrutto. A Nothing amount leaves the element as
                                ' it is.
                                If JK_Element.CenaT = 0 Then
                                    If Not IsNothing(Pozycja.Wartosc) Then  'kwoat mogła być nie  c=podana
                                        If JK_Dok.TypNB = 1 Then
                                            JK_Element.WartoscNetto = Pozycja.Wartosc
                                        Else
                                            JK_Element.WartoscBrutto = Pozycja.Wartosc
                                        End If
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            Module_JK_Funkcje.oo()
                            ' A failing line is only logged and the loop goes on, so changes
                            ' already applied to that element stay and are saved with the rest.
                            Form_Status_Dodaj_Opis("#CBłąd: " & ex.Message, False, "", False, False)
                        End Try
                    Next I
                    ' Saves the updates before the elements are read again, so the second snapshot
                    ' reflects both the deletions and the edits.
                    JK_OPT_Sesja.Save()

                    Sel = "Tre_TreID, Tre_TwrKod"
                    Tabela_Pozycji = Tabela_Select(Sel, "cdn.Traelem", "Tre_TrnID = " & JK_Dok.ID, "", False, 0)

                    If Czy_Dodawac_Nadmiarowe_Pozycje Then
                        Form_Status_Dodaj_Opis("Dodaję pozycje nadmiarowe w stosunku do " & JK_DokumentHaMag_ZD.NumerPelny & "...", False, "", False, False)

                        For I As Integer = 0 To IIf(_Czy_Wersja_Demo = True, JK_MIN(JK_Dokument.Pozycje.Length - 1, 1), JK_Dokument.Pozycje.Length - 1)
                            Dim Pozycja As JK_Module_XML2OPT_PZ.InvoiceLine = JK_Dokument.Pozycje(I)
                            Try
                                ' Only file lines whose code is absent from the fresh snapshot are
                                ' appended as new elements.
                                If Tabela_Pozycji.Select(" Tre_TwrKod = '" & Replace(Pozycja.Mapowania_Wartosc_OPT, "'", "''") & "' ").Length = 0 Then
                                    Dim JK_Element As CDNHlmn.ElementHaMag = JK_Dok.Elementy.AddNew
                                    Form_Status_Dodaj_Opis("Dodaję pozycję: " & Pozycja.Mapowania_Wartosc_OPT, False, "", False, False)
                                    ' TowarKod is assigned before the unit scan reads TowarInfoJM,
                                    ' and IloscJM is set only after any unit change.
                                    JK_Element.TowarKod = Pozycja.Mapowania_Wartosc_OPT

                                    If (Pozycja.JM & "").Trim <> "" Then
                                        'Każdą pozycję definiowaną w PZ traktuję jako JEDNOSTKA MIARY towaru
                                        '                 [towar JM i będę ja potem sobie przeliczać na jednostkę podstawową/zasadniczą PODSTAWA TOWARU (Trn_Tre_Jm) - FK_CDN.CDN.JednostkaMiary -> jm_JmZ
                                        'PROBLEMY z DOSTAWCAMI - NIE WIESZ, czy podali PODSTAWĘ TOWARU (CDN.CDN.Towary->Twr_Jm) czy JM jej pochodną (CDN.JednostkaMiary->Jm_Kod)
                                        'CZAKCJE FALSZYWYCH (NIEDOSTĘPNYCH W DEFINICJACH JM TOWARU) POZYCJI Trn_Tre_Jm

                                        'Zakładam, że to już może być jakaś zdefiniowana w Definicjach JM Towaru
                                        Dim Czy_Z_Definicji_JM_djm_djmid As Boolean = False
                                        Dim pom_RS As ADODB.Recordset = JK_Element.TowarInfoJM
                                        If pom_RS.RecordCount > 0 Then
                                            pom_RS.MoveFirst()
                                            While Not (pom_RS.EOF)
                                                If pom_RS.Fields.Item(1).Value.ToString.Trim.ToUpper = (Pozycja.JM & "").Trim.ToUpper Then
                                                    Czy_Z_Definicji_JM_djm_djmid = True : Exit While
                                                End If
                                                pom_RS.MoveNext()
                                            End While
                                        End If


                                        If Czy_Z_Definicji_JM_djm_djmid = False Then
                                            Dim pom_Jm As String = Pozycja.JM.Split(" ")(0)
                                            If Not JK_Element.JM = pom_Jm Then JK_Element.JM = Oddaj_Mapowanie_JM(Pozycja.JM.Split(" ")(0), DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                        End If
                                    End If

                                    JK_Element.IloscJM = Pozycja.Ilosc

                                    ' Unlike the update loop, only the header currency counts
                                    ' here, and the comparison is exact. A header of "pln", or a
                                    ' Nothing header, which compares equal to "", sends the price
                                    ' to CenaW.
                                    If Not JK_Dokument.Naglowek.Waluta = "PLN" Then
                                        JK_Element.CenaW = Pozycja.Cena
                                    Else
                                        JK_Element.CenaT = Pozycja.Cena
                                    End If

                                    If JK_Element.CenaT = 0 Then
                                        If Not IsNothing(Pozycja.Wartosc) Then  'kwoat mogła być nie  c=podana
                                            If JK_Dok.TypNB = 1 Then
                                                JK_Element.WartoscNetto = Pozycja.Wartosc
                                            Else
                                                JK_Element.WartoscBrutto = Pozycja.Wartosc
                                            End If
                                        End If
                                    End If
                                End If

                            Catch ex As Exception
                                Module_JK_Funkcje.oo()
                                Form_Status_Dodaj_Opis("#CBłąd: " & ex.Message, False, "", False, False)
                            End Try
                        Next I
                        Module_JK_Funkcje.oo()
                    End If

                    ' Final save of the converted document. Aktualizacja_Towarow_W_Innych_Bazach
                    ' then receives the saved document, and its ID and type become the result.
                    JK_OPT_Sesja.Save()
                    Form_Status_Dodaj_Opis("#ZPrzekształcono " & JK_DokumentHaMag_ZD.NumerPelny & " poprawnie do " & JK_Dok.NumerPelny, False, "", False, False)

                    Aktualizacja_Towarow_W_Innych_Bazach(JK_Dok)

                    Dodaj_PZ = {JK_Dok.ID, JK_Dok.TypDokumentu}

                Else
                    Form_Status_Dodaj_Opis("#CBłąd (przeksztalc_dokumentHA): Dokument jest w Buforze!", False, "", False, False)
                End If
            Else

                ' New-document path: the document is added in a fresh session and filled header
                ' first, then line by line, and is saved once after all lines.
                JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                JK_Dok = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").AddNew
                Dim Podmiot_BUFOR As CDNHeal.Kontrahent = New CDNHeal.Kontrahent
                ' The contractor depends on Label6's exact text. The creation message looks the
                ' contractor up by country plus NIP and lets JK_OPT_Odszukaj_Kontrahenta create it
                ' from the header data when missing. The NIEOKREŚLONY message takes the contractor
                ' with Knt_kntid 1. Any other text is read as a code in brackets.
                If Label6.Text = "Brak kontrahenta w Optimie, zostanie założony." Then
                    Oo()
                    Dim Nowy_Podmiot_do_Optimy As JK_Bibliotekax_4.JK_Struktury.Podmiot = New JK_Bibliotekax_4.JK_Struktury.Podmiot
                    Nowy_Podmiot_do_Optimy.Nazwa_rozbij_na_123(JK_Dokument.Naglowek.Podmiot.Nazwa)
                    Nowy_Podmiot_do_Optimy.NIP_rozbij_na_NIP_i_kraj(JK_Dokument.Naglowek.Podmiot.NipKraj & JK_Dokument.Naglowek.Podmiot.Nip)
                    Nowy_Podmiot_do_Optimy.PodmiotTyp = JK_Bibliotekax_4.JK_Struktury.Podmiot._PodmiotTyp.Kontrahent
                    Nowy_Podmiot_do_Optimy.Adres.Miasto = JK_Dokument.Naglowek.Podmiot.Miasto
                    Nowy_Podmiot_do_Optimy.Adres.Ulica = JK_Dokument.Naglowek.Podmiot.Adres
                    Nowy_Podmiot_do_Optimy.Adres.KodPocztowy = JK_Dokument.Naglowek.Podmiot.KodPocztowy
                    Nowy_Podmiot_do_Optimy.Kod = JK_Dokument.Naglowek.Podmiot.Akronim
                    Podmiot_BUFOR = JK_OPT_Odszukaj_Kontrahenta(JK_OPT_Login, JK_OPT_Sesja, JK_Dokument.Naglowek.Podmiot.NipKraj & JK_Dokument.Naglowek.Podmiot.Nip, JK_OPT_Oddaj_Kontrahenta_Szukaj_po_Enum.Po_NIP, _
                                                           JK_OPT_Oddaj_Kontrahenta_akcja_jak_nie_ma_Enum.Stworz_Nowego, Nowy_Podmiot_do_Optimy, True)
                    Oo()
                ElseIf Label6.Text = "Brak kontrahenta w Optimie, użyję: !NIEOKREŚLONY!" Then
                    Form_Status_Dodaj_Opis_Debug("ustawiam kontrahenta (Knt_kntid= 1)...", False, "", False)
                    Podmiot_BUFOR = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_kntid= 1")
                Else
                    ' The code is what lies between the first character and the first "]": "[ABC]
                    ' Firma" becomes "ABC] Firma" and then "ABC". Without a "]", InStr returns 0,
                    ' Mid gets length -1 and throws, and the outer Catch takes over.
                    Form_Status_Dodaj_Opis_Debug("ustawiam kontrahenta (Knt_Kod ='" & Mid(Mid(Label6.Text, 2), 1, InStr(Mid(Label6.Text, 2), "]", CompareMethod.Binary) - 1) & "')...", False, "", False)
                    Podmiot_BUFOR = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod ='" & Replace(Mid(Mid(Label6.Text, 2), 1, InStr(Mid(Label6.Text, 2), "]", CompareMethod.Binary) - 1), "'", "''") & "'")

                End If

                Form_Status_Dodaj_Opis_Debug("ustawiam rodzaj dokumentu (" & JK_Dokument.Naglowek.RodzajDokumentu & ")...", False, "", False)
                ' Rodzaj and TypDokumentu both come from the header; the same TypDokumentu is the
                ' target type of the ZD conversion.
                JK_Dok.Rodzaj = JK_Dokument.Naglowek.RodzajDokumentu
                JK_Dok.TypDokumentu = JK_Dokument.Naglowek.TypDokumentu

                Form_Status_Dodaj_Opis_Debug("ustawiam numer obcy (" & JK_Dokument.Naglowek.NumerObcy & ")...", False, "", False)
                JK_Dok.NumerObcy = JK_Dokument.Naglowek.NumerObcy

                ' The first column of the selected combo row supplies the warehouse ID; with
                ' nothing selected the indexing throws and the whole call fails.
                JK_Dok.MagazynZrodlowyID = CType(ComboBox_Magazyn.SelectedItem, DataRowView)(0)

                JK_Dok.Podmiot = Podmiot_BUFOR
                ' A delivery recipient is set only when its name is non-blank. It is found by
                ' country plus NIP or created from the header's recipient data, in the same way as
                ' the new contractor above.
                If Not IsNothing(JK_Dokument.Naglowek.Odbiorca.Nazwa) Then
                    If Not JK_Dokument.Naglowek.Odbiorca.Nazwa.Trim = "" Then
                        Dim Odbiorca_Podmiot_do_Optimy = New JK_Bibliotekax_4.JK_Struktury.Podmiot
                        Odbiorca_Podmiot_do_Optimy.Nazwa_rozbij_na_123(JK_Dokument.Naglowek.Odbiorca.Nazwa)
                        Odbiorca_Podmiot_do_Optimy.NIP_rozbij_na_NIP_i_kraj(JK_Dokument.Naglowek.Odbiorca.NipKraj & JK_Dokument.Naglowek.Odbiorca.Nip)
                        Odbiorca_Podmiot_do_Optimy.PodmiotTyp = JK_Bibliotekax_4.JK_Struktury.Podmiot._PodmiotTyp.Kontrahent
                        Odbiorca_Podmiot_do_Optimy.Adres.Miasto = JK_Dokument.Naglowek.Odbiorca.Miasto
                        Odbiorca_Podmiot_do_Optimy.Adres.Ulica = JK_Dokument.Naglowek.Odbiorca.Adres
                        Odbiorca_Podmiot_do_Optimy.Adres.KodPocztowy = JK_Dokument.Naglowek.Odbiorca.KodPocztowy
                        Odbiorca_Podmiot_do_Optimy.Kod = JK_Dokument.Naglowek.Odbiorca.Akronim
                        JK_Dok.Odbiorca = JK_OPT_Odszukaj_Kontrahenta(JK_OPT_Login, JK_OPT_Sesja, JK_Dokument.Naglowek.Odbiorca.NipKraj & JK_Dokument.Naglowek.Odbiorca.Nip, JK_OPT_Oddaj_Kontrahenta_Szukaj_po_Enum.Po_NIP, _
                                                            JK_OPT_Oddaj_Kontrahenta_akcja_jak_nie_ma_Enum.Stworz_Nowego, Odbiorca_Podmiot_do_Optimy, True)
                    End If
                End If
                ' 2001-01-01 serves as the marker for a missing date: a Nothing date, or any date
                ' not later than it, keeps the marker.
                Dim pom_DataSprzedażyNagłówka As Date = "2001-01-01"
                Dim pom_DataWystawieniaNagłówka As Date = "2001-01-01"
                If Not IsNothing(JK_Dokument.Naglowek.DataSprzedazy) Then 'Data Sprzedaży
                    If JK_Dokument.Naglowek.DataSprzedazy > "2001-01-01" Then
                        pom_DataSprzedażyNagłówka = JK_Dokument.Naglowek.DataSprzedazy
                    End If
                End If
                If Not IsNothing(JK_Dokument.Naglowek.DataWystawienia) Then 'Data Wystawienia
                    If JK_Dokument.Naglowek.DataWystawienia > "2001-01-01" Then
                        pom_DataWystawieniaNagłówka = JK_Dokument.Naglowek.DataWystawienia
                    End If
                End If

                ' There are four cases. With both dates present, DataDok takes the sale date and
                ' each date is copied as is. With only one date D present, both DataSprzedazy and
                ' DataWys become D. With neither, Now is used everywhere. When _D_Wplywu_Now is
                ' set, DataDok is Now in every case.
                If pom_DataSprzedażyNagłówka > "2001-01-01" And pom_DataWystawieniaNagłówka > "2001-01-01" Then
                    'Data Dokumentu = Data_Wpływu | Now
                    JK_Dok.DataDok = IIf(_D_Wplywu_Now = True, Now, pom_DataSprzedażyNagłówka)
                    JK_Dok.DataSprzedazy = pom_DataSprzedażyNagłówka
                    JK_Dok.DataWys = pom_DataWystawieniaNagłówka
                    Oo()
                ElseIf pom_DataSprzedażyNagłówka <= "2001-01-01" And pom_DataWystawieniaNagłówka > "2001-01-01" Then
                    'Data Dokumentu = Data_Wpływu | Now
                    JK_Dok.DataDok = IIf(_D_Wplywu_Now = True, Now, pom_DataWystawieniaNagłówka)
                    JK_Dok.DataSprzedazy = pom_DataWystawieniaNagłówka
                    JK_Dok.DataWys = pom_DataWystawieniaNagłówka
                ElseIf pom_DataSprzedażyNagłówka > "2001-01-01" And pom_DataWystawieniaNagłówka <= "2001-01-01" Then
                    'Data Dokumentu = Data_Wpływu | Now
                    JK_Dok.DataDok = IIf(_D_Wplywu_Now = True, Now, pom_DataSprzedażyNagłówka)
                    JK_Dok.DataSprzedazy = pom_DataSprzedażyNagłówka
                    JK_Dok.DataWys = pom_DataSprzedażyNagłówka
                Else
                    JK_Dok.DataDok = Now
                    JK_Dok.DataWys = Now
                    JK_Dok.DataSprzedazy = Now
                End If

                ' The document definition and the foreign full number are applied only when
                ' _Uzyj_Obcy_NumerPelny is on; otherwise numbering follows the new document's
                ' defaults.
                If _Uzyj_Obcy_NumerPelny = True Then
                    Form_Status_Dodaj_Opis_Debug("ustawiam DDf_Symbol (" & JK_Dokument.Naglowek.DDf_Symbol & ")...", False, "", False)
                    Dim pom_DefinicjaDokumentu = JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and DDf_Symbol='" & Replace(JK_Dokument.Naglowek.DDf_Symbol, "'", "''") & "'")
                    Dim JK_NR As OP_KASBOLib.Numerator = JK_Dok.Numerator
                    JK_NR.DefinicjaDokumentu = pom_DefinicjaDokumentu
                    Form_Status_Dodaj_Opis_Debug("ustawiam nr obcy numer pelny (" & JK_Dokument.Naglowek.NumerObcy & ")...", False, "", False)

                    JK_Bibliotekax_4.JK_Module_Optima.Ustaw_Obcy_NumerPelny(JK_NR, JK_Dokument.Naglowek.NumerObcy)

                End If
                If IsDate(JK_Dokument.Naglowek.Termin) Then
                    If JK_Dokument.Naglowek.Termin > "2011-01-01" Then
                        JK_Dok.Termin = JK_Dokument.Naglowek.Termin
                    End If
                End If

                ' A currency other than blank or PLN (trimmed, case-insensitive) is looked up by
                ' WNa_Symbol and assigned, and PrzeliczPoZmianieWaluty is then called with
                ' "FormaPlatnosci".
                If Not IsNothing(JK_Dokument.Naglowek.Waluta) Then
                    If JK_Dokument.Naglowek.Waluta.Trim.ToUpper <> "PLN" And JK_Dokument.Naglowek.Waluta.Trim <> "" Then
                        Dim JK_Waluta As CDNHeal.Waluta = JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Symbol='" & Replace(JK_Dokument.Naglowek.Waluta, "'", "''") & "'")
                        JK_Dok.Waluta = JK_Waluta
                        JK_Dok.PrzeliczPoZmianieWaluty("FormaPlatnosci")
                    End If
                End If


                ' Only for this exact file-type entry is the payment form set to the one named
                ' przelew. A failed lookup is logged with the header's FormaPlat, and the import
                ' continues.
                If ComboBox_TypPliku.Text = "Faktura_XML_AR (np. ARInvoices1000.xml)" Then
                    Try
                        JK_Dok.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='przelew'")
                    Catch ex As Exception
                        Form_Status_Dodaj_Opis("#CBłędna forma płatności: " & JK_Dokument.Naglowek.FormaPlat, False, "", False, False)
                    End Try
                End If

                ' One new element per file line. The item code is read from DGV_Pozycje at the
                ' same index I, so the grid rows must match JK_Dokument.Pozycje in order and
                ' count.
                For I As Integer = 0 To IIf(_Czy_Wersja_Demo = True, JK_MIN(JK_Dokument.Pozycje.Length - 1, 1), JK_Dokument.Pozycje.Length - 1)
                    Dim Pozycja As JK_Module_XML2OPT_PZ.InvoiceLine = JK_Dokument.Pozycje(I)
                    Try

                        Dim JK_Element As CDNHlmn.ElementHaMag = JK_Dok.Elementy.AddNew
                        Form_Status_Dodaj_Opis("Dodaję pozycję: " & DGV_Pozycje.Rows(I).Cells("DGV_Pozycje_Status").Value.ToString, False, "", False, False)

                        Form_Status_Dodaj_Opis_Debug("    ustawiam IloscJM: " & Pozycja.Ilosc, False, "", False)
                        ' IloscJM is assigned before TowarKod, and again further down after any
                        ' unit change.
                        JK_Element.IloscJM = Pozycja.Ilosc

                        Form_Status_Dodaj_Opis_Debug("    ustawiam TowarKod: " & DGV_Pozycje.Rows(I).Cells("DGV_Pozycje_Status").Value.ToString, False, "", False)
                        JK_Element.TowarKod = DGV_Pozycje.Rows(I).Cells("DGV_Pozycje_Status").Value.ToString
                        If Not IsNothing(Pozycja.LP) Then
                            Form_Status_Dodaj_Opis_Debug("    ustawiam Lp: " & Pozycja.LP, False, "", False)
                            JK_Element.Lp = Pozycja.LP
                        End If

                        Form_Status_Dodaj_Opis_Debug("    ustawiam JM: " & (Pozycja.JM & "").Split(" ")(0).Trim.ToUpper, False, "", False)
                        Dim pom_Pozycja_JM_WZ_Pozycji_firmy = (Pozycja.JM & "").Split(" ")(0).Trim.ToUpper
                        ' The unit logic runs only when the upper-cased first token of the file
                        ' unit differs from the element's current JM and the file unit is not
                        ' blank; a file unit "szt" against JM "SZT" skips it.
                        If Not JK_Element.JM.ToUpper = pom_Pozycja_JM_WZ_Pozycji_firmy Then
                            If (Pozycja.JM & "").Trim <> "" Then
                                '--------- miejsce na zbadanie wartości JM

                                'Każdą pozycję definiowaną w PZ traktuję jako JEDNOSTKA MIARY towaru
                                '                 [towar JM i będę ja potem sobie przeliczać na jednostkę podstawową/zasadniczą PODSTAWA TOWARU (Trn_Tre_Jm) - FK_CDN.CDN.JednostkaMiary -> jm_JmZ
                                'PROBLEMY z DOSTAWCAMI - NIE WIESZ, czy podali PODSTAWĘ TOWARU (CDN.CDN.Towary->Twr_Jm) czy JM jej pochodną (CDN.JednostkaMiary->Jm_Kod)
                                'CZAKCJE FALSZYWYCH (NIEDOSTĘPNYCH W DEFINICJACH JM TOWARU) POZYCJI Trn_Tre_Jm

                                'Zakładam, że to już może być jakaś zdefiniowana w Definicjach JM Towaru

                                Dim Czy_Z_Definicji_JM_djm_djmid As Boolean = False
                                Dim pom_RS As ADODB.Recordset = JK_Element.TowarInfoJM

                                If pom_RS.RecordCount > 0 Then
                                    pom_RS.MoveFirst()
                                    While Not (pom_RS.EOF)
                                        ' Here the whole trimmed file unit is compared with the
                                        ' item units, while the mapping below uses only its first
                                        ' token.
                                        If pom_RS.Fields.Item(1).Value.ToString.Trim.ToUpper = (Pozycja.JM & "").Trim.ToUpper Then
                                            Czy_Z_Definicji_JM_djm_djmid = True : Exit While
                                        End If
                                        pom_RS.MoveNext()
                                    End While
                                End If

                                If Czy_Z_Definicji_JM_djm_djmid = False Then
                                    JK_Element.JM = Oddaj_Mapowanie_JM(pom_Pozycja_JM_WZ_Pozycji_firmy, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                End If
                                'Podstawowa power-point-owa trudność - ilosc może być w innej jednostce miary i może być niezgodna z 
                                'Podstawową jednostką towaru 

                                Form_Status_Dodaj_Opis_Debug("    ustawiam IloscJM: " & Pozycja.Ilosc, False, "", False)
                                JK_Element.IloscJM = Pozycja.Ilosc
                            End If
                        End If

                        ' VAT is taken from the file only when StawkaVAT and FlagaVAT are both
                        ' present and the rate is not the string "-1"; the same rate goes into
                        ' both Stawka and StawkaVAT.
                        If Not (IsNothing(Pozycja.StawkaVAT)) Then
                            If Not (IsNothing(Pozycja.FlagaVAT)) Then
                                If Pozycja.StawkaVAT <> "-1" Then
                                    Form_Status_Dodaj_Opis_Debug("    ustawiam StawkaVAT: " & Pozycja.StawkaVAT, False, "", False)
                                    JK_Element.Stawka = Pozycja.StawkaVAT
                                    JK_Element.StawkaVAT = Pozycja.StawkaVAT
                                    JK_Element.Flaga = Pozycja.FlagaVAT
                                End If
                            End If
                        End If
                        ' Currency choice: when Od_Naglowka is False and the line names a currency
                        ' other than the header's, the line currency is used. Otherwise a header
                        ' currency that is neither PLN nor blank is used, and failing that the
                        ' price goes to CenaT. With a EUR header, a USD line gives USD and a EUR
                        ' or blank line gives EUR; with Od_Naglowka True, a USD line still gets
                        ' EUR.
                        If Not Od_Naglowka AndAlso (Pozycja.Waluta & "").Trim <> "" AndAlso JK_Dokument.Naglowek.Waluta <> Pozycja.Waluta Then
                            Form_Status_Dodaj_Opis_Debug("    ustawiam SymbolWaluty: " & Pozycja.Waluta, False, "", False)
                            JK_Element.SymbolWaluty = Pozycja.Waluta
                            Form_Status_Dodaj_Opis_Debug("    ustawiam UstawCenewWalucie: " & Pozycja.Cena, False, "", False)
                            JK_Element.UstawCenewWalucie(Pozycja.Cena, Pozycja.Waluta)
                            oo()
                        Else
                            If If(JK_Dokument.Naglowek.Waluta, "") <> "PLN" And If(JK_Dokument.Naglowek.Waluta, "") <> "" Then
                                Form_Status_Dodaj_Opis_Debug("    ustawiam CenaW: " & Pozycja.Cena, False, "", False)
                                JK_Element.SymbolWaluty = JK_Dokument.Naglowek.Waluta
                                Form_Status_Dodaj_Opis_Debug("    ustawiam UstawCenewWalucie: " & Pozycja.Cena, False, "", False)
                                JK_Element.UstawCenewWalucie(Pozycja.Cena, JK_Dokument.Naglowek.Waluta)
                            Else
                                Form_Status_Dodaj_Opis_Debug("    ustawiam CenaT: " & Pozycja.Cena, False, "", False)
                                JK_Element.CenaT = Pozycja.Cena
                            End If
                        End If
                        ' This is the same fallback as in the ZD update: a zero CenaT after
                        ' pricing puts the file amount into WartoscNetto when TypNB is 1,
                        ' otherwise into WartoscBrutto.
                        If JK_Element.CenaT = 0 Then
                            If Not IsNothing(Pozycja.Wartosc) Then  'kwoat mogła być nie  c=podana
                                Oo()
                                If JK_Dok.TypNB = 1 Then
                                    JK_Element.WartoscNetto = Pozycja.Wartosc
                                Else
                                    JK_Element.WartoscBrutto = Pozycja.Wartosc
                                End If
                                Oo()
                            End If
                        End If
                        ' With Przepisuj_nazwe_towaru_z_pliku_do_pozycji on, a non-blank file name
                        ' is trimmed and set as the line's item name through UstawNazweTowaru.
                        If Przepisuj_nazwe_towaru_z_pliku_do_pozycji = True Then
                            If Not IsNothing(Pozycja.Nazwa) Then
                                If Not Pozycja.Nazwa.Trim = "" Then
                                    Dim Element_TowarNazwa As Object = CType(JK_Element, CDNHlmn.ElementHaMagClass).TowarNazwa
                                    JK_Element.UstawNazweTowaru(Pozycja.Nazwa.Trim)
                                End If
                            End If
                        End If
                        ' A non-blank description is trimmed and stored in TowarOpis.
                        If Not IsNothing(Pozycja.Opis) Then
                            If Not Pozycja.Opis.Trim = "" Then
                                JK_Element.TowarOpis = Pozycja.Opis.Trim
                            End If
                        End If

                    Catch ex As Exception
                        Module_JK_Funkcje.oo()
                        ' A failing line is logged and the loop moves on, leaving its partly
                        ' filled element on the document that is saved next.
                        Form_Status_Dodaj_Opis("#CBłąd: " & ex.Message, False, "", False, False)
                    End Try
                Next I
                ' The whole new document is saved once here; an error from the save reaches the
                ' outer Catch and the result stays {-1, -1}.
                JK_OPT_Sesja.Save()
                Form_Status_Dodaj_Opis("#ZZapisano dokument " & JK_Dok.NumerPelny & " do bazy.", False, "", False, False)

                'Weryfikacja zgodności zapisu/sumy
                If Od_Naglowka Then
                    ' With Od_Naglowka, the saved totals RazemNetto, RazemVAT and RazemBrutto are
                    ' compared with the file's header totals. Differences are only logged, and the
                    ' document stays saved.
                    If JK_Dok.RazemNetto <> JK_Dokument.Naglowek.RazemNetto Then
                        Form_Status_Dodaj_Opis("#PWykryto różnice w podsumowaniu wartości NETTO dokumentu: wartość z Optimy: " & Format(JK_Dok.RazemNetto, "# ### ##0.00") & " z pliku: " & Format(JK_Dokument.Naglowek.RazemNetto, "# ### ##0.00"), False, "", False, False)

                    End If
                    If JK_Dok.RazemVAT <> JK_Dokument.Naglowek.RazemVAT Then
                        Form_Status_Dodaj_Opis("#PWykryto różnice w podsumowaniu wartości VAT dokumentu: wartość z Optimy: " & Format(JK_Dok.RazemVAT, "# ### ##0.00") & " z pliku: " & Format(JK_Dokument.Naglowek.RazemVAT, "# ### ##0.00"), False, "", False, False)

                    End If
                    If JK_Dok.RazemBrutto <> JK_Dokument.Naglowek.RazemBrutto Then
                        Form_Status_Dodaj_Opis("#PWykryto różnice w podsumowaniu wartości BRUTTO dokumentu: wartość z Optimy: " & Format(JK_Dok.RazemBrutto, "# ### ##0.00") & " z pliku: " & Format(JK_Dokument.Naglowek.RazemBrutto, "# ### ##0.00"), False, "", False, False)

                    End If
                Else
                    ' Without Od_Naglowka, the currency totals RazemNettoWal and RazemBruttoWal
                    ' are compared instead, while VAT is still checked against RazemVAT.
                    If JK_Dok.RazemNettoWal <> JK_Dokument.Naglowek.RazemNetto Then
                        Form_Status_Dodaj_Opis("#PWykryto różnice w podsumowaniu wartości NETTO dokumentu: wartość z Optimy: " & Format(JK_Dok.RazemNettoWal, "# ### ##0.00") & " z pliku: " & Format(JK_Dokument.Naglowek.RazemNetto, "# ### ##0.00"), False, "", False, False)

                    End If
                    If JK_Dok.RazemVAT <> JK_Dokument.Naglowek.RazemVAT Then
                        Form_Status_Dodaj_Opis("#PWykryto różnice w podsumowaniu wartości VAT dokumentu: wartość z Optimy: " & Format(JK_Dok.RazemVAT, "# ### ##0.00") & " z pliku: " & Format(JK_Dokument.Naglowek.RazemVAT, "# ### ##0.00"), False, "", False, False)

                    End If
                    If JK_Dok.RazemBruttoWal <> JK_Dokument.Naglowek.RazemBrutto Then
                        Form_Status_Dodaj_Opis("#PWykryto różnice w podsumowaniu wartości BRUTTO dokumentu: wartość z Optimy: " & Format(JK_Dok.RazemBruttoWal, "# ### ##0.00") & " z pliku: " & Format(JK_Dokument.Naglowek.RazemBrutto, "# ### ##0.00"), False, "", False, False)

                    End If
                End If

                ' Brings the status window forward when its error or warning counter is above
                ' zero.
                If Form_Status_Bledow > 0 Or Form_Status_Ostrzezen > 0 Then
                    Form_Status_Formatka.Focus()
                End If

                ' Aktualizacja_Towarow_W_Innych_Bazach receives the saved document before its ID
                ' and type are returned.
                Aktualizacja_Towarow_W_Innych_Bazach(JK_Dok)
                Dodaj_PZ = {JK_Dok.ID, JK_Dok.TypDokumentu}


            End If
        Catch ex As Exception
            ' Any exception escaping the branches ends here with the default result; the inner
            ' exception's message is appended when there is one.
            If Not IsNothing(ex.InnerException) Then
                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu! " & vbCrLf & ex.Message & vbCrLf & ex.InnerException.Message, False, "", False, False)
            Else
                Form_Status_Dodaj_Opis("#CBłąd generowania zapisu! " & vbCrLf & ex.Message, False, "", False, False)
            End If

        End Try

        ' Cleanup on every path except the Abort exit: memory reduction, a UI refresh and an
        ' emptied status label.
        JK_Reduktor_Pamieci.JK_Redukuj_Pamiec()
        My.Application.DoEvents()
        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Function

End Class
