' Three import routines turn a supplier file, passed in as text, into the shared JK_Dokument. Two
' of them split semicolon-separated rows and fix the seller in code, and one reads an XML invoice
' whose seller, dates and totals come from the file. On success each adds JK_Dokument to
' JK_Dokumenty, then relabels and enables the save and compare buttons on Form1. On any exception
' each hides the progress indicator, warns the user unless Czy_Test is set, replaces JK_Dokument
' with a new empty _Dokument and returns False. The delimited routines add onto the header totals,
' so they expect JK_Dokument to start empty.
Imports JK_XML2OPT_PZ.JK_Module_XML2OPT_PZ
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.module_jk_progres

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Parses semicolon-separated lines with no header row: field 0 is the EAN, 1 the quantity, 2
    ''' the net unit price, 3 the name, 4 the VAT rate and 6 the unit, and field 5 is not read. A
    ''' line with fewer than seven fields throws, which discards the whole document rather than
    ''' skipping that line.
    ''' </summary>
    Public Function Eurocash_TXT(ByVal dok As String, ByVal _NumerDokumentu As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim _OK As Boolean = False
        Try

            JK_Dokument.Naglowek.Podmiot.Nazwa = "Eurocash S.A."
            JK_Dokument.Naglowek.Podmiot.Adres = "Wiśniowa 11"
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = "62-052"
            JK_Dokument.Naglowek.Podmiot.Miasto = "Komorniki"

            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("7791906082")
            ' The document number is the file name upper-cased with .TXT removed, so "fv12.txt"
            ' becomes "FV12".
            JK_Dokument.Naglowek.NumerObcy = _NumerDokumentu.ToUpper.Replace(".TXT", "")
            ' The file carries no dates, so the issue, sale and due dates are all set to today.
            JK_Dokument.Naglowek.DataWystawienia = Format(Now(), "yyyy-MM-dd")
            JK_Dokument.Naglowek.DataSprzedazy = Format(Now(), "yyyy-MM-dd")
            JK_Dokument.Naglowek.Termin = Format(Now(), "yyyy-MM-dd")

            Dim _Pozycja As New InvoiceLine
            Dim _Linie() As String
            ' CRLF is used as the line break whenever the text contains it anywhere; otherwise
            ' bare LF is used.
            If InStr(dok, vbCrLf) > 0 Then
                _Linie = dok.Split(vbCrLf)
            Else
                _Linie = dok.Split(vbLf)
            End If

            For i As Integer = 0 To _Linie.Length - 1

                Dim _Linia As String = _Linie(i)
                ' Blank lines, such as one after the final line break, are skipped so they do not
                ' fail on the field indexes.
                If _Linia.Trim() = "" Then
                    Continue For
                End If
                Dim _Wiersz() = _Linia.Split(";")
                _Pozycja = New InvoiceLine

                ' The product code is left empty, so positions from this format are identified by
                ' EAN only.
                _Pozycja.KodTowaru = ""
                _Pozycja.EAN = _Wiersz(0).Trim()
                ' Decimal points become commas to match a comma decimal separator when these
                ' values are later used as numbers.
                _Pozycja.Ilosc = _Wiersz(1).Trim().Replace(".", ",")
                _Pozycja.Cena = _Wiersz(2).Trim().Replace(".", ",")
                _Pozycja.Nazwa = _Wiersz(3).Trim()
                _Pozycja.StawkaVAT = CDbl(_Wiersz(4).Trim().Replace(".", ","))
                ' The VAT flag is derived from the numeric rate just parsed, so the two stay
                ' consistent.
                _Pozycja.FlagaVAT = Sprawdz_Flage_VAT(_Pozycja.StawkaVAT)
                _Pozycja.JM = Oddaj_Mapowanie_JM(_Wiersz(6), DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                JK_Dokument.Naglowek.RazemNetto += _Pozycja.Cena * _Pozycja.Ilosc
                ' VAT is worked out per unit: the gross unit price is rounded to 2 decimals, half
                ' away from zero, then the net price is subtracted and the result is multiplied by
                ' the quantity. For example, price 10.00, rate 23 and quantity 3 give 12.30 -
                ' 10.00 = 2.30 per unit, so 6.90 VAT against 30.00 net.
                JK_Dokument.Naglowek.RazemVAT += (Math.Round(_Pozycja.Cena * (1 + CDbl(_Pozycja.StawkaVAT) / 100), 2, MidpointRounding.AwayFromZero) - _Pozycja.Cena) * _Pozycja.Ilosc
                ' Gross is recomputed after every line, so it always equals the running net plus
                ' VAT (36.90 in the example above).
                JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemNetto + JK_Dokument.Naglowek.RazemVAT
                JK_Dokument.DodajPozycje(_Pozycja)
                ' _OK turns True once at least one line has been added; only test mode returns it.
                _OK = True
            Next
            ' The label shows the document symbol read from the registry and the number of
            ' positions now in the document; Refresh repaints it before the buttons are enabled.
            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
            Form1.Button_Zapisz.Refresh()
            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True

            ' The document joins the collection only after every line has parsed, so a failure
            ' part way through leaves nothing added.
            JK_Dokumenty.Add(JK_Dokument)
            ' In test mode the result tells whether any line was read; in normal mode a file with
            ' only blank lines still counts as success.
            Return IIf(Czy_Test, _OK, True)

        Catch ex As Exception
            Module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Biale, _Ikona.Ostrzeżenie, "Błąd struktury pliku", ex.Message)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            ' Replacing the shared document ensures the next import starts with no positions and
            ' zero totals.
            JK_Dokument = New _Dokument
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads an XML invoice, matching element names case-insensitively by upper-casing both sides.
    ''' Unlike the delimited parsers, the seller, dates, currency and totals all come from the file,
    ''' and the totals are not recomputed from the lines.
    ''' </summary>
    Public Function Polcan(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim _OK As Boolean = False
        Try
            Dim Doc As New System.Xml.XmlDocument
            ' Malformed XML fails here and reaches the outer handler with its own message; errors
            ' while reading the content go to the inner handler.
            Doc.LoadXml(dok)
            Try
                ' Only element nodes among the document's children are processed, and their
                ' Summary, Header and Lines children are read in whatever order they appear.
                For Each _Element In Doc

                    If TypeOf _Element Is Xml.XmlElement Then
                        ' Pobranie specyfikacji XML z pliku
                        For Each _Linia As System.Xml.XmlElement In DirectCast(_Element, System.Xml.XmlElement).SelectNodes("*")
                            If _Linia.Name.ToUpper = "Summary".ToUpper Then
                                For Each Header As System.Xml.XmlElement In _Linia.SelectNodes("*")
                                    Select Case Header.Name.ToUpper
                                        Case "TotalNetValue".ToUpper
                                            ' The Summary totals are stored as given, with commas
                                            ' for decimal points, and are not checked against the
                                            ' line values.
                                            JK_Dokument.Naglowek.RazemNetto = Header.InnerText.Trim().Replace(".", ",")
                                        Case "TotalVatValue".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = Header.InnerText.Trim().Replace(".", ",")
                                        Case "TotalGrossValue".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = Header.InnerText.Trim().Replace(".", ",")
                                    End Select
                                Next
                            End If

                            If _Linia.Name.ToUpper = "Header".ToUpper Then
                                For Each Header As System.Xml.XmlElement In _Linia.SelectNodes("*")
                                    Select Case Header.Name.ToUpper
                                        Case "InvoiceDate".ToUpper : JK_Dokument.Naglowek.DataWystawienia = Header.InnerText.Trim
                                        ' Two element names are accepted for the sale date and two
                                        ' for the due date; dates are stored as text exactly as
                                        ' found.
                                        Case "SaleDate".ToUpper, "SalesDate".ToUpper : JK_Dokument.Naglowek.DataSprzedazy = Header.InnerText.Trim
                                        Case "InvoiceId".ToUpper : JK_Dokument.Naglowek.NumerObcy = Header.InnerText.Trim
                                        Case "DueDate".ToUpper, "InvoicePaymentDueDate".ToUpper : JK_Dokument.Naglowek.Termin = Header.InnerText.Trim
                                        Case "Currency".ToUpper : JK_Dokument.Naglowek.Waluta = Header.InnerText.Trim
                                        Case "Seller".ToUpper
                                            For Each Pole_Sprzedawcy As System.Xml.XmlElement In Header.SelectNodes("*")
                                                Select Case Pole_Sprzedawcy.Name.ToUpper
                                                    Case "Name".ToUpper : JK_Dokument.Naglowek.Podmiot.Nazwa = Pole_Sprzedawcy.InnerText.Trim
                                                    Case "Address".ToUpper : JK_Dokument.Naglowek.Podmiot.Adres = Pole_Sprzedawcy.InnerText.Trim
                                                    Case "PostalCode".ToUpper : JK_Dokument.Naglowek.Podmiot.KodPocztowy = Pole_Sprzedawcy.InnerText.Trim
                                                    Case "City".ToUpper : JK_Dokument.Naglowek.Podmiot.Miasto = Pole_Sprzedawcy.InnerText.Trim
                                                    ' Spaces and hyphens are stripped from the tax
                                                    ' number before it is passed to Ustaw_NIP.
                                                    Case "TaxID".ToUpper : JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(Pole_Sprzedawcy.InnerText.Trim().Replace(" ", "").Replace("-", ""))
                                                    Case Else : oo()
                                                End Select
                                            Next
                                    End Select

                                Next
                            End If
                            If _Linia.Name.ToUpper = "Lines".ToUpper Then
                                For Each z As System.Xml.XmlElement In _Linia.SelectNodes("*")
                                    If z.Name.ToUpper = "Line".ToUpper() Then
                                        ' Each Line element yields a new position, and any child
                                        ' element that is absent leaves that field at its
                                        ' InvoiceLine default.
                                        Dim Pozycja_Body As New InvoiceLine
                                        For Each Body As System.Xml.XmlElement In z.SelectNodes("*")
                                            Select Case Body.Name.ToUpper()
                                                Case "PartNumber".ToUpper : Pozycja_Body.KodTowaru = Body.InnerText.Trim()

                                                Case "ProductName".ToUpper : Pozycja_Body.Nazwa = Body.InnerText.Trim()
                                                Case "Qty".ToUpper : Pozycja_Body.Ilosc = Body.InnerText.Trim().Replace(".", ",")
                                                Case "ProductUnit".ToUpper : Pozycja_Body.JM = Oddaj_Mapowanie_JM(Body.InnerText.Trim(), DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                Case "Price".ToUpper : Pozycja_Body.Cena = Body.InnerText.Trim().Replace(".", ",")
                                                ' The flag is set straight after the rate so that
                                                ' the two always match.
                                                Case "VatRate".ToUpper : Pozycja_Body.StawkaVAT = CDbl(Body.InnerText.Trim().Replace(".", ","))
                                                    Pozycja_Body.FlagaVAT = Sprawdz_Flage_VAT(Pozycja_Body.StawkaVAT)
                                                Case "EAN".ToUpper : Pozycja_Body.EAN = Body.InnerText.Trim
                                            End Select
                                        Next
                                        JK_Dokument.DodajPozycje(Pozycja_Body)
                                        _OK = True
                                    End If
                                Next
                            End If
                        Next

                        ' The document is added once for each element child of the XML document,
                        ' after all of its sections have been read.
                        JK_Dokumenty.Add(JK_Dokument)


                    End If

                Next
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim() & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length

                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True


                ' As in the other parsers, only test mode reports whether any Line was found.
                Return IIf(Czy_Test, _OK, True)
            Catch ex As Exception
                Module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Biale, _Ikona.Ostrzeżenie, "Błąd dekodowania danych pliku XML", ex.Message)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If

                ' Content errors discard the partly filled document so the next import starts
                ' clean.
                JK_Dokument = New _Dokument
                Return False
            End Try


        Catch ex As Exception
            Module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Biale, _Ikona.Ostrzeżenie, "Błąd struktury XML", "Błąd struktury XML " & ex.Message)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            ' Load errors reset the document in the same way as content errors.
            JK_Dokument = New _Dokument
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Parses a semicolon CSV whose first line is a header row: column 1 is the product code, 2 the
    ''' name, 3 the quantity, 4 the unit, 5 the VAT rate and 10 the net unit price. A row with fewer
    ''' than eleven fields throws and discards the whole document.
    ''' </summary>
    Public Function Rejs_Sp_zoo_CSV(ByVal dok As String, ByVal _NumerDokumentu As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim _OK As Boolean = False
        Try
            JK_Dokument.Naglowek.Podmiot.Nazwa = "Rejs Spółka z o.o."
            JK_Dokument.Naglowek.Podmiot.Adres = "Mławska 61"
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = "87-500"
            JK_Dokument.Naglowek.Podmiot.Miasto = "Rypin"
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("8921404630")
            ' Both .TXT and .CSV are stripped after upper-casing, so "abc.csv" becomes "ABC".
            JK_Dokument.Naglowek.NumerObcy = _NumerDokumentu.ToUpper.Replace(".TXT", "").Replace(".CSV", "")
            JK_Dokument.Naglowek.DataWystawienia = Format(Now(), "yyyy-MM-dd")
            JK_Dokument.Naglowek.DataSprzedazy = Format(Now(), "yyyy-MM-dd")
            JK_Dokument.Naglowek.Termin = Format(Now(), "yyyy-MM-dd")

            Dim _Pozycja As New InvoiceLine
            Dim _Linie() As String
            If InStr(dok, vbCrLf) > 0 Then
                _Linie = dok.Split(vbCrLf)
            Else
                _Linie = dok.Split(vbLf)
            End If


            ' Starting at index 1 skips the header row.
            For i As Integer = 1 To _Linie.Length - 1

                Dim _Linia As String = _Linie(i)
                If _Linia.Trim() = "" Then
                    Continue For
                End If
                Dim _Wiersz() = _Linia.Split(";")
                _Pozycja = New InvoiceLine

                _Pozycja.KodTowaru = _Wiersz(1).Trim
                ' The EAN and catalogue number are cleared, so positions from this format are
                ' identified by product code only.
                _Pozycja.EAN = ""
                _Pozycja.NrKatalogowy = ""
                _Pozycja.Ilosc = _Wiersz(3).Trim().Replace(".", ",")
                _Pozycja.Cena = _Wiersz(10).Trim().Replace(".", ",")
                _Pozycja.Nazwa = _Wiersz(2).Trim()
                _Pozycja.StawkaVAT = CDbl(_Wiersz(5).Trim().Replace(".", ","))
                _Pozycja.FlagaVAT = Sprawdz_Flage_VAT(_Pozycja.StawkaVAT)
                ' Here the fallback unit is "szt" rather than DefaultUnit; the mapping key and
                ' default mapping text are the same as in the other parsers.
                _Pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(_Wiersz(4), "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                JK_Dokument.Naglowek.RazemNetto += _Pozycja.Cena * _Pozycja.Ilosc
                ' The VAT uses the same per-unit rounding as the text parser, so both formats give
                ' identical totals for identical lines.
                JK_Dokument.Naglowek.RazemVAT += (Math.Round(_Pozycja.Cena * (1 + CDbl(_Pozycja.StawkaVAT) / 100), 2, MidpointRounding.AwayFromZero) - _Pozycja.Cena) * _Pozycja.Ilosc
                JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemNetto + JK_Dokument.Naglowek.RazemVAT
                JK_Dokument.DodajPozycje(_Pozycja)
                _OK = True
            Next
            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim() & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
            Form1.Button_Zapisz.Refresh()
            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True
            ' The document is added only after every row has parsed and the buttons have been
            ' updated.
            JK_Dokumenty.Add(JK_Dokument)

            Return IIf(Czy_Test, _OK, True)
        Catch ex As Exception
            Module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Biale, _Ikona.Ostrzeżenie, "Błąd struktury pliku", ex.Message)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            ' Resetting here prevents the next import from adding onto partial totals.
            JK_Dokument = New _Dokument
            Return False
        End Try
    End Function
End Module
