' Two functions read invoice XML text in two different layouts into the shared JK_Dokument, append
' it to JK_Dokumenty and enable the save and compare buttons on Form1. Each reads header fields,
' invoice lines and totals. ImportXmlFormat1 takes the seller from the XML, while ImportXmlFormat2
' blanks the seller and takes the tax ID from a registry setting. Both write into JK_Dokument
' without creating it, so the caller must set it up first. On any failure both hide JK_Progres,
' show a message unless in test mode, set JK_Dokument to Nothing and return False.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Parses dok as XML text, not as a path, because LoadXml is used. Sections and fields are
    ''' matched by exact, case-sensitive element names, and unknown ones are ignored.
    ''' </summary>
    Public Function ImportXmlFormat1(dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        ' Set only after an Item is added, and read only in test mode.
        Dim Czy_Jest_Min_Jedna_Pozycja As Boolean = False

        ' The inner Try catches every exception raised after LoadXml. This handler therefore runs
        ' when LoadXml rejects the text, or when the inner handler itself throws.
        Try

            Dim xmlDoc As New System.Xml.XmlDocument
            xmlDoc.LoadXml(dok)

            Try

                ' Enumerating the document yields its top-level nodes, such as the declaration,
                ' comments and the root element. The type test keeps only the root, so for
                ' well-formed XML the body runs once.
                For Each x As Object In xmlDoc

                    If TypeOf x Is System.Xml.XmlElement Then

                        ' Every child of the root is cast to XmlElement, so a comment or text node
                        ' there throws and ends in the decoding-error branch.
                        For Each e1 As System.Xml.XmlElement In x

                            If e1.Name = "InvoiceHeader" Then

                                For Each e2 As System.Xml.XmlElement In e1

                                    Select Case e2.Name

                                        Case "Date"

                                            ' CDate parses with the current culture. A date it
                                            ' cannot read throws, and fields already filled stay
                                            ' until JK_Dokument is cleared in the handler.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(e2.InnerText.Trim)

                                        Case "InvoiceIssueDate"

                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(e2.InnerText.Trim)

                                        Case "InvoiceNumber"

                                            JK_Dokument.Naglowek.NumerObcy = e2.InnerText.Trim

                                        Case "InvoiceDueDate"

                                            JK_Dokument.Naglowek.Termin = CDate(e2.InnerText.Trim)

                                        Case "InvoiceCurrencyCoded"

                                            JK_Dokument.Naglowek.Waluta = e2.InnerText.Trim

                                        Case Else

                                            oo()

                                    End Select

                                Next

                            ElseIf e1.Name = "InvoiceParty" Then

                                For Each e2 As System.Xml.XmlElement In e1

                                    If e2.Name = "SellerParty" Then

                                        ' This loop walks e1 again rather than e2. With one
                                        ' SellerParty the fields are read once; with several, each
                                        ' pass rereads them all and the last one's values remain.
                                        For Each e3 As System.Xml.XmlElement In e1

                                            If e3.Name = "SellerParty" Then

                                                For Each e4 As System.Xml.XmlElement In e3

                                                    Select Case e4.Name

                                                        Case "Name"

                                                            JK_Dokument.Naglowek.Podmiot.Nazwa = e4.InnerText.Trim

                                                        Case "PostalCode"

                                                            JK_Dokument.Naglowek.Podmiot.KodPocztowy = e4.InnerText.Trim

                                                        Case "City"

                                                            JK_Dokument.Naglowek.Podmiot.Miasto = e4.InnerText.Trim

                                                        Case "TaxID"

                                                            ' Spaces and dashes are removed before the tax ID is
                                                            ' stored, so "123-456 78 90" is passed as
                                                            ' "1234567890".
                                                            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(e4.InnerText.Trim.Replace(" ", "").Replace("-", ""))

                                                    End Select

                                                Next

                                            End If

                                        Next

                                    End If

                                Next

                            ElseIf e1.Name = "InvoiceDetail" Then

                                For Each e2 As System.Xml.XmlElement In e1

                                    If e2.Name = "Item" Then

                                        ' A new line is built for each Item. Fields missing from
                                        ' the XML keep InvoiceLine's defaults, and the line is
                                        ' added even if it has no children.
                                        Dim p As New InvoiceLine

                                        For Each e3 As System.Xml.XmlElement In e2

                                            Select Case e3.Name

                                                Case "SellerItemID"

                                                    p.KodTowaru = e3.InnerText.Trim

                                                Case "Name"

                                                    p.Nazwa = e3.InnerText.Trim

                                                Case "EAN"

                                                    p.EAN = e3.InnerText.Trim

                                                Case "QuantityValue"

                                                    ' The dot becomes a comma before CDbl, which parses
                                                    ' with the current culture. Under a comma-decimal
                                                    ' culture, "12.50" becomes "12,50" and gives 12.5.
                                                    p.Ilosc = CDbl(e3.InnerText.Trim.Replace(".", ","))

                                                Case "UnitOfMeasure"

                                                    ' The raw unit text is mapped through
                                                    ' Oddaj_Mapowanie_JM, with DefaultUnit and the
                                                    ' mapping named in the call.
                                                    p.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(e3.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                                                Case "UnitPriceValue"

                                                    p.Cena = CDbl(e3.InnerText.Trim.Replace(".", ","))

                                                Case "TaxPercent"

                                                    p.StawkaVAT = CDbl(e3.InnerText.Trim.Replace(".", ","))
                                                    ' This must follow the rate assignment, because the
                                                    ' flag is derived from p.StawkaVAT.
                                                    p.FlagaVAT = Sprawdz_Flage_VAT(p.StawkaVAT)

                                            End Select

                                        Next

                                        JK_Dokument.DodajPozycje(p)
                                        Czy_Jest_Min_Jedna_Pozycja = True

                                    End If

                                Next

                            ElseIf e1.Name = "InvoiceSummary" Then

                                For Each e2 As System.Xml.XmlElement In e1

                                    Select Case e2.Name

                                        Case "NetValue"

                                            ' Totals are taken as given in the XML and are not
                                            ' recomputed from the lines.
                                            JK_Dokument.Naglowek.RazemNetto = CDbl(e2.InnerText.Trim.Replace(".", ","))

                                        Case "TaxValue"

                                            JK_Dokument.Naglowek.RazemVAT = CDbl(e2.InnerText.Trim.Replace(".", ","))

                                        Case "GrossValue"

                                            JK_Dokument.Naglowek.RazemBrutto = CDbl(e2.InnerText.Trim.Replace(".", ","))

                                    End Select

                                Next

                            End If

                        Next

                        ' The document is listed only after all sections of the root have been
                        ' read. If a later step throws, the handler does not remove this entry.
                        JK_Dokumenty.Add(JK_Dokument)

                    End If

                Next

                ' The count comes from Pozycje.Length, so three Items give "liczba pozycji: 3".
                ' Refresh repaints the button before the function returns.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' Test mode still enables the buttons and appends to JK_Dokumenty. It only
                ' changes the result and suppresses the message.
                Return IIf(Czy_Test, Czy_Jest_Min_Jedna_Pozycja, True)

            Catch ex As Exception

                ' The handler leaves the buttons as they were. Setting JK_Dokument to Nothing
                ' means the caller must create a new document before the next import.
                JK_Progres_Ukryj(JK_Progres)

                If Not Czy_Test Then

                    JK_Komunikat(_Tlo.Czerwony, _Ikona.Czerwona_X, "", "Błąd dekodowania danych pliku XML" & "||" & "Może wybrany jest zły typ pliku? " & "||" & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)

                    ' The label is reset to the symbol only, without a line count.
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

                End If

                JK_Dokument = Nothing

                Return False

            End Try

        Catch ex As Exception

            ' This message names a structure error, which separates text LoadXml cannot parse from
            ' content that fails conversion.
            JK_Progres_Ukryj(JK_Progres)

            If Not Czy_Test Then

                JK_Komunikat(_Tlo.Czerwony, _Ikona.Czerwona_X, "", "Błąd struktury XML" & "||" & "Może wybrany jest zły typ pliku? " & "||" & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

            End If

            JK_Dokument = Nothing

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Same flow as ImportXmlFormat1, with other element names matched case-insensitively. The
    ''' seller is not read from the XML.
    ''' </summary>
    Public Function ImportXmlFormat2(dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        Dim Czy_Jest_Min_Jedna_Pozycja As Boolean = False

        Try

            Dim xmlDoc As New System.Xml.XmlDocument
            xmlDoc.LoadXml(dok)

            Try

                For Each x As Object In xmlDoc

                    If TypeOf x Is System.Xml.XmlElement Then

                        ' Only the element children are taken, here and in every section, so a
                        ' comment or text node among them is skipped.
                        For Each e1 As System.Xml.XmlElement In x.SelectNodes("*")

                            ' Both sides are upper-cased, so "invoice-summary" also matches. The
                            ' separate If blocks act like ElseIf, because the names are distinct
                            ' and at most one can match.
                            If e1.Name.ToUpper = "Invoice-Summary".ToUpper Then

                                For Each e2 As System.Xml.XmlElement In e1.SelectNodes("*")

                                    Select Case e2.Name.ToUpper

                                        Case "TotalNetAmount".ToUpper

                                            ' Same dot-to-comma conversion as in ImportXmlFormat1,
                                            ' which relies on a comma-decimal current culture.
                                            JK_Dokument.Naglowek.RazemNetto = CDbl(e2.InnerText.Trim.Replace(".", ","))

                                        Case "TotalTaxAmount".ToUpper

                                            JK_Dokument.Naglowek.RazemVAT = CDbl(e2.InnerText.Trim.Replace(".", ","))

                                        Case "TotalGrossAmount".ToUpper

                                            JK_Dokument.Naglowek.RazemBrutto = CDbl(e2.InnerText.Trim.Replace(".", ","))

                                    End Select

                                Next

                            End If

                            If e1.Name.ToUpper = "Invoice-Header".ToUpper Then

                                For Each e2 As System.Xml.XmlElement In e1.SelectNodes("*")

                                    Select Case e2.Name.ToUpper

                                        Case "InvoiceDate".ToUpper

                                            ' CDate uses the current culture. An unreadable date
                                            ' throws into the decoding-error handler.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(e2.InnerText.Trim)

                                        Case "SalesDate".ToUpper

                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(e2.InnerText.Trim)

                                        Case "InvoiceNumber".ToUpper

                                            JK_Dokument.Naglowek.NumerObcy = e2.InnerText.Trim

                                        Case "InvoicePaymentDueDate".ToUpper

                                            JK_Dokument.Naglowek.Termin = CDate(e2.InnerText.Trim)

                                        Case "InvoiceCurrency".ToUpper

                                            JK_Dokument.Naglowek.Waluta = e2.InnerText.Trim

                                    End Select

                                Next

                            End If

                            If e1.Name.ToUpper = "Invoice-Lines".ToUpper Then

                                For Each e2 As System.Xml.XmlElement In e1.SelectNodes("*")

                                    ' A line object is created for each child, but only Line
                                    ' children are filled and added; the others are discarded.
                                    Dim p As New InvoiceLine

                                    If e2.Name.ToUpper = "Line".ToUpper Then

                                        For Each e3 As System.Xml.XmlElement In e2.SelectNodes("*")

                                            Select Case e3.Name.ToUpper

                                                Case "SupplierItemCode".ToUpper

                                                    p.KodTowaru = e3.InnerText.Trim

                                                Case "ItemDescription".ToUpper

                                                    p.Nazwa = e3.InnerText.Trim

                                                Case "InvoiceQuantity".ToUpper

                                                    p.Ilosc = CDbl(e3.InnerText.Trim.Replace(".", ","))

                                                Case "UnitOfMeasure".ToUpper

                                                    p.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(e3.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                                                Case "InvoiceUnitNetPrice".ToUpper

                                                    p.Cena = CDbl(e3.InnerText.Trim.Replace(".", ","))

                                                Case "TaxRate".ToUpper

                                                    p.StawkaVAT = CDbl(e3.InnerText.Trim.Replace(".", ","))
                                                    ' The flag is derived from the rate just stored, so
                                                    ' these two lines must stay in this order.
                                                    p.FlagaVAT = Sprawdz_Flage_VAT(p.StawkaVAT)

                                                Case "EAN".ToUpper

                                                    p.EAN = e3.InnerText.Trim

                                            End Select

                                        Next

                                        JK_Dokument.DodajPozycje(p)

                                        ' Only this flag decides the test-mode result, so a file
                                        ' with no Line elements returns False in test mode.
                                        Czy_Jest_Min_Jedna_Pozycja = True

                                    End If

                                Next

                            End If

                        Next

                        ' The seller fields are set only after this point, which is why the entry
                        ' is replaced further down.
                        JK_Dokumenty.Add(JK_Dokument)

                    End If

                Next

                ' This layout's seller is not parsed, so the seller fields are blanked. The tax ID
                ' comes from the registry setting, with spaces and dashes stripped as in
                ' ImportXmlFormat1. The listed copy of the document is then replaced, so it holds
                ' them too.
                JK_Dokument.Naglowek.Podmiot.Nazwa = ""
                JK_Dokument.Naglowek.Podmiot.Adres = ""
                JK_Dokument.Naglowek.Podmiot.KodPocztowy = ""
                JK_Dokument.Naglowek.Podmiot.Miasto = ""
                JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(JK_Rejestry.Rejestr_Odczytaj("Domyślny NIP kontrahenta dla formatu: 'XML 2 (np. 35660302.xml)'", False).ToString.Trim.Replace(" ", "").Replace("-", ""))
                ' Count - 1 is the entry appended at the Add above, since nothing else is appended
                ' in between. The list is not empty here, because LoadXml demands a root element.
                JK_Dokumenty(JK_Dokumenty.Count - 1) = JK_Dokument

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' IIf returns Object, which is converted to Boolean on return. Outside test mode
                ' the result is True even with no lines.
                Return IIf(Czy_Test, Czy_Jest_Min_Jedna_Pozycja, True)

            Catch ex As Exception

                ' This handler passes a separate title and message to JK_Komunikat. As in
                ' ImportXmlFormat1, the buttons are left as they were.
                JK_Progres_Ukryj(JK_Progres)

                If Not Czy_Test Then

                    JK_Komunikat(_Tlo.Czerwony, _Ikona.Czerwona_X, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)

                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

                End If

                JK_Dokument = Nothing

                Return False

            End Try

        Catch ex As Exception

            ' This handler runs for text LoadXml cannot parse, or when the inner handler itself
            ' throws.
            JK_Progres_Ukryj(JK_Progres)

            If Not Czy_Test Then

                JK_Komunikat(_Tlo.Czerwony, _Ikona.Czerwona_X, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

            End If

            JK_Dokument = Nothing

            Return False

        End Try

    End Function

End Module
