' Two importers turn a supplier invoice, either tab-separated text (CDC_TXT) or XML (ABC_DATA_SA),
' into the shared JK_Dokument. Each fills the header and seller data, appends one InvoiceLine per
' item through DodajPozycje, and sets the net, VAT and gross totals. On success the document is
' added to JK_Dokumenty, the line count is shown on the import button, and the import, compare and
' save buttons on Form1 are enabled. On an exception the progress display is hidden and an error
' box is shown unless Czy_Test is set. JK_Dokument is then replaced with an empty _Dokument and
' False is returned.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_XML2OPT_PZ.JK_Module_XML2OPT_PZ
Imports System.Xml
Partial Public Module JK_Module_XML2OPT_PZ
    ''' <summary>
    ''' Reads the text layout by fixed field positions: header fields by index in the tab-split
    ''' header, item fields by index in each item row. Returns False on any parse error. Otherwise
    ''' it returns True, except in test mode, where it returns True only if at least one item line
    ''' was added.
    ''' </summary>
    Public Function CDC_TXT(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim Sukces As Boolean = False
        Dim naglowek As String = dok
        ' The header is everything before the first item column header "L.p.<tab>Kod". A file
        ' without it fails here and gets the structure message.
        Try
        naglowek = Mid(naglowek, 1, InStr(naglowek, "L.p.	Kod", CompareMethod.Binary) - 1).Trim
        Dim Tablica_naglowek() As String = naglowek.Split(ControlChars.Tab)
        Dim Pozycje As String = Mid(dok, InStr(dok, "L.p.	Kod", CompareMethod.Binary))
        ' Items end just before the last occurrence of the totals row header. If that header is
        ' absent, InStrRev returns 0 and Mid raises on a length of -1, which sends the file to the
        ' catch.
        Pozycje = Mid(Pozycje, 1, InStrRev(Pozycje, "Wartość netto	% VAT	VAT", -1, CompareMethod.Binary) - 1)
        ' Splitting on CR alone leaves a leading LF on each segment, which the Trim in the loop
        ' removes.
        Dim Tablica_Pozycje() As String = Pozycje.Split(ControlChars.Cr)
            ' Header values come from fixed indexes, so an extra or missing tab shifts every later
            ' field; an index past the end throws and ends in the structure message.
            JK_Dokument.Naglowek.Podmiot.Nazwa = Tablica_naglowek(18).Trim
            JK_Dokument.Naglowek.Podmiot.Adres = Tablica_naglowek(30)
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = ""
            JK_Dokument.Naglowek.Podmiot.Miasto = ""
            ' Mid from character 5 drops a four-character prefix before spaces and hyphens are
            ' stripped, e.g. "abcd 12-3 4" becomes "1234".
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(Mid(Tablica_naglowek(24), 5).Trim.Replace(" ", "").Replace("-", ""))
            ' Field 46 is read as day, month and year at character positions 1, 4 and 7 and
            ' rebuilt as "yyyy-mm-dd" from "dd.mm.yyyy"; the separator characters are never
            ' checked. The same value also serves as the sale date.
            JK_Dokument.Naglowek.DataWystawienia = Mid(Tablica_naglowek(46), 7, 4) & "-" & Mid(Tablica_naglowek(46), 4, 2) & "-" & Mid(Tablica_naglowek(46), 1, 2)
            JK_Dokument.Naglowek.DataSprzedazy = Mid(Tablica_naglowek(46), 7, 4) & "-" & Mid(Tablica_naglowek(46), 4, 2) & "-" & Mid(Tablica_naglowek(46), 1, 2)
            JK_Dokument.Naglowek.NumerObcy = Tablica_naglowek(0).Replace("Faktura VAT", "").Trim
            ' The due date in field 73 is reordered the same way.
            JK_Dokument.Naglowek.Termin = Mid(Tablica_naglowek(73), 7, 4) & "-" & Mid(Tablica_naglowek(73), 4, 2) & "-" & Mid(Tablica_naglowek(73), 1, 2)
            JK_Dokument.Naglowek.FormaPlat = Tablica_naglowek(79).Trim

            Dim pozycja As New InvoiceLine
            ' Segment 0 holds the column header row; from index 2 every third segment is read as
            ' an item row, and the two segments in between are never parsed.
            For i As Integer = 2 To Tablica_Pozycje.Length - 1 Step 3
                Dim P As String = Tablica_Pozycje(i)
                ' Blank segments, such as a trailing one, are skipped without adding a line.
                If P.Trim <> "" Then
                    ' After Trim, the fields are taken by position: 2 code, 3 quantity, 4 unit, 5
                    ' price, 6 net value, 7 VAT rate, 8 VAT amount.
                    Dim T() As String = P.Trim.Split(ControlChars.Tab)
                    pozycja = New InvoiceLine
                    pozycja.KodTowaru = T(2)
                    pozycja.Nazwa = ""
                    pozycja.JM = Oddaj_Mapowanie_JM(T(4).Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                    ' Quantity and price get a comma for the decimal point, as every amount in
                    ' both importers does.
                    pozycja.Ilosc = T(3).Trim.Replace(".", ",")
                    pozycja.Cena = T(5).Trim.Replace(".", ",")
                    ' Totals are summed from the item rows, not read from the totals row, and add
                    ' onto whatever JK_Dokument already holds. Gross is recomputed after each
                    ' line, e.g. nets of 10.50 and 4.50 give RazemNetto 15.
                    JK_Dokument.Naglowek.RazemNetto += T(6).Trim.Replace(".", ",")
                    JK_Dokument.Naglowek.RazemVAT += T(8).Trim.Replace(".", ",")
                    JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemNetto + JK_Dokument.Naglowek.RazemVAT
                    ' "23%" becomes 23; a rate that is not numeric makes CDbl throw and ends the
                    ' import.
                    pozycja.StawkaVAT = CDbl(T(7).Trim.Replace("%", ""))
                    pozycja.FlagaVAT = Sprawdz_Flage_VAT(pozycja.StawkaVAT)
                    JK_Dokument.DodajPozycje(pozycja)
                    ' Sukces records that at least one line was added; it only affects the return
                    ' value in test mode.
                    Sukces = True
                    Module_JK_Funkcje.oo()
                End If

            Next
            ' The caption combines the document symbol read from settings with the number of lines
            ' now in JK_Dokument.
            My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length

            My.Forms.Form1.Button_Zapisz.Refresh()
            My.Forms.Form1.Button_Zapisz.Enabled = True
            My.Forms.Form1.Button_Porownaj_z_ZD.Enabled = True
            My.Forms.Form1.Button_ZapiszDokumeny.Enabled = True
            ' The document is added to JK_Dokumenty only on this success path.
            JK_Dokumenty.Add(JK_Dokument)
            ' Outside test mode, an import that found no item rows still returns True.
            Return IIf(Czy_Test, Sukces, True)
        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                Module_Komunikat.JK_Komunikat(_Tlo.Czerwone, _Ikona.Uwaga, "Błąd struktury pliku", ex.Message, "", _Button_Ikona.Zamknij, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            ' Replacing JK_Dokument discards any header and lines filled before the error, so the
            ' next import starts from an empty document.
            JK_Dokument = New _Dokument
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Parses the XML invoice format (Header, Lines, Summary under the root) into JK_Dokument.
    ''' Return and test-mode rules match CDC_TXT.
    ''' </summary>
    Public Function ABC_DATA_SA(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim Sukces As Boolean = False
        Try
            Dim dokumentXml As New XmlDocument
            ' Clearing the resolver stops LoadXml from fetching external DTDs or entities that the
            ' file references.
            dokumentXml.XmlResolver = Nothing
            ' A parse failure here bypasses the inner handler and lands in the outer catch with
            ' the XML structure message.
            dokumentXml.LoadXml(dok)

            Try
                ' Iterating the document yields its top-level nodes; only the root element passes
                ' the type check, so a declaration or comment before it is ignored.
                For Each xmlElem As Object In dokumentXml
                    If TypeOf xmlElem Is XmlElement Then
                        ' Children are cast to XmlElement as they are enumerated, so a comment or
                        ' text node directly under the root throws and ends in the decoding
                        ' message. The same holds in every deeper loop.
                        For Each xmlChild As XmlElement In xmlElem
                            If xmlChild.Name = "Header" Then
                                For Each xmlGrandChild As XmlElement In xmlChild
                                    Select Case xmlGrandChild.Name
                                        Case "ClientId"
                                            JK_Dokument.Naglowek.Podmiot.Akronim = xmlGrandChild.InnerText.Trim
                                        Case "InvoiceDate"
                                            ' Dates are stored exactly as given in the file,
                                            ' without the reordering CDC_TXT applies.
                                            JK_Dokument.Naglowek.DataWystawienia = xmlGrandChild.InnerText.Trim
                                        Case "SaleDate"
                                            JK_Dokument.Naglowek.DataSprzedazy = xmlGrandChild.InnerText.Trim
                                        Case "InvoiceId"
                                            JK_Dokument.Naglowek.NumerObcy = xmlGrandChild.InnerText.Trim
                                        Case "DueDate"
                                            JK_Dokument.Naglowek.Termin = xmlGrandChild.InnerText.Trim
                                        Case "Currency"
                                            JK_Dokument.Naglowek.Waluta = xmlGrandChild.InnerText.Trim
                                        Case "PaymentMethod"
                                            JK_Dokument.Naglowek.FormaPlat = xmlGrandChild.InnerText.Trim
                                        Case "Seller"
                                            For Each xmlGreatGrandChild As XmlElement In xmlGrandChild
                                                Select Case xmlGreatGrandChild.Name
                                                    Case "Name"
                                                        JK_Dokument.Naglowek.Podmiot.Nazwa = xmlGreatGrandChild.InnerText.Trim
                                                    Case "Address"
                                                        JK_Dokument.Naglowek.Podmiot.Adres = xmlGreatGrandChild.InnerText.Trim
                                                    Case "PostalCode"
                                                        JK_Dokument.Naglowek.Podmiot.KodPocztowy = xmlGreatGrandChild.InnerText.Trim
                                                    Case "City"
                                                        JK_Dokument.Naglowek.Podmiot.Miasto = xmlGreatGrandChild.InnerText.Trim
                                                    Case "TaxId"
                                                        ' The tax id gets the same space and hyphen
                                                        ' stripping as in CDC_TXT, but no prefix is cut.
                                                        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(xmlGreatGrandChild.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                    Case Else
                                                        Module_JK_Funkcje.oo()
                                                End Select
                                            Next
                                        Case Else
                                            Module_JK_Funkcje.oo()
                                    End Select
                                Next
                            ElseIf xmlChild.Name = "Lines" Then
                                For Each xmlGrandChild As XmlElement In xmlChild
                                    ' Children of Lines not named Line are skipped. Each Line
                                    ' becomes its own InvoiceLine, filled from whichever of its
                                    ' elements are present, in any order.
                                    If xmlGrandChild.Name = "Line" Then
                                        Dim pozycja As New InvoiceLine
                                        For Each xmlGreatGrandChild As XmlElement In xmlGrandChild
                                            Select Case xmlGreatGrandChild.Name
                                                Case "PartNumber"
                                                    pozycja.KodTowaru = xmlGreatGrandChild.InnerText.Trim
                                                Case "ProductName"
                                                    pozycja.Nazwa = xmlGreatGrandChild.InnerText.Trim
                                                Case "Qty"
                                                    pozycja.Ilosc = xmlGreatGrandChild.InnerText.Trim.Replace(".", ",")
                                                Case "UnitOfMeasure"
                                                    pozycja.JM = Oddaj_Mapowanie_JM(xmlGreatGrandChild.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                Case "Price"
                                                    pozycja.Cena = xmlGreatGrandChild.InnerText.Trim.Replace(".", ",")
                                                Case "VatRate"
                                                    ' VatRate is a fraction: "0.23" becomes "0,23", and
                                                    ' multiplying by 100 converts it to the rate 23,
                                                    ' which then selects the VAT flag.
                                                    pozycja.StawkaVAT = xmlGreatGrandChild.InnerText.Trim.Replace(".", ",") * 100
                                                    pozycja.FlagaVAT = Sprawdz_Flage_VAT(pozycja.StawkaVAT)
                                                Case "Notices"
                                                    For Each xmlGreatGreatGrandChild As XmlElement In xmlGreatGrandChild
                                                        Select Case xmlGreatGreatGrandChild.Name
                                                            Case "Notice"
                                                                ' Each Notice overwrites Opis, so only the last one
                                                                ' in Notices is kept.
                                                                pozycja.Opis = xmlGreatGreatGrandChild.InnerText.Trim
                                                            Case Else
                                                                Module_JK_Funkcje.oo()
                                                        End Select
                                                    Next
                                            End Select
                                        Next
                                        ' The line is added only after all its elements are read;
                                        ' Sukces then marks that at least one line exists.
                                        JK_Dokument.DodajPozycje(pozycja)
                                        Sukces = True
                                    End If
                                Next
                            ElseIf xmlChild.Name = "Summary" Then
                                For Each xmlGrandChild As XmlElement In xmlChild
                                    Select Case xmlGrandChild.Name
                                        Case "TotalNetValue"
                                            ' Totals are taken from Summary here, not summed from
                                            ' the lines as in CDC_TXT.
                                            JK_Dokument.Naglowek.RazemNetto = xmlGrandChild.InnerText.Trim.Replace(".", ",")
                                        Case "TotalVatValue"
                                            JK_Dokument.Naglowek.RazemVAT = xmlGrandChild.InnerText.Trim.Replace(".", ",")
                                            ' Gross is computed when TotalVatValue is met. If
                                            ' TotalNetValue comes after it, gross uses whatever
                                            ' net value was held at that moment.
                                            JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemVAT + JK_Dokument.Naglowek.RazemNetto
                                        Case Else
                                    End Select
                                Next
                            End If
                        Next
                        ' This runs after all of the root's children are processed; an XML
                        ' document has a single root element, so the document is added once.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                My.Forms.Form1.Button_Zapisz.Refresh()
                My.Forms.Form1.Button_Zapisz.Enabled = True
                My.Forms.Form1.Button_Porownaj_z_ZD.Enabled = True
                My.Forms.Form1.Button_ZapiszDokumeny.Enabled = True
                ' Same return rule as CDC_TXT: in test mode, True only if at least one Line was
                ' read.
                Return IIf(Czy_Test, Sukces, True)

            Catch ex1 As Exception
                module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    ' Errors after a successful load, such as a failed cast or a value that fails
                    ' numeric conversion, get the decoding message that suggests a wrong file
                    ' type.
                    Module_Komunikat.JK_Komunikat(_Tlo.Czerwone, _Ikona.Uwaga, "", "Błąd dekodowania danych pliku XML||Może wybrany jest zły typ pliku? ||" & ex1.Message, "", _Button_Ikona.Zamknij, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' As in CDC_TXT, partially filled data is dropped by starting a fresh document.
                JK_Dokument = New _Dokument
                Return False
            End Try
        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                ' Reached only when LoadXml itself rejects the text.
                Module_Komunikat.JK_Komunikat(_Tlo.Czerwone, _Ikona.Uwaga, "", "Błąd struktury XML||Może wybrany jest zły typ pliku? ||" & ex.Message, "", _Button_Ikona.Zamknij, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = New _Dokument
            Return False
        End Try
    End Function
End Module
