' Reads the product (TOWARY) section of a sectioned, comma-separated text export and builds a
' Towary_Class with one Towar_Class per row. The text before the first section header decides
' which of two column layouts applies. The section's rows after [ZAWARTOSC] are then split, and
' each row is re-tokenized so that commas inside quoted values do not split them. The mapped
' columns are then copied into the product. The column index for each field name comes from a
' dictionary, read through the lookup helpers at the end, and any failure while filling a product
' is caught so the row is still added. Application.DoEvents keeps the window responsive during
' long rows.
Imports System.Windows.Forms
Imports JK_Bibliotekax_4

Partial Public Module JK_Module_XML2OPT_PZ


    ''' <summary>
    ''' Takes the whole export text and returns the products from its TOWARY section, or an empty
    ''' Towary_Class when the info line matches neither known layout.
    ''' </summary>
    Private Function EPP_Towary_Rozpoznaj(dok As String) As JK_Bibliotekax_4.JK_Struktury.Towary_Class


        ' The header info is everything before the first section header. Line breaks are removed
        ' so the [INFO] tag joins its first value, giving nagl(0) such as [INFO]"1.11", while
        ' later values land in nagl(1), nagl(2) and on.
        Dim NAG As String = (Mid(dok, 1, InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34), CompareMethod.Binary) - 1)).Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "")
        Dim nagl() As String = NAG.Split(",")

        Dim start_sekcji As Integer = Len(dok)
        ' The Binary compare makes the match case-sensitive, so the header must be upper-case
        ' TOWARY, directly after a CRLF and an opening quote.
        If InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARY" & Chr(34), CompareMethod.Binary) > 0 Then start_sekcji = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARY" & Chr(34), CompareMethod.Binary) - 1

        ' start_sekcji is the marker's 1-based position minus 1, so the kept text begins with the
        ' marker's closing quote. The content itself is found later by [ZAWARTOSC]. Without the
        ' section start_sekcji stays Len(dok) and no text is kept.
        dok = Mid(dok, start_sekcji + Len("[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARY" & Chr(34))).Trim()
        Dim bbb As Integer = 0
        ' This list alone takes the first listed name found anywhere in the rest of the text, even
        ' past a nearer section, so the nearest header found after it sets the end.
        If InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "KONTRAHENCI" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "KONTRAHENCI" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "GRUPYKONTRAHENTOW" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "GRUPYKONTRAHENTOW" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "CECHYKONTRAHENTOW" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "CECHYKONTRAHENTOW" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARY" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARY" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "CENNIK" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "CENNIK" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "GRUPYTOWAROW" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "GRUPYTOWAROW" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "CECHYTOWAROW" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "CECHYTOWAROW" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "PRACOWNICY" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "PRACOWNICY" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "URZEDY" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "URZEDY" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "IDENTYFIKATORYPLATNOSCI" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "IDENTYFIKATORYPLATNOSCI" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DATYZAKONCZENIA" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DATYZAKONCZENIA" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "NUMERYIDENTYFIKACYJNENABYWCOW" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "NUMERYIDENTYFIKACYJNENABYWCOW" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "PRZYCZYNYKOREKT" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "PRZYCZYNYKOREKT" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DODATKOWEKONTRAHENTOW" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DODATKOWEKONTRAHENTOW" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DODATKOWETOWAROW" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DODATKOWETOWAROW" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DOKUMENTYFISKALNEVAT" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DOKUMENTYFISKALNEVAT" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "OPLATYDODATKOWE" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "OPLATYDODATKOWE" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "OPLATYSPECJALNE" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "OPLATYSPECJALNE" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "WYMAGALNOSCMPP" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "WYMAGALNOSCMPP" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARYKODYCN" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARYKODYCN" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARYGRUPYJPKVAT" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "TOWARYGRUPYJPKVAT" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DOKUMENTYZNACZNIKIJPKVAT" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DOKUMENTYZNACZNIKIJPKVAT" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DOSTAWYMARZOWEDLAFM" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DOSTAWYMARZOWEDLAFM" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "OPLATACUKROWA" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "OPLATACUKROWA" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "SPECYFIKACJATOWAROWAWSTO" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "SPECYFIKACJATOWAROWAWSTO" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "PLATNOSCI" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "PLATNOSCI" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "INFORMACJEWSTO" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "INFORMACJEWSTO" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "STAWKIVATZAGRANICZNE" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "STAWKIVATZAGRANICZNE" & Chr(34), CompareMethod.Binary) - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DATYUJECIAKOREKT" & Chr(34), CompareMethod.Binary) > 0 Then
            bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34) & "DATYUJECIAKOREKT" & Chr(34), CompareMethod.Binary) - 1
        End If
        ' The section ends at the nearest following header of any name, or at the end of the text.
        bbb = InStr(dok, "[NAGLOWEK]" & vbCrLf & Chr(34), CompareMethod.Binary) - 1
        ' InStr gives 0 when no further header exists, so bbb becomes -1 here and the section runs
        ' to the end of the text.
        If bbb < 0 Then bbb = Len(dok)
        ' bbb is zero-based, so this keeps everything up to but not including the next header.
        Dim towary As String = Mid(dok, 1, bbb).Trim()
        ' Skips the section's own header fields, so only the rows after the [ZAWARTOSC] marker
        ' remain.
        towary = Mid(towary, InStr(towary, "[ZAWARTOSC]", CompareMethod.Binary) + Len("[ZAWARTOSC]")).Trim()

        ' The separator passed to JK_Split is seven commas followed by CRLF. The loop below treats
        ' each resulting piece as one product row.
        Dim wiers() As String = JK_Bibliotekax_4.Module_JK_Funkcje.JK_Split(towary, ",,,,,,," & vbCrLf, StringSplitOptions.None)

        Dim ToWiersz As New JK_Bibliotekax_4.JK_Struktury.Towary_Class
        ' Maps a field name to its zero-based column. Each layout branch fills all eight names, so
        ' every lookup in the loop finds its key.
        Dim mapowania__indexes As New Dictionary(Of String, Integer)

        ' Positions are zero-based columns of the row after the comma handling below. nagl(1) and
        ' nagl(3) are the second and fourth info values, quotes included. With no matching layout
        ' no product is read.
        If nagl(0) = "[INFO]" & Chr(34) & "1.05.1" & Chr(34) And nagl(1) = "3" And nagl(3) = "" & Chr(34) & "IdoSell Shop" & Chr(34) Then

            ' Layout for info version 1.05.1 from IdoSell Shop, where the catalogue number sits
            ' next to the code at column 2 and the unit at column 9.
            mapowania__indexes.Add("EAN", 3)
            mapowania__indexes.Add("JM", 9)
            mapowania__indexes.Add("KodTowaru", 1)
            mapowania__indexes.Add("Nazwa", 4)
            mapowania__indexes.Add("NrKatalogowy", 2)
            mapowania__indexes.Add("Opis", 5)
            mapowania__indexes.Add("PKWIU", 8)
            mapowania__indexes.Add("StawkaVAT", 10)
        ElseIf nagl(0) = "[INFO]" & Chr(34) & "1.11" & Chr(34) And (nagl(1) = "0" Or nagl(1) = "3") And nagl(3) = "" & Chr(34) & "Subiekt GT" & Chr(34) Then

            ' Layout for info version 1.11 from Subiekt GT, taken with 0 or 3 as the second info
            ' value. Here the unit and catalogue number lie further right, at columns 16 and 23.
            mapowania__indexes.Add("EAN", 3)
            mapowania__indexes.Add("JM", 16)
            mapowania__indexes.Add("KodTowaru", 1)
            mapowania__indexes.Add("Nazwa", 4)
            mapowania__indexes.Add("NrKatalogowy", 23)
            mapowania__indexes.Add("Opis", 5)
            mapowania__indexes.Add("PKWIU", 8)
            mapowania__indexes.Add("StawkaVAT", 10)
        Else
            ' No known layout: no column can be told, so no product is read.
            Return ToWiersz
        End If

        ' Every row yields one product, even a short or blank one, because a failed column read
        ' below is caught rather than skipping the row.
        For Each Wiersz_glowny As String In wiers

            ' A comma-quote-comma-quote run is shortened to quote-comma-quote before the boundary
            ' marking.
            Dim Wiersz_new As String = Wiersz_glowny.ToString.Replace("" & Chr(44) & Chr(34) & Chr(44) & Chr(34) & "", Chr(34) & Chr(44) & Chr(34))
            ' Commas that touch a quote are field boundaries and become ^. For example, 1,"A,B",3
            ' becomes 1^"A,B"^3, which splits into 1, "A,B" and 3.
            Wiersz_new = Wiersz_new.ToString.Replace("" & Chr(34) & Chr(44) & "", Chr(34) & "^").Replace("" & Chr(44) & Chr(34) & "", "^" & Chr(34))

            Dim wiers_new() As String = Wiersz_new.ToString.Split("^")
            Wiersz_new = ""
            Dim index As Integer = 0
            Dim sBuilder__wiersz_new As New Text.StringBuilder
            For Each wiersz_i As String In wiers_new
                ' Only pieces holding a quote are quoted values. Their inner commas turn into
                ' spaces, so "A,B" becomes "A B" and survives the comma split at the end. Unquoted
                ' pieces such as 1,2 keep their commas as real separators.
                If InStr(wiersz_i, Chr(34), CompareMethod.Binary) > 0 Then
                    If InStr(wiersz_i, "" & Chr(44) & "", CompareMethod.Binary) > 0 Then
                        wiersz_i = wiersz_i.Replace("" & Chr(44) & "", " ")
                    End If
                End If
                ' Each piece gets a trailing comma, so the rebuilt row ends with a comma and the
                ' final split yields one extra empty field. For example, 1,"A B",3, splits into 1,
                ' A B, 3 and an empty field.
                sBuilder__wiersz_new.Append(wiersz_i & "" & Chr(44) & "")
                index += 1
                ' Every 100 pieces the form's message queue is pumped so the UI does not freeze on
                ' very long rows.
                If index >= 100 Then
                    index = 0
                    Application.DoEvents()
                End If
            Next
            Wiersz_new = sBuilder__wiersz_new.ToString()
            ' All quotes are dropped only after the commas have been protected, so values come out
            ' unquoted.
            Wiersz_new = Wiersz_new.ToString.Replace(Chr(34), "")

            Wiersz_new = Wiersz_new.Trim

            ' A CRLF inside a value becomes a single space: CR turns into a space and LF is
            ' removed.
            Dim pola_wiersza() As String = (Wiersz_new.Replace(vbCr, " ").Replace(vbLf, "")).Split(",")
            Dim ToTowar As New JK_Bibliotekax_4.JK_Struktury.Towary_Class.Towar_Class

            ' A row with fewer columns than a mapped index throws here. The catch keeps the fields
            ' already set, and the product is still added below.
            Try
                ' The helper returns the index as an Object, and the array access converts it to
                ' an integer through late binding.
                ToTowar.EAN = pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "EAN")).Trim()
                ToTowar.JM = Oddaj_Mapowanie_JM(pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "JM")), "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False).Trim()
                ToTowar.KodTowaru = pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "KodTowaru")).Trim()
                ToTowar.Nazwa = pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "Nazwa")).Trim()
                ToTowar.NrKatalogowy = pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "NrKatalogowy")).Trim()
                ToTowar.Opis = pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "Opis")).Trim()
                ToTowar.PKWIU = pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "PKWIU")).Trim()
                ' A dot decimal separator is turned into a comma, so 8.5 becomes 8,5. An empty
                ' rate gives 0. IIf evaluates both branches, so the column is read twice either
                ' way.
                ToTowar.StawkaVAT = IIf(pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "StawkaVAT")).Trim.Replace(Chr(46), Chr(44)) = "", 0, pola_wiersza(mapowania_elementy_oddaj_byKEY(mapowania__indexes, "StawkaVAT")).Trim.Replace(Chr(46), Chr(44)))
                ToTowar.StawkaVAT_FLAGA = Sprawdz_Flage_VAT(ToTowar.Stawka_VAT)
                Oo()
            Catch ex As Exception
                Oo()
            End Try

            ' Reached for every row whether or not the Try finished, so partly filled products are
            ' added too.
            ToWiersz.DodajTowar(ToTowar)
        Next
        Return ToWiersz
    End Function

    ''' <summary>
    ''' Looks up the column for _Key in the dictionary through a late-bound TryGetValue and, when
    ''' the index is not negative, writes that row cell into _Obiekt through ByRef. An index beyond
    ''' the row array throws, and the catch leaves _Obiekt unchanged.
    ''' </summary>
    Private Sub mapowania_elementy_USTAW_byKEY(ByRef _Obiekt As Object, ByRef Kolumny_Wiersza() As String, ByRef _Dictionary As Object, _Key As String)
        Dim e As Integer
        Try
            _Dictionary.TryGetValue(_Key, e)
            If e > -1 Then
                _Obiekt = Kolumny_Wiersza(e)
            End If
        Catch ex As Exception
            Oo()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the column index stored for _Key, filled by the late-bound TryGetValue through ByRef
    ''' e. If the call fails, the catch returns e as it stood, still Nothing when it was never set.
    ''' </summary>
    Private Function mapowania_elementy_oddaj_byKEY(ByRef _Dictionary As Object, _Key As String) As Object
        Dim e As Object = Nothing
        Try
            _Dictionary.TryGetValue(_Key, e)
        Catch ex As Exception
            Oo()
        End Try
        Return e
    End Function

End Module
