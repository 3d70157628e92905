' Reads an invoice given as XML text into the shared JK_Dokument and adds it to JK_Dokumenty.
' KLEKS loads the string, walks the children of the root element, and fills the totals, header
' fields, delivery party and item lines. It then relabels and enables Form1's import buttons.
' JK_Dokument must already exist before the call, because its header and lines are written to here
' but never created. On any failure it hides the progress indicator, clears JK_Dokument and
' returns False, showing a message only outside test mode.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Partial Public Module JK_Module_XML2OPT_PZ


    ''' <summary>
    ''' dok is the whole XML text, not a path. With Czy_Test set, no message boxes appear, and the
    ''' result reports whether any line item was read rather than simply whether parsing succeeded.
    ''' </summary>
    Public Function KLEKS(ByVal dok As String, Optional Czy_Test As Boolean = False) As Boolean

        Dim xmlDoc As New System.Xml.XmlDocument

        ' Czy_Wypelniony becomes True once at least one Line-Item has been added, and it only
        ' affects the result in test mode.
        Dim Czy_Wypelniony As Boolean = False

        Try

            ' LoadXml throws on malformed text, and that is caught by the outer handler as a
            ' structure error. Every later failure, such as a bad number or date, lands in the
            ' inner handler instead.
            xmlDoc.LoadXml(dok)

            Try


                ' Enumerating the document yields its top-level nodes, such as an XML declaration
                ' and the root. Only element nodes pass the test below, so in a well-formed file
                ' only the root is processed.
                For Each childNode As Object In xmlDoc


                    If TypeOf childNode Is System.Xml.XmlElement Then
                        ' Only the element children are taken, here and in every section, so a
                        ' comment or text node among them is skipped.
                        For Each itemcd As System.Xml.XmlElement In childNode.SelectNodes("*")
                            ' Section names are compared after upper-casing both sides, so
                            ' "invoice-summary" matches as well as "Invoice-Summary".
                            If itemcd.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each itemcd2 As System.Xml.XmlElement In itemcd.SelectNodes("*")
                                    Select Case itemcd2.Name.ToUpper
                                        Case "TotalNetAmount".ToUpper
                                            ' Dots are turned into commas before conversion, so
                                            ' "1234.50" becomes "1234,50". That reads as 1234.5
                                            ' only under a culture whose decimal separator is the
                                            ' comma. Text that fails to convert throws and aborts
                                            ' the whole import.
                                            JK_Dokument.Naglowek.RazemNetto = CType(itemcd2.InnerText.Trim.Replace(".", ","), Double)
                                        Case "TotalTaxAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = CType(itemcd2.InnerText.Trim.Replace(".", ","), Double)
                                        Case "TotalGrossAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = CType(itemcd2.InnerText.Trim.Replace(".", ","), Double)
                                    End Select
                                Next

                            End If

                            ' Each header child is matched by name. Unknown names fall through the
                            ' Select without effect.
                            If itemcd.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each itemcd2 As System.Xml.XmlElement In itemcd.SelectNodes("*")
                                    Select Case itemcd2.Name.ToUpper
                                        Case "InvoiceDate".ToUpper
                                            ' Dates are converted from the trimmed text with the
                                            ' current culture's parsing rules, and unparsable text
                                            ' throws into the inner handler.
                                            JK_Dokument.Naglowek.DataWystawienia = CType(itemcd2.InnerText.Trim, Date)
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = CType(itemcd2.InnerText.Trim, Date)
                                        Case "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = itemcd2.InnerText.Trim
                                        Case "InvoicePaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = CType(itemcd2.InnerText.Trim, Date)
                                        Case "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = itemcd2.InnerText.Trim
                                    End Select

                                    ' This scan for Delivery sits inside the loop over header
                                    ' children, so the delivery party fields are assigned again on
                                    ' every pass with the same values.
                                    For Each itemcd3 As System.Xml.XmlElement In itemcd.SelectNodes("*")
                                        If itemcd3.Name.ToUpper = "Delivery".ToUpper Then
                                            For Each itemcd4 As System.Xml.XmlElement In itemcd3.SelectNodes("*")
                                                Select Case itemcd4.Name.ToUpper
                                                    Case "Name".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Nazwa = itemcd4.InnerText.Trim
                                                    Case "StreetAndNumber".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Adres = itemcd4.InnerText.Trim
                                                    Case "PostalCode".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.KodPocztowy = itemcd4.InnerText.Trim
                                                    Case "CityName".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Miasto = itemcd4.InnerText.Trim
                                                    Case "TaxID".ToUpper
                                                        ' Spaces and dashes are removed before the tax ID is
                                                        ' stored, so "12-34 56" is passed as "123456".
                                                        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(itemcd4.InnerText.Trim.Replace(" ", "").Replace("-", ""))

                                                    Case Else
                                                        Module_JK_Funkcje.oo()
                                                End Select
                                            Next
                                        End If
                                    Next
                                Next

                            End If


                            If itemcd.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each itemcd2 As System.Xml.XmlElement In itemcd.SelectNodes("*")
                                    If itemcd2.Name.ToUpper = "Line".ToUpper Then
                                        For Each itemcd3 As System.Xml.XmlElement In itemcd2.SelectNodes("*")
                                            If itemcd3.Name.ToUpper = "Line-Item".ToUpper Then

                                                ' Poz is reset for every Line-Item, so a field
                                                ' absent from one item keeps the default value
                                                ' rather than the value from the previous item.
                                                Dim Poz As InvoiceLine = Nothing
                                                For Each itemcd4 As System.Xml.XmlElement In itemcd3.SelectNodes("*")
                                                    Select Case itemcd4.Name.ToUpper
                                                        Case "SupplierItemCode".ToUpper
                                                            Poz.KodTowaru = itemcd4.InnerText.Trim
                                                        Case "ItemDescription".ToUpper
                                                            Poz.Nazwa = itemcd4.InnerText.Trim
                                                        Case "InvoiceQuantity".ToUpper
                                                            Poz.Ilosc = CType(itemcd4.InnerText.Trim.Replace(".", ","), Double)

                                                        Case "UnitOfMeasure".ToUpper
                                                            ' Unit text is translated through the mapping
                                                            ' routine with DefaultUnit as the fallback, and the
                                                            ' given mapping string is passed along with it.
                                                            Poz.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(itemcd4.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                                                        Case "InvoiceUnitNetPrice".ToUpper
                                                            Poz.Cena = CType(itemcd4.InnerText.Trim.Replace(".", ","), Double)
                                                        Case "TaxRate".ToUpper
                                                            ' The rate goes through Double and back to String to
                                                            ' normalise it, so "23.00" becomes "23". The flag is
                                                            ' then derived from that normalised text.
                                                            Poz.StawkaVAT = CType(CType(itemcd4.InnerText.Trim.Replace(".", ","), Double), String)
                                                            Poz.FlagaVAT = Sprawdz_Flage_VAT(Poz.StawkaVAT)
                                                        Case "EAN".ToUpper
                                                            Poz.EAN = itemcd4.InnerText.Trim

                                                    End Select
                                                Next
                                                ' An item is added only after all its child elements
                                                ' have been read, in document order.
                                                JK_Dokument.DodajPozycje(Poz)

                                                Czy_Wypelniony = True

                                            End If
                                        Next
                                    End If
                                Next
                            End If

                        Next

                        ' The document is added once for each root element, after all its sections
                        ' have been read.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next


                ' The button caption combines the document symbol read from the registry with the
                ' number of lines now in JK_Dokument.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' Outside test mode, a successful parse returns True even with no lines. In test
                ' mode, a file with totals but no Line-Item returns False.
                Return IIf(Czy_Test, Czy_Wypelniony, True)

            Catch ex As Exception
                ' NIEFAKTURY
                JK_Progres_Ukryj(JK_Progres)
                ' In test mode, the dialog and caption reset are skipped so that a trial parse
                ' stays silent.
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Ostrzezenie, _Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' Clearing JK_Dokument discards the partly filled document, so a caller must
                ' create a new one before the next call.
                JK_Dokument = Nothing
                Return False
            End Try

        Catch ex As Exception
            ' This handler mirrors the inner one but reports a structure error, which is reached
            ' chiefly when LoadXml rejects the text.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Ostrzezenie, _Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try

    End Function

End Module
