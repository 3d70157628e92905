' Reads a text export made of an [INFO] header and [NAGLOWEK]/[ZAWARTOSC] sections, and turns the
' FZ, FS, RS, PA and KFS documents in it into a Dokumenty_HA_Class collection. The text is cut
' before the first recognised non-document section and split at each [NAGLOWEK]. Each kept
' document has the commas inside its quoted values turned into spaces and its quotes stripped, so
' that plain comma splitting finds the columns. Header fields fill a Dokument_HA_Class, and each
' line of the [ZAWARTOSC] part becomes a position, filled from _Towary when its product code is
' known there. The payer comes from the file's [INFO] header, so every document in one file shares
' it, and _Podmioty is consulted only when that header's tax number is empty. Column positions
' depend on the version in [INFO] (1.11, or 1.05/1.05.1, with a second field of 3); errors and
' unknown versions go to oo(), and the partly filled document is still added.
Imports System.Text
Imports JK_Bibliotekax_4.JK_Files
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.JK_Printery_woknie
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.XML_Drivers_Module

Partial Public Module JK_Module_XML2OPT_PZ

#Region "FUNKCJE EPP"
    Private Function EPP_Dokumenty_Rozpoznaj(dok As String, _Podmioty As JK_Bibliotekax_4.JK_Struktury.Podmioty_Class, _Towary As Towary_Class) As JK_Bibliotekax_4.JK_Struktury.Dokumenty_HA_Class
        Dim jajo As Integer = Len(dok)
        ' The first name in this list that occurs anywhere wins, not the one that comes earliest
        ' in the file. Document sections after the chosen header are never read. With none of
        ' them the documents run to the end of the text.
        If InStr(dok, "[NAGLOWEK]" & vbCrLf & """KONTRAHENCI""") > 0 Then
            ' InStr is 1-based, so subtracting one gives the count of characters before the
            ' header, which Mid below uses as a length.
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """KONTRAHENCI""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """GRUPYKONTRAHENTOW""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """GRUPYKONTRAHENTOW""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """CECHYKONTRAHENTOW""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """CECHYKONTRAHENTOW""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """TOWARY""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """TOWARY""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """CENNIK""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """CENNIK""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """GRUPYTOWAROW""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """GRUPYTOWAROW""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """CECHYTOWAROW""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """CECHYTOWAROW""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """PRACOWNICY""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """PRACOWNICY""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """URZEDY""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """URZEDY""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """IDENTYFIKATORYPLATNOSCI""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """IDENTYFIKATORYPLATNOSCI""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """DATYZAKONCZENIA""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """DATYZAKONCZENIA""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """NUMERYIDENTYFIKACYJNENABYWCOW""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """NUMERYIDENTYFIKACYJNENABYWCOW""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """PRZYCZYNYKOREKT""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """PRZYCZYNYKOREKT""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """DODATKOWEKONTRAHENTOW""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """DODATKOWEKONTRAHENTOW""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """DODATKOWETOWAROW""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """DODATKOWETOWAROW""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """DOKUMENTYFISKALNEVAT""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """DOKUMENTYFISKALNEVAT""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """OPLATYDODATKOWE""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """OPLATYDODATKOWE""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """OPLATYSPECJALNE""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """OPLATYSPECJALNE""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """WYMAGALNOSCMPP""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """WYMAGALNOSCMPP""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """TOWARYKODYCN""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """TOWARYKODYCN""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """TOWARYGRUPYJPKVAT""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """TOWARYGRUPYJPKVAT""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """DOKUMENTYZNACZNIKIJPKVAT""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """DOKUMENTYZNACZNIKIJPKVAT""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """DOSTAWYMARZOWEDLAFM""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """DOSTAWYMARZOWEDLAFM""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """OPLATACUKROWA""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """OPLATACUKROWA""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """SPECYFIKACJATOWAROWAWSTO""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """SPECYFIKACJATOWAROWAWSTO""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """PLATNOSCI""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """PLATNOSCI""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """INFORMACJEWSTO""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """INFORMACJEWSTO""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """STAWKIVATZAGRANICZNE""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """STAWKIVATZAGRANICZNE""") - 1
        ElseIf InStr(dok, "[NAGLOWEK]" & vbCrLf & """DATYUJECIAKOREKT""") > 0 Then
            jajo = InStr(dok, "[NAGLOWEK]" & vbCrLf & """DATYUJECIAKOREKT""") - 1
        End If
        ' baza keeps only the text before the chosen non-document header, or all of dok when none
        ' was found.
        Dim baza As String = Mid(dok, 1, jajo)
        ' Drops the [INFO] block, so baza starts at the first [NAGLOWEK] line whose next line
        ' opens with a quote.
        baza = Mid(baza, InStr(baza, "[NAGLOWEK]" & vbCrLf & """"))
        '-------------------------
        Dim naglowek As String = Mid(dok, 1, InStr(dok, "[NAGLOWEK]" & vbCrLf & """") - 1)
        ' Removing line breaks glues [INFO] to the quoted version that follows it. That is why
        ' podziel(0) is later compared with [INFO]"1.11" as one item.
        naglowek = naglowek.Replace(vbCrLf, "").Replace(vbCr, "").Replace(vbLf, "")
        ' Splits only at commas outside quotes, so a comma inside a name or address keeps
        ' indexes 6 to 11 in place.
        Dim podziel() As String = Text.RegularExpressions.Regex.Split(naglowek, ",(?=(?:[^""]*""[^""]*"")*[^""]*$)")
        '-----------------------
        Dim dopuszczone_nazwy As New ArrayList
        ' The quotes are part of each name because the type field is compared before the quotes
        ' are stripped from the document text.
        dopuszczone_nazwy.AddRange({"""FZ""", """FS""", """RS""", """PA""", """KFS"""})
        '------------------------------------------------------------------------
        Dim podziel_dokumenty() As String = baza.Split(New String() {"[NAGLOWEK]"}, StringSplitOptions.None)
        Dim dokumenty_HA As New JK_Bibliotekax_4.JK_Struktury.Dokumenty_HA_Class 'Dokument HA Class
        Dim i As Integer = 0
        ' Item 0 of the split is the empty text before baza's leading [NAGLOWEK], so the loop
        ' starts at index 1 and ends at the last index.
        Do Until i >= (podziel_dokumenty.Length - 1)
            i = i + 1
            Dim pojedynczy_dokument As String
            pojedynczy_dokument = podziel_dokumenty(i)
            ' The first comma-separated item is the document type, still quoted. Trim removes the
            ' line break that follows [NAGLOWEK], and ToUpper lets a lowercase type match as well.
            If dopuszczone_nazwy.IndexOf(pojedynczy_dokument.Split(",")(0).Trim.ToUpper) > -1 Then
                '--------------------------
                pojedynczy_dokument = pojedynczy_dokument.ToString.Replace(",""," & """", """," & """")
                ' Marks each quote-comma and comma-quote boundary with ^. For example, 1,"abc,
                ' def",2 becomes 1^"abc, def"^2, so the comma inside the quoted value is not
                ' touched.
                pojedynczy_dokument = pojedynczy_dokument.ToString.Replace("""" & ",", """^").Replace("," & """", "^""") 'Podmieniam


                ' Splitting at ^ leaves each quoted value as its own element. In the example the
                ' elements are 1, "abc, def" and 2.
                Dim elementy() As String = pojedynczy_dokument.ToString.Split("^")
                pojedynczy_dokument = ""
                ' Counts elements so that the UI message pump runs once per 100 of them during
                ' long documents.
                Dim licznikbezpieczenstwa As Integer = 0
                Dim bufor_tekst As New Text.StringBuilder
                For Each el In elementy
                    ' An element holding both a quote and a comma is a quoted value with commas
                    ' inside. Those commas become spaces, so "abc, def" turns into "abc  def" and
                    ' no longer splits into two columns.
                    If InStr(el, """") > 0 AndAlso InStr(el, ",") > 0 Then
                        el = el.Replace(",", " ")
                    End If
                    ' The appended comma puts back the separator that ^ replaced. One extra comma
                    ' ends up after the last element.
                    bufor_tekst.Append(el & ",")
                    licznikbezpieczenstwa += 1
                    ' Application.DoEvents processes pending window messages, so the form stays
                    ' responsive while a large document is rebuilt.
                    If licznikbezpieczenstwa >= 100 Then
                        licznikbezpieczenstwa = 0
                        Application.DoEvents()
                    End If
                Next
                pojedynczy_dokument = bufor_tekst.ToString
                ' All quotes go here, so every later field value is read without quotes.
                pojedynczy_dokument = pojedynczy_dokument.ToString.Replace("""", "")
                pojedynczy_dokument = pojedynczy_dokument.Trim
                '---------------
                Dim czesc_zasadnicza As Integer = InStr(pojedynczy_dokument, "[ZAWARTOSC]")
                ' With no [ZAWARTOSC] the position is 0 and the text is empty. Reading any header
                ' index then throws inside the Try below.
                Dim czesc_zasadnicza_tekst As String = Mid(pojedynczy_dokument, 1, czesc_zasadnicza)

                ' Trim strips the line break at the front, so index 0 holds the bare document
                ' type, such as FZ.
                Dim czesc_zasadnicza_podzial() As String = czesc_zasadnicza_tekst.Trim.Split(",")

                Dim dokument As New JK_Bibliotekax_4.JK_Struktury.Dokument_HA_Class
                Try
                    'Zapisywanie templatki dokumentu
                    If (podziel(0) = "[INFO]" & """1.11""" And podziel(1) = "3") Then
                        ' The payer's tax number is [INFO] field 10. When that is empty, the
                        ' contractor whose code is in field 11 is looked up in _Podmioty and its
                        ' full tax number is used.
                        If podziel(10).Trim.Replace("""", "").Trim <> "" Then
                            dokument.Platnik.NIP_rozbij_na_NIP_i_kraj(podziel(10).Trim.Replace("""", "").Trim)
                        Else
                            dokument.Platnik.NIP_rozbij_na_NIP_i_kraj(_Podmioty.OddajPodmiot_by_Kod(podziel(11).Trim.Replace("""", "").Trim()).Nip_Pelny)
                        End If
                        ' Fields 6 to 9 of [INFO] are the payer's name, city, postal code and
                        ' street.
                        dokument.Platnik.Nazwa_rozbij_na_123(podziel(6).Trim.Replace("""", "").Trim)
                        dokument.Platnik.Adres.Ulica = podziel(9).Trim.Replace("""", "").Trim
                        dokument.Platnik.Adres.KodPocztowy = podziel(8).Trim.Replace("""", "").Trim
                        dokument.Platnik.Adres.Miasto = podziel(7).Trim.Replace("""", "").Trim
                        ' A date field is read from its first eight characters as yyyyMMdd and
                        ' rebuilt as yyyy-MM-dd for CDate. Field 22 feeds both the document and
                        ' the operation date, and field 21 feeds the issue date. An empty field
                        ' gives "--", which makes CDate throw and leaves the later fields unset.
                        dokument.Data_Dokumentu = CDate(Mid(czesc_zasadnicza_podzial(22).Trim, 1, 4) & "-" & Mid(czesc_zasadnicza_podzial(22).Trim, 5, 2) & "-" & Mid(czesc_zasadnicza_podzial(22).Trim, 7, 2))
                        dokument.Data_Operacji = CDate(Mid(czesc_zasadnicza_podzial(22).Trim, 1, 4) & "-" & Mid(czesc_zasadnicza_podzial(22).Trim, 5, 2) & "-" & Mid(czesc_zasadnicza_podzial(22).Trim, 7, 2))
                        dokument.Data_Wystawienia = CDate(Mid(czesc_zasadnicza_podzial(21).Trim, 1, 4) & "-" & Mid(czesc_zasadnicza_podzial(21).Trim, 5, 2) & "-" & Mid(czesc_zasadnicza_podzial(21).Trim, 7, 2))
                        dokument.DDf_Symbol = czesc_zasadnicza_podzial(0).Trim
                        ' Field 33 is the payment form. It is mapped through the
                        ' Kasa^gotówka#Bank^przelew pair list, with przelew passed as the
                        ' fallback.
                        dokument.FormaPlat = Oddaj_Mapowanie_Formy_Platnosci(czesc_zasadnicza_podzial(33).Trim, "przelew", "Mapowanie form platności <Kasa^gotówka#Bank^przelew>", "Kasa^gotówka#Bank^przelew", False)
                        ' In version 1.11 the full number is field 9. The 1.05 branch reads field
                        ' 4 instead.
                        dokument.NumerPelny = czesc_zasadnicza_podzial(9).Trim
                        ' Dots become commas before CDbl, which parses with the current culture. A
                        ' value such as 123.45 is therefore read correctly only where the comma is
                        ' the decimal separator. Field 29 is gross, 27 is net and 28 is VAT.
                        dokument.RazemBrutto = CDbl(czesc_zasadnicza_podzial(29).Trim.Replace(".", ","))
                        dokument.RazemNetto = CDbl(czesc_zasadnicza_podzial(27).Trim.Replace(".", ","))
                        dokument.RazemVAT = CDbl(czesc_zasadnicza_podzial(28).Trim.Replace(".", ","))
                        ' The due date is field 34, and the currency code is field 46.
                        dokument.Termin = CDate(Mid(czesc_zasadnicza_podzial(34).Trim, 1, 4) & "-" & Mid(czesc_zasadnicza_podzial(34).Trim, 5, 2) & "-" & Mid(czesc_zasadnicza_podzial(34).Trim, 7, 2))
                        dokument.Waluta = czesc_zasadnicza_podzial(46).Trim

                    ElseIf ((podziel(0) = "[INFO]" & """1.05""") Or (podziel(0) = "[INFO]" & """1.05.1""")) And podziel(1) = "3" Then
                        If podziel(10).Trim.Replace("""", "").Trim <> "" Then
                            dokument.Platnik.NIP_rozbij_na_NIP_i_kraj(podziel(10).Trim.Replace("""", "").Trim)
                        Else
                            dokument.Platnik.NIP_rozbij_na_NIP_i_kraj(_Podmioty.OddajPodmiot_by_Kod(podziel(11).Trim.Replace("""", "").Trim()).Nip_Pelny)
                        End If
                        dokument.Platnik.Nazwa_rozbij_na_123(podziel(6).Trim.Replace("""", "").Trim)
                        dokument.Platnik.Adres.Ulica = podziel(9).Trim.Replace("""", "").Trim
                        dokument.Platnik.Adres.KodPocztowy = podziel(8).Trim.Replace("""", "").Trim
                        dokument.Platnik.Adres.Miasto = podziel(7).Trim.Replace("""", "").Trim
                        dokument.Data_Dokumentu = CDate(Mid(czesc_zasadnicza_podzial(22).Trim, 1, 4) & "-" & Mid(czesc_zasadnicza_podzial(22).Trim, 5, 2) & "-" & Mid(czesc_zasadnicza_podzial(22).Trim, 7, 2))
                        dokument.Data_Operacji = CDate(Mid(czesc_zasadnicza_podzial(22).Trim, 1, 4) & "-" & Mid(czesc_zasadnicza_podzial(22).Trim, 5, 2) & "-" & Mid(czesc_zasadnicza_podzial(22).Trim, 7, 2))
                        dokument.Data_Wystawienia = CDate(Mid(czesc_zasadnicza_podzial(21).Trim, 1, 4) & "-" & Mid(czesc_zasadnicza_podzial(21).Trim, 5, 2) & "-" & Mid(czesc_zasadnicza_podzial(21).Trim, 7, 2))
                        dokument.DDf_Symbol = czesc_zasadnicza_podzial(0).Trim
                        dokument.FormaPlat = Oddaj_Mapowanie_Formy_Platnosci(czesc_zasadnicza_podzial(33).Trim, "przelew", "Mapowanie form platności <Kasa^gotówka#Bank^przelew>", "Kasa^gotówka#Bank^przelew", False)
                        ' Field 4 holds the full number in 1.05 and 1.05.1.
                        dokument.NumerPelny = czesc_zasadnicza_podzial(4).Trim
                        dokument.RazemBrutto = CDbl(czesc_zasadnicza_podzial(29).Trim.Replace(".", ","))
                        dokument.RazemNetto = CDbl(czesc_zasadnicza_podzial(27).Trim.Replace(".", ","))
                        dokument.RazemVAT = CDbl(czesc_zasadnicza_podzial(28).Trim.Replace(".", ","))
                        dokument.Termin = CDate(Mid(czesc_zasadnicza_podzial(34).Trim, 1, 4) & "-" & Mid(czesc_zasadnicza_podzial(34).Trim, 5, 2) & "-" & Mid(czesc_zasadnicza_podzial(34).Trim, 7, 2))
                        dokument.Waluta = czesc_zasadnicza_podzial(46).Trim

                    Else
                        'Jakas wersja nieznana dla mnie!!!!
                        oo()
                    End If

                Catch ex As Exception
                    ' A failure leaves every field set before it in place, and the document is
                    ' still added below.
                    oo()
                End Try
                '-----------------------
                Dim czesc_zasadnicza_xyz As Integer = InStr(pojedynczy_dokument, "[ZAWARTOSC]")

                ' From the marker to the end of the document. Mid needs a start of at least 1, so
                ' a kept document without [ZAWARTOSC] throws here, outside any Try.
                Dim czesc_zasadnicza_tekst_xyz As String = Mid(pojedynczy_dokument, czesc_zasadnicza_xyz)
                '-----------------------------------------------------------

                Dim sekcjaxyz As New ArrayList
                ' Splitting at CR leaves each following line starting with its LF. Trim in the
                ' length test ignores it, and item 0 of a position keeps it but is never read.
                sekcjaxyz.AddRange(czesc_zasadnicza_tekst_xyz.Split(vbCr))
                For u As Integer = sekcjaxyz.Count - 1 To 0 Step -1
                    ' Lines under 30 characters after trimming are dropped. This removes the
                    ' [ZAWARTOSC] marker line and blank lines, but would also drop a genuine
                    ' position line that short.
                    If sekcjaxyz(u).Trim.Length < 30 Then
                        sekcjaxyz.RemoveAt(u)
                        Continue For
                    End If
                Next

                For Each _sekcjaxyz As String In sekcjaxyz
                    Dim pozycja_dokumentu As String = _sekcjaxyz
                    ' After the cleanup above, no quotes and no commas inside values remain, so a
                    ' plain comma split lines up with the columns.
                    Dim pozycja_dokumentu_podzial() As String = pozycja_dokumentu.Split(",") 'Podział pojedynczej pozycji

                    Dim pozycja_dokumentu_struktura As New JK_Bibliotekax_4.JK_Struktury.Dokument_HA_Class.Pozycja_HA 'pozycja dok
                    Try
                        'Zapisywanie pozycji dokumentu
                        If (podziel(0) = "[INFO]" & """1.11""" And podziel(1) = "3") Then
                            ' Column 2 is the product code. A product counts as found when the
                            ' returned object has a KodTowaru.
                            Dim towar_xyz As Towary_Class.Towar_Class = _Towary.OddajTowar_KOD(pozycja_dokumentu_podzial(2).Trim)
                            ' The price is column 16 divided by the quantity in column 10, rounded
                            ' to 4 places away from zero; for example, 100.00 over 3 gives
                            ' 33.3333. A zero quantity gives Infinity or NaN from Double division
                            ' instead of an exception.
                            pozycja_dokumentu_struktura.CenaWWD = Math.Round(CDbl(pozycja_dokumentu_podzial(16).Trim.Replace(".", ",")) / CDbl(pozycja_dokumentu_podzial(10).Trim.Replace(".", ",")), 4, MidpointRounding.AwayFromZero)
                            pozycja_dokumentu_struktura.Ilosc = CDbl(pozycja_dokumentu_podzial(10).Trim.Replace(".", ","))
                            ' A found product supplies the EAN, unit, code, name, VAT rate and
                            ' catalog number. Otherwise the line's own columns are used.
                            If IsNothing(towar_xyz.KodTowaru) = False Then
                                pozycja_dokumentu_struktura.EAN = towar_xyz.EAN
                                ' The unit is mapped through the pair list PCE^SZT#L^LITR#L.^LITR,
                                ' with szt passed as the fallback.
                                pozycja_dokumentu_struktura.JM = Oddaj_Mapowanie_JM(If(towar_xyz.JM, ""), "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                pozycja_dokumentu_struktura.KodTowaru = towar_xyz.KodTowaru
                                pozycja_dokumentu_struktura.Nazwa = towar_xyz.Nazwa
                                pozycja_dokumentu_struktura.StawkaVAT = towar_xyz.StawkaVAT
                                pozycja_dokumentu_struktura.StawkaVAT_FLAGA = CType(Sprawdz_Flage_VAT(pozycja_dokumentu_struktura.StawkaVAT), JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum)
                                pozycja_dokumentu_struktura.NrKatalogowy = towar_xyz.NrKatalogowy
                            Else
                                ' Without a catalog match, the unit comes from column 9, and the
                                ' VAT rate from column 15. The flag is derived from that rate.
                                pozycja_dokumentu_struktura.JM = Oddaj_Mapowanie_JM(pozycja_dokumentu_podzial(9).Trim, "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                pozycja_dokumentu_struktura.KodTowaru = pozycja_dokumentu_podzial(2).Trim
                                ' The code doubles as the name, since the line gives no separate
                                ' name column here.
                                pozycja_dokumentu_struktura.Nazwa = pozycja_dokumentu_podzial(2).Trim
                                pozycja_dokumentu_struktura.StawkaVAT = CDbl(pozycja_dokumentu_podzial(15).Trim.Replace(".", ","))
                                pozycja_dokumentu_struktura.StawkaVAT_FLAGA = CType(Sprawdz_Flage_VAT(pozycja_dokumentu_struktura.StawkaVAT), JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum)
                            End If
                            ' The description is column 21 followed by column 20 on a new line.
                            ' The outer Trim removes the break when either column is empty.
                            pozycja_dokumentu_struktura.Opis = (pozycja_dokumentu_podzial(21).Trim & vbCrLf & pozycja_dokumentu_podzial(20).Trim).Trim
                        ElseIf ((podziel(0) = "[INFO]" & """1.05""") Or (podziel(0) = "[INFO]" & """1.05.1""")) And podziel(1) = "3" Then
                            ' As in 1.11, a product found in the catalog gives the name, unit, VAT
                            ' rate and catalog number.
                            Dim towar_xyz As Towary_Class.Towar_Class = _Towary.OddajTowar_KOD(pozycja_dokumentu_podzial(2).Trim)
                            pozycja_dokumentu_struktura.CenaWWD = Math.Round(CDbl(pozycja_dokumentu_podzial(16).Trim.Replace(".", ",")) / CDbl(pozycja_dokumentu_podzial(10).Trim.Replace(".", ",")), 4, MidpointRounding.AwayFromZero)
                            ' Unlike the 1.11 branch, the EAN is copied before the found-check, so
                            ' it is taken from whatever object the lookup returned.
                            pozycja_dokumentu_struktura.EAN = towar_xyz.EAN
                            pozycja_dokumentu_struktura.Ilosc = CDbl(pozycja_dokumentu_podzial(10).Trim.Replace(".", ","))
                            If IsNothing(towar_xyz.KodTowaru) = False Then
                                pozycja_dokumentu_struktura.JM = Oddaj_Mapowanie_JM(If(towar_xyz.JM, ""), "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                pozycja_dokumentu_struktura.KodTowaru = towar_xyz.KodTowaru
                                pozycja_dokumentu_struktura.Nazwa = towar_xyz.Nazwa
                                pozycja_dokumentu_struktura.StawkaVAT = towar_xyz.StawkaVAT
                                pozycja_dokumentu_struktura.StawkaVAT_FLAGA = CType(Sprawdz_Flage_VAT(pozycja_dokumentu_struktura.StawkaVAT), JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum)
                                pozycja_dokumentu_struktura.NrKatalogowy = towar_xyz.NrKatalogowy
                            Else
                                pozycja_dokumentu_struktura.JM = Oddaj_Mapowanie_JM(pozycja_dokumentu_podzial(9).Trim, "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                pozycja_dokumentu_struktura.KodTowaru = pozycja_dokumentu_podzial(2).Trim
                                pozycja_dokumentu_struktura.Nazwa = pozycja_dokumentu_podzial(2).Trim
                                pozycja_dokumentu_struktura.StawkaVAT = CDbl(pozycja_dokumentu_podzial(15).Trim.Replace(".", ","))
                                pozycja_dokumentu_struktura.StawkaVAT_FLAGA = CType(Sprawdz_Flage_VAT(pozycja_dokumentu_struktura.StawkaVAT), JK_Bibliotekax_4.JK_Struktury.StawkaVAT_Flaga_Enum)
                            End If
                            pozycja_dokumentu_struktura.Opis = (pozycja_dokumentu_podzial(21).Trim & vbCrLf & pozycja_dokumentu_podzial(20).Trim).Trim
                        End If
                    Catch ex As Exception
                        ' The position keeps the fields set before the failure and is still added
                        ' below.
                        oo()
                    End Try
                    ' Each line that passed the length filter becomes one position, filled or not.
                    dokument.DodajPozycje(pozycja_dokumentu_struktura)
                Next
                '----koniec pozycji
                dokumenty_HA.AddNew(dokument)
                ' Lets pending window messages run after each document is added.
                Application.DoEvents()
            End If
        Loop
        '---------------------------------------------------------------------
        Return dokumenty_HA
    End Function
#End Region

End Module
