' Two functions read a supplier invoice from an XML string into the shared JK_Dokument and append
' it to JK_Dokumenty, each for a different element layout. Each one loads the text, walks the root
' element's children, and matches header, totals, seller and line elements by name, ignoring case.
' Matched values go onto JK_Dokument.Naglowek and its Podmiot, and each line becomes a new
' InvoiceLine passed to DodajPozycje. Neither function creates JK_Dokument, so the caller must set
' it first. On success three Form1 buttons are enabled and Button_Zapisz shows the line count; on
' any exception the progress display is hidden, a message is shown unless in test mode, and
' JK_Dokument is set to Nothing.
Imports JK_Bibliotekax_4
Imports System.Xml
Partial Public Module JK_Module_XML2OPT_PZ



    ''' <summary>
    ''' Parses the layout whose root holds Header, InvoiceFrom and Line children. When Czy_Test is
    ''' True, the result tells whether any Line was found and no message box is shown; otherwise any
    ''' successful parse returns True, even with zero lines.
    ''' </summary>
    Public Function AGCO_Parts_Division(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean


        ' Set only when a Line element is reached, so in test mode a well-formed file with no
        ' lines returns False.
        Dim Udalo_Sie_Cokolwiek_Znalezc As Boolean = False
        ' The outer Try catches LoadXml failures on malformed text; the inner Try catches errors
        ' while mapping values, and the two report different messages.
        Try
            Dim DOCXML As New XmlDocument
            DOCXML.LoadXml(dok)
            Try

                ' Enumerating an XmlDocument yields its top-level nodes, so the XML declaration
                ' and comments are skipped here and only the document element is processed.
                For Each kategoria As Object In DOCXML
                    If TypeOf (kategoria) Is System.Xml.XmlElement Then

                        ' Each direct child node of the root is cast to XmlElement; a comment or
                        ' other non-element child makes the cast throw, which lands in the inner
                        ' Catch.
                        For Each element As XmlElement In kategoria


                            ' Both sides are upper-cased, so "header" and "HEADER" match as well.
                            If element.Name.ToUpper = "Header".ToUpper Then


                                For Each pojecienaglowka As XmlElement In element

                                    Select Case pojecienaglowka.Name.ToUpper

                                        Case Is = "InvoiceNetAmount".ToUpper
                                            ' The dot is swapped for a comma before assignment, so
                                            ' "123.45" is stored as "123,45"; thousands separators
                                            ' are left unchanged.
                                            JK_Dokument.Naglowek.RazemNetto = pojecienaglowka.InnerText.Trim.Replace(".", ",")

                                        Case Is = "InvoiceVatAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = pojecienaglowka.InnerText.Trim.Replace(".", ",")

                                        Case Is = "InvoiceGrossAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = pojecienaglowka.InnerText.Trim.Replace(".", ",")

                                        Case Is = "DateOfIssue".ToUpper
                                            ' The source date is read as eight digits with no
                                            ' separators; "12345678" becomes "1234-56-78". The
                                            ' same value fills both the issue date and the sale
                                            ' date.
                                            JK_Dokument.Naglowek.DataWystawienia = Mid(pojecienaglowka.InnerText.Trim, 1, 4) + "-" + Mid(pojecienaglowka.InnerText.Trim, 5, 2) + "-" + Mid(pojecienaglowka.InnerText.Trim, 7, 2)
                                            JK_Dokument.Naglowek.DataSprzedazy = Mid(pojecienaglowka.InnerText.Trim, 1, 4) + "-" + Mid(pojecienaglowka.InnerText.Trim, 5, 2) + "-" + Mid(pojecienaglowka.InnerText.Trim, 7, 2)

                                        Case Is = "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = pojecienaglowka.InnerText.Trim

                                        Case Is = "PaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = Mid(pojecienaglowka.InnerText.Trim, 1, 4) + "-" + Mid(pojecienaglowka.InnerText.Trim, 5, 2) + "-" + Mid(pojecienaglowka.InnerText.Trim, 7, 2)

                                        Case Is = "CurrencyCode".ToUpper
                                            JK_Dokument.Naglowek.Waluta = pojecienaglowka.InnerText.Trim

                                    End Select
                                Next
                            End If




                            ' Only InvoiceFrom fills Podmiot here, so the counterparty taken is
                            ' the issuer of the invoice.
                            If element.Name.ToUpper = "InvoiceFrom".ToUpper Then

                                For Each pojeciedostawcy As XmlElement In element
                                    Select Case pojeciedostawcy.Name.ToUpper
                                        Case Is = "AddressLine1".ToUpper
                                            JK_Dokument.Naglowek.Podmiot.Nazwa = pojeciedostawcy.InnerText.Trim

                                        Case Is = "AddressLine2".ToUpper
                                            JK_Dokument.Naglowek.Podmiot.Adres = pojeciedostawcy.InnerText.Trim

                                        Case Is = "AddressLine3".ToUpper
                                            ' AddressLine3 is split by position: its first 8
                                            ' characters, with spaces removed, become the postal
                                            ' code, and everything from character 9 on becomes the
                                            ' city. If the text is 8 characters or shorter, Mid
                                            ' returns an empty city.
                                            JK_Dokument.Naglowek.Podmiot.KodPocztowy = Mid(pojeciedostawcy.InnerText.Trim, 1, 8).Trim.Replace(" ", "")
                                            JK_Dokument.Naglowek.Podmiot.Miasto = Mid(pojeciedostawcy.InnerText.Trim, 9).Trim

                                        Case Is = "VatRegistrationNumber".ToUpper
                                            ' Spaces and dashes are stripped before Ustaw_NIP, so
                                            ' "123-456-78-90" is passed as "1234567890".
                                            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(pojeciedostawcy.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                        Case Else
                                            Module_JK_Funkcje.oo()
                                    End Select


                                Next

                            End If



                            ' Each Line element yields one InvoiceLine. Its children can come in
                            ' any order, and a child name that is not listed leaves that field at
                            ' its default.
                            If element.Name.ToUpper = "Line".ToUpper Then

                                Dim Pozycja As New InvoiceLine
                                For Each pojeciepozycji As XmlElement In element
                                    Select Case pojeciepozycji.Name.ToUpper


                                        Case Is = "PartNumberSupplied".ToUpper
                                            Pozycja.KodTowaru = pojeciepozycji.InnerText.Trim

                                        Case Is = "PartDescription".ToUpper
                                            Pozycja.Nazwa = pojeciepozycji.InnerText.Trim

                                        Case Is = "QuantitySent".ToUpper
                                            Pozycja.Ilosc = pojeciepozycji.InnerText.Trim.Replace(".", ",")

                                        Case Is = "UnitOfMeasure".ToUpper
                                            ' The raw unit text, DefaultUnit and the mapping
                                            ' strings go to Oddaj_Mapowanie_JM, whose return value
                                            ' becomes the unit.
                                            Pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(pojeciepozycji.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                                        Case Is = "InvoicePrice".ToUpper
                                            Pozycja.Cena = pojeciepozycji.InnerText.Trim.Replace(".", ",")

                                        Case Is = "VATRate".ToUpper
                                            ' CDbl parses under the current culture, so the comma
                                            ' form "23,00" reads as 23 only where comma is the
                                            ' decimal separator; text that is not numeric throws
                                            ' into the inner Catch.
                                            Pozycja.StawkaVAT = CDbl(pojeciepozycji.InnerText.Trim.Replace(".", ","))
                                            Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)

                                        Case Is = "EAN".ToUpper
                                            ' The EAN element's text is not copied; the field is
                                            ' set to an empty string.
                                            Pozycja.EAN = ""

                                    End Select
                                Next
                                ' The line is added after all its children are read, and the flag
                                ' is set even if none of them matched.
                                JK_Dokument.DodajPozycje(Pozycja)
                                Udalo_Sie_Cokolwiek_Znalezc = True
                            End If
                        Next
                        ' Runs once per top-level element, and an XmlDocument has exactly one, so
                        ' one successful parse adds JK_Dokument to JK_Dokumenty once.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next

                ' Pozycje.Length counts every line added to JK_Dokument, including any it held
                ' before this call.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim + vbCrLf + "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()

                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' In test mode the found-anything flag is returned; in normal mode True is
                ' returned.
                Return IIf(Czy_Test, Udalo_Sie_Cokolwiek_Znalezc, True)
            Catch ex As Exception
                ' Mapping failed part-way, so JK_Dokument may already hold some fields and lines;
                ' it is set to Nothing below, and the caller has to set it again.
                module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then

                    Module_Komunikat.JK_Komunikat(_Tlo.Tlo_1, _Ikona.Ikona_20, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If

                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            ' Reached when LoadXml rejects the text, before JK_Dokument is touched, yet it is
            ' still set to Nothing so both failure paths leave the same state.
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                Module_Komunikat.JK_Komunikat(_Tlo.Tlo_1, _Ikona.Ikona_20, "Błąd struktury XML", "Błąd struktury XML " + ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            JK_Dokument = Nothing
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Parses the layout with Invoice-Header, Invoice-Summary, Invoice-Parties and Invoice-Lines
    ''' sections; parameters, return value and failure handling match AGCO_Parts_Division.
    ''' </summary>
    Public Function Pentel(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean


        Dim Udalo_Sie_Cokolwiek_Znalezc As Boolean = False
        Try
            Dim DOCXML As New XmlDocument
            DOCXML.LoadXml(dok)
            Try

                For Each kategoria As Object In DOCXML
                    If TypeOf (kategoria) Is System.Xml.XmlElement Then

                        ' SelectNodes("*") returns element children only, so comments and text
                        ' nodes never reach the XmlElement cast.
                        For Each element As XmlElement In kategoria.SelectNodes("*")

                            ' Document totals come from the summary section, not from the header
                            ' section.
                            If element.Name.ToUpper = "Invoice-Summary".ToUpper Then

                                For Each pojecienaglowka As XmlElement In element.SelectNodes("*")

                                    Select Case pojecienaglowka.Name.ToUpper

                                        Case Is = "TotalNetAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemNetto = pojecienaglowka.InnerText.Trim.Replace(".", ",")

                                        Case Is = "TotalTaxAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = pojecienaglowka.InnerText.Trim.Replace(".", ",")

                                        Case Is = "TotalGrossAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = pojecienaglowka.InnerText.Trim.Replace(".", ",")

                                    End Select
                                Next
                            End If

                            ' Dates are copied exactly as written, with no reformatting, unlike
                            ' the eight-digit split in AGCO_Parts_Division.
                            If element.Name.ToUpper = "Invoice-Header".ToUpper Then

                                For Each pojecienaglowka As XmlElement In element.SelectNodes("*")

                                    Select Case pojecienaglowka.Name.ToUpper

                                        Case Is = "InvoiceDate".ToUpper
                                            JK_Dokument.Naglowek.DataWystawienia = pojecienaglowka.InnerText.Trim

                                        Case Is = "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = pojecienaglowka.InnerText.Trim

                                        Case Is = "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = pojecienaglowka.InnerText.Trim

                                        Case Is = "InvoicePaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = pojecienaglowka.InnerText.Trim

                                        Case Is = "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = pojecienaglowka.InnerText.Trim
                                    End Select
                                Next
                            End If

                            ' Only the Seller party fills Podmiot; any sibling party element is
                            ' iterated but ignored.
                            If element.Name.ToUpper = "Invoice-Parties".ToUpper Then

                                For Each dostawcaodbiorca As XmlElement In element.SelectNodes("*")
                                    If dostawcaodbiorca.Name.ToUpper = "Seller".ToUpper Then
                                        For Each pojeciedostawcy As XmlElement In dostawcaodbiorca.SelectNodes("*")
                                            Select Case pojeciedostawcy.Name.ToUpper
                                                Case Is = "Name".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = pojeciedostawcy.InnerText.Trim

                                                Case Is = "StreetAndNumber".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = pojeciedostawcy.InnerText.Trim

                                                Case Is = "PostalCode".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = pojeciedostawcy.InnerText.Trim

                                                Case Is = "CityName".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = pojeciedostawcy.InnerText.Trim

                                                Case Is = "TaxID".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(pojeciedostawcy.InnerText.Trim.Replace(" ", "").Replace("-", ""))


                                                Case Else
                                                    Module_JK_Funkcje.oo()
                                            End Select
                                        Next
                                    End If
                                Next
                            End If


                            ' Lines are nested three levels deep, Invoice-Lines then Line then
                            ' Line-Item, and only Line-Item elements create positions, so one Line
                            ' can add several.
                            If element.Name.ToUpper = "Invoice-Lines".ToUpper Then


                                For Each liniajpozycji901 As XmlElement In element.SelectNodes("*")
                                    If liniajpozycji901.Name.ToUpper = "Line".ToUpper Then

                                        For Each liniajpozycji902 As XmlElement In liniajpozycji901.SelectNodes("*")
                                            If liniajpozycji902.Name.ToUpper = "Line-Item".ToUpper Then

                                                ' A fresh InvoiceLine per Line-Item keeps values
                                                ' from one item from carrying into the next.
                                                Dim Pozycja As New InvoiceLine

                                                For Each pojeciepozycji As XmlElement In liniajpozycji902.SelectNodes("*")
                                                    Select Case pojeciepozycji.Name.ToUpper

                                                        Case Is = "SupplierItemCode".ToUpper
                                                            Pozycja.KodTowaru = pojeciepozycji.InnerText.Trim

                                                        Case Is = "ItemDescription".ToUpper
                                                            Pozycja.Nazwa = pojeciepozycji.InnerText.Trim

                                                        Case Is = "InvoiceQuantity".ToUpper
                                                            Pozycja.Ilosc = pojeciepozycji.InnerText.Trim.Replace(".", ",")

                                                        Case Is = "UnitOfMeasure".ToUpper
                                                            Pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(pojeciepozycji.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                                                        Case Is = "InvoiceUnitNetPrice".ToUpper
                                                            Pozycja.Cena = pojeciepozycji.InnerText.Trim.Replace(".", ",")
                                                        Case Is = "TaxRate".ToUpper
                                                            ' Same culture-dependent parse as in
                                                            ' AGCO_Parts_Division; the rate is passed to
                                                            ' Sprawdz_Flage_VAT right after it is set.
                                                            Pozycja.StawkaVAT = CDbl(pojeciepozycji.InnerText.Trim.Replace(".", ","))
                                                            Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)

                                                        Case Is = "EAN".ToUpper
                                                            Pozycja.EAN = pojeciepozycji.InnerText.Trim

                                                    End Select
                                                Next
                                                ' The flag is set for each Line-Item found, even one
                                                ' whose children all go unmatched.
                                                JK_Dokument.DodajPozycje(Pozycja)
                                                Udalo_Sie_Cokolwiek_Znalezc = True
                                            End If

                                        Next

                                    End If
                                Next
                            End If

                        Next
                        ' Appended once for the document element, after all its sections have been
                        ' read.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim + vbCrLf + "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()

                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' Same result rule as AGCO_Parts_Division: the found-anything flag in test mode,
                ' True otherwise.
                Return IIf(Czy_Test, Udalo_Sie_Cokolwiek_Znalezc, True)
            Catch ex As Exception
                module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then

                    Module_Komunikat.JK_Komunikat(_Tlo.Tlo_1, _Ikona.Ikona_20, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If

                ' Setting JK_Dokument to Nothing stops later code from using a partly filled
                ' document; the caller must set it again before another parse.
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            ' Malformed XML ends here before any field is set; the message is shown only outside
            ' test mode.
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                Module_Komunikat.JK_Komunikat(_Tlo.Tlo_1, _Ikona.Ikona_20, "Błąd struktury XML", "Błąd struktury XML " + ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            JK_Dokument = Nothing
            Return False
        End Try

    End Function

End Module
