' Turns three supplier invoice formats into the shared JK_Dokument model: a text format read by
' helper recognizers into goods, contractors and documents, a semicolon-separated TOPTEL export,
' and an E-Smart XML invoice. Each function fills the JK_Dokument header and lines, adds the
' result to JK_Dokumenty, relabels and enables the save buttons on Form1, and returns a success
' flag. With Czy_Test set, no messages are shown and the result tells whether any line was read;
' outside test mode success returns True even with no lines. On an exception each function hides
' the progress window, reports the error unless testing, and replaces JK_Dokument with a new empty
' _Dokument.
Imports System.Xml

Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_Komunikat

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Reads goods and contractors first, because the document recognizer takes both as input. It
    ''' then copies each recognized document's payer, header and lines into JK_Dokument and adds
    ''' every document to JK_Dokumenty.
    ''' </summary>
    Public Function Subiekt_EPP(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Jest_Dok As Boolean = False
        ' Each document starts from the document as the caller seeded it (symbol, kind, type).
        Dim Dokument_Wzor As _Dokument = JK_Dokument

        ' DoEvents lets the label repaint before the parsing below keeps the UI thread busy.
        JK_Progres.Label.Text = "Wczytywanie danych..."
        Application.DoEvents()


        Try
            Dim JK_Towary As Towary_Class = EPP_Towary_Rozpoznaj(dok)
            Dim JK_Kontrahenci As Podmioty_Class = EPP_Kontrahenci_Rozpoznaj(dok)
            Dim Dokumenty_HA As Dokumenty_HA_Class = EPP_Dokumenty_Rozpoznaj(dok, JK_Kontrahenci, JK_Towary)

            If IsNothing(Dokumenty_HA.Dokumenty_HA) = False Then
                ' Every document in the file gets a fresh JK_Dokument, so the totals below, which
                ' use +=, start from zero.
                For Each Dokument_HA As Dokument_HA_Class In Dokumenty_HA.Dokumenty_HA
                    JK_Dokument = Dokument_Wzor

                    ' Nagłówki
                    JK_Dokument.Naglowek.Podmiot.Nazwa = Dokument_HA.Platnik.Nazwa
                    ' Only the street goes into Adres; postcode and city have their own fields.
                    JK_Dokument.Naglowek.Podmiot.Adres = Dokument_HA.Platnik.Adres.Ulica
                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = Dokument_HA.Platnik.Adres.KodPocztowy
                    JK_Dokument.Naglowek.Podmiot.Miasto = Dokument_HA.Platnik.Adres.Miasto
                    JK_Dokument.Naglowek.Podmiot.Nip = Dokument_HA.Platnik.Nip
                    JK_Dokument.Naglowek.Podmiot.NipKraj = Dokument_HA.Platnik.Nip_Kraj

                    JK_Dokument.Naglowek.NumerObcy = Dokument_HA.NumerPelny
                    JK_Dokument.Naglowek.DataWystawienia = Dokument_HA.Data_Wystawienia
                    JK_Dokument.Naglowek.DataSprzedazy = Dokument_HA.Data_Operacji
                    JK_Dokument.Naglowek.Termin = Dokument_HA.Termin
                    JK_Dokument.Naglowek.Waluta = Dokument_HA.Waluta
                    JK_Dokument.Naglowek.FormaPlat = Dokument_HA.FormaPlat


                    ' Pozycje
                    Dim Pozycja As New InvoiceLine
                    For i As Integer = 0 To Dokument_HA.Pozycje.Count - 1
                        Pozycja = New InvoiceLine
                        Pozycja.KodTowaru = Dokument_HA.Pozycje(i).KodTowaru
                        Pozycja.EAN = Dokument_HA.Pozycje(i).EAN
                        Pozycja.NrKatalogowy = Dokument_HA.Pozycje(i).NrKatalogowy
                        Pozycja.Ilosc = Dokument_HA.Pozycje(i).Ilosc

                        ' CenaWWD is taken as the net unit price; the VAT total below adds the
                        ' rate on top of it.
                        Pozycja.Cena = Dokument_HA.Pozycje(i).CenaWWD

                        Pozycja.Nazwa = Dokument_HA.Pozycje(i).Nazwa

                        ' StawkaVAT is stored as text here; Sprawdz_Flage_VAT and the VAT total
                        ' both read the rate back from that text.
                        Pozycja.StawkaVAT = CStr(Dokument_HA.Pozycje(i).StawkaVAT)
                        Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)
                        Pozycja.JM = Dokument_HA.Pozycje(i).JM

                        JK_Dokument.Naglowek.RazemNetto += Pozycja.Cena * Pozycja.Ilosc
                        ' Line VAT comes from rounding the gross unit price to two places, away
                        ' from zero, subtracting the net price and multiplying by quantity. For
                        ' example, Cena 9.99, rate 23 and Ilosc 3 give 9.99*1.23 = 12.2877, which
                        ' rounds to 12.29; minus 9.99 leaves 2.30, and times 3 gives 6.90.
                        JK_Dokument.Naglowek.RazemVAT += (System.Math.Round(Pozycja.Cena * (1 + CDbl(Pozycja.StawkaVAT) / 100), 2, MidpointRounding.AwayFromZero) - Pozycja.Cena) * Pozycja.Ilosc

                        ' Brutto is recomputed from the running sums on every line rather than
                        ' accumulated, so after the last line it equals the document's net plus
                        ' VAT.
                        JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemNetto + JK_Dokument.Naglowek.RazemVAT

                        JK_Dokument.DodajPozycje(Pozycja)
                        ' Jest_Dok turns True once any document has at least one line; it is never
                        ' reset between documents.
                        Jest_Dok = True
                    Next
                    ' The document is added even when it has no lines.
                    JK_Dokumenty.Add(JK_Dokument)
                Next

                ' The count shown is the line count of the last document processed, not the total
                ' over all documents.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()

                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
            Else
                ' In test mode no message is shown; the False result alone reports the empty file.
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "", "||Brak dokumentów w pliku!", "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                End If
                Return False ' Brak dokumentów. 
            End If
            ' In test mode the result says whether any line was read; otherwise this point always
            ' returns True.
            Return CBool(IIf(Czy_Test = True, Jest_Dok, True))

        Catch ex As Exception
            ' The progress window is hidden in both modes; only the message and the button text
            ' depend on Czy_Test.
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "Błąd struktury pliku", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            ' Replacing JK_Dokument discards the header and lines filled before the failure.
            JK_Dokument = New _Dokument
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Reads a semicolon-separated export in which column 0 is the name, 1 the quantity, 2 the net
    ''' price, 4 the VAT rate and 6 the EAN. The seller is fixed in code. JK_Dokument is filled in
    ''' place, not restarted from a template, so its totals add onto whatever it already holds.
    ''' </summary>
    Public Function TOPTEL(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Jest_Dok As Boolean = False
        Dim spl_buf As String()

        ' Rows are split on LF only, so with CRLF text each row keeps a trailing CR. Trim removes
        ' it in the blank-row check and from any trimmed field that ends the row.
        spl_buf = dok.Split(vbLf)

        Try
            JK_Dokument.Naglowek.Podmiot.Nazwa = "TOPTEL"
            JK_Dokument.Naglowek.Podmiot.Adres = "Białoprądnicka 15A"
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = "31-221"
            JK_Dokument.Naglowek.Podmiot.Miasto = "Kraków"
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("9451981163")

            ' Both dates are set to the day of import, formatted as yyyy-MM-dd, and NumerObcy is
            ' left empty; none of these is read from the file.
            JK_Dokument.Naglowek.DataWystawienia = Format(Now, "yyyy-MM-dd")
            JK_Dokument.Naglowek.DataSprzedazy = Format(Now, "yyyy-MM-dd")
            JK_Dokument.Naglowek.NumerObcy = ""

            Dim Pozycja As New InvoiceLine

            ' Starts at 1 to skip the header row and skips blank rows, such as the empty element
            ' after a closing LF. A row with fewer than 7 fields throws, and the whole import fails.
            For i As Integer = 1 To spl_buf.Length() - 1
                If spl_buf(i).Trim = "" Then Continue For
                Dim spl_line As String() = spl_buf(i).Split(";")
                Pozycja = New InvoiceLine
                Pozycja.KodTowaru = ""
                ' Double quotes are stripped from each field before use.
                Pozycja.EAN = spl_line(6).Replace("""", "").Trim
                Pozycja.Nazwa = spl_line(0).Replace("""", "").Trim
                ' Dots become commas, so a value written as 2.5 reaches the numeric conversion as
                ' 2,5.
                Pozycja.Ilosc = spl_line(1).Replace(".", ",").Replace("""", "")
                Pozycja.Cena = spl_line(2).Trim.Replace("""", "").Replace(".", ",")


                ' The percent sign is removed before CDbl, so 23% gives 23.
                Pozycja.StawkaVAT = CDbl(spl_line(4).Trim.Replace("""", "").Replace(".", ",").Replace("%", ""))
                Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)

                ' Here VAT is not rounded per unit. For example, Ilosc 2, Cena 10,50 and rate 23
                ' add 21 to net, 4.83 to VAT and 25.83 to gross.
                JK_Dokument.Naglowek.RazemNetto += (Pozycja.Ilosc * Pozycja.Cena)
                JK_Dokument.Naglowek.RazemVAT += Pozycja.Ilosc * Pozycja.Cena * (CDbl(Pozycja.StawkaVAT) / 100)
                ' Gross is accumulated with the same two terms, so it stays equal to the net total
                ' plus the VAT total.
                JK_Dokument.Naglowek.RazemBrutto += (Pozycja.Ilosc * Pozycja.Cena + (Pozycja.Ilosc * Pozycja.Cena * (CDbl(Pozycja.StawkaVAT) / 100)))
                JK_Dokument.DodajPozycje(Pozycja)

                Jest_Dok = True
            Next

            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
            Form1.Button_Zapisz.Refresh()

            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True

            ' Exactly one document is added per call, even when every data row was blank.
            JK_Dokumenty.Add(JK_Dokument)

            ' In test mode False means no data row was found.
            Return CBool(IIf(Czy_Test = True, Jest_Dok, True))

        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "Błąd struktury pliku", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = New _Dokument
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Parses an XML invoice whose FAKTURA root holds NAGLOWEK (dates, number, terms, currency,
    ''' seller), POZYCJE with POZYCJA lines, and RAZEM totals. Element names are matched without
    ''' regard to case. The outer Try catches text that LoadXml rejects; the inner one catches
    ''' failures while reading values, and each shows its own message.
    ''' </summary>
    Public Function E_Smart_Digital_Media(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Jest_Dok As Boolean = False

        Try
            Dim doc As XmlDocument = New XmlDocument()
            doc.LoadXml(dok)

            Try
                ' Enumerating the document visits its top-level nodes; the XmlElement test skips a
                ' declaration or comment. Since XML allows one root element, at most one FAKTURA
                ' is added per call.
                For Each node As Object In doc
                    If TypeOf node Is XmlElement Then

                        If node.Name.ToUpper = "FAKTURA".ToUpper Then
                            ' These loops cast every child to XmlElement, so a comment among the
                            ' children throws and ends in the inner Catch.
                            For Each subelement As XmlElement In node
                                ' Nagłowki
                                If subelement.Name.ToUpper() = "NAGLOWEK".ToUpper Then
                                    For Each subsubelement As XmlElement In subelement
                                        Select Case subsubelement.Name.ToUpper
                                            Case "DATA".ToUpper
                                                ' A single DATA element sets both the issue date and
                                                ' the sale date.
                                                JK_Dokument.Naglowek.DataWystawienia = subsubelement.InnerText.Trim
                                                JK_Dokument.Naglowek.DataSprzedazy = subsubelement.InnerText.Trim
                                            Case "NUMER".ToUpper
                                                JK_Dokument.Naglowek.NumerObcy = subsubelement.InnerText.Trim
                                            Case "Termin_platnosci".ToUpper
                                                JK_Dokument.Naglowek.Termin = subsubelement.InnerText.Trim
                                            Case "Waluta".ToUpper
                                                JK_Dokument.Naglowek.Waluta = subsubelement.InnerText.Trim
                                            Case "Forma_platnosci".ToUpper
                                                JK_Dokument.Naglowek.FormaPlat = subsubelement.InnerText.Trim
                                        End Select


                                        ' SPRZEDAWCA has no case in the Select above; its children
                                        ' fill the supplier in this block.
                                        If subsubelement.Name.ToUpper() = "SPRZEDAWCA".ToUpper Then
                                            For Each subsubsubelement As XmlElement In subsubelement
                                                Select Case subsubsubelement.Name.ToUpper
                                                    Case "NAZWA".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Nazwa = subsubsubelement.InnerText.Trim
                                                    Case "ADRES".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Adres = subsubsubelement.InnerText.Trim
                                                    Case "Miejscowosc".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Miasto = subsubsubelement.InnerText.Trim
                                                    Case "KOD".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.KodPocztowy = subsubsubelement.InnerText.Trim
                                                    Case "NIP".ToUpper
                                                        ' Spaces and dashes are removed from the NIP before
                                                        ' Ustaw_NIP receives it.
                                                        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(subsubsubelement.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                    Case Else
                                                        oo()
                                                End Select
                                            Next
                                        End If
                                    Next
                                End If

                                ' Pozycje
                                If subelement.Name.ToUpper() = "POZYCJE".ToUpper Then
                                    For Each subsubelement As XmlElement In subelement
                                        If subsubelement.Name.ToUpper = "POZYCJA".ToUpper Then
                                            ' Each POZYCJA gets a new line object, so a field
                                            ' absent from one line keeps the InvoiceLine default
                                            ' instead of the previous line's value.
                                            Dim Pozycja As New InvoiceLine
                                            For Each subsubsubelement As XmlElement In subsubelement
                                                Select Case subsubsubelement.Name.ToUpper
                                                    Case "ILOSC".ToUpper
                                                        Pozycja.Ilosc = CDbl(subsubsubelement.InnerText.Trim.Replace(".", ","))
                                                    Case "Jednostka".ToUpper
                                                        Pozycja.JM = Oddaj_Mapowanie_JM(subsubsubelement.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                    Case "Indeks".ToUpper
                                                        Pozycja.KodTowaru = subsubsubelement.InnerText.Trim
                                                    Case "NAZWA".ToUpper
                                                        Pozycja.Nazwa = subsubsubelement.InnerText.Trim
                                                    Case "NAZWACD".ToUpper
                                                        ' NAZWACD is appended with no separator. This only
                                                        ' works after NAZWA, because a later NAZWA
                                                        ' overwrites the joined name.
                                                        Pozycja.Nazwa += subsubsubelement.InnerText.Trim
                                                    Case "EAN".ToUpper
                                                        Pozycja.EAN = subsubsubelement.InnerText.Trim
                                                    Case "KodVat".ToUpper
                                                        ' The flag is derived right after the rate; a line
                                                        ' without KodVat keeps whatever rate and flag
                                                        ' InvoiceLine starts with.
                                                        Pozycja.StawkaVAT = CDbl(subsubsubelement.InnerText.Trim.Replace(".", ","))
                                                        Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)
                                                    Case "Cena_netto".ToUpper
                                                        Pozycja.Cena = CDbl(subsubsubelement.InnerText.Trim.Replace(".", ","))
                                                    Case Else
                                                        oo()
                                                End Select
                                            Next
                                            ' Totals are not summed from the lines here; they come
                                            ' from RAZEM.
                                            JK_Dokument.DodajPozycje(Pozycja)
                                            Jest_Dok = True
                                        End If
                                    Next
                                End If
                                If subelement.Name.ToUpper() = "Razem".ToUpper Then
                                    For Each subsubelement As XmlElement In subelement
                                        Select Case subsubelement.Name.ToUpper
                                            Case "Wartosc_netto".ToUpper
                                                JK_Dokument.Naglowek.RazemNetto = CDbl(subsubelement.InnerText.Trim.Replace(".", ","))
                                            Case "Wartosc_brutto".ToUpper
                                                JK_Dokument.Naglowek.RazemBrutto = CDbl(subsubelement.InnerText.Trim.Replace(".", ","))


                                        End Select
                                    Next
                                    ' VAT is derived as brutto minus netto: Wartosc_netto 100.00
                                    ' and Wartosc_brutto 123.00 give 23.00. If RAZEM lacks one of
                                    ' them, the value already held in JK_Dokument enters the
                                    ' difference.
                                    JK_Dokument.Naglowek.RazemVAT = JK_Dokument.Naglowek.RazemBrutto - JK_Dokument.Naglowek.RazemNetto
                                End If

                            Next
                            ' Added once all children of FAKTURA are read, even without any
                            ' POZYCJA; Jest_Dok then stays False.
                            JK_Dokumenty.Add(JK_Dokument)
                        End If
                    End If
                Next


                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()

                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' Outside test mode True is returned even when the root was not FAKTURA and
                ' nothing was added.
                Return CBool(IIf(Czy_Test = True, Jest_Dok, True))
            Catch ex As Exception
                ' Reports value errors raised while reading, such as a number CDbl cannot convert.
                module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                JK_Dokument = New _Dokument
                Return False
            End Try
        Catch ex As Exception
            ' Reports text that LoadXml could not parse as XML.
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = New _Dokument
            Return False
        End Try
    End Function

End Module
