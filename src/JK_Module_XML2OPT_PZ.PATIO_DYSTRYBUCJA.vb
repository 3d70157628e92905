' Reads an invoice XML text into the shared JK_Dokument, filling header totals, dates, number,
' currency, seller data and one line item per Line-Item element. The document is then appended to
' JK_Dokumenty, and the import buttons on Form1 are relabelled and enabled. Malformed XML and
' value conversion errors are caught separately, and both clear JK_Dokument and return False. In
' test mode no message is shown, and success means at least one line item was found.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports System.Xml
Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' The function does not create JK_Dokument, so the caller must have set it up before the call.
    ''' With Czy_Test True the function stays silent on errors and reports whether any Line-Item was
    ''' read.
    ''' </summary>
    Public Function PATIO_DYSTRYBUCJA_SP_ZOO(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        PATIO_DYSTRYBUCJA_SP_ZOO = False
        ' This flag becomes True once a Line-Item has been added, and the test-mode result is
        ' taken from it.
        Dim pozycja_linia As Boolean = False

        ' The outer handler catches failures from LoadXml, that is text that is not well-formed
        ' XML. The inner handler catches failures while reading the values.
        Try
            ' Create a document object.  
            Dim xmlDoc As New XmlDocument()

            ' Load the XML document.  
            xmlDoc.LoadXml(dok)
            Try
                ' Iterating the document yields its top-level nodes, and only the root element
                ' passes the check. Only the element children are taken, here and in every section,
                ' so a comment or text node among them is skipped.
                For Each element As Object In xmlDoc
                    If TypeOf element Is XmlElement Then
                        For Each subelement As XmlElement In CType(element, XmlElement).SelectNodes("*")
                            ' Element names are compared case-insensitively by upper-casing both
                            ' sides. The sections are matched by name, so they may appear in any
                            ' order.
                            If subelement.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each child As XmlElement In subelement.SelectNodes("*")
                                    Select Case child.Name.ToUpper
                                        Case "TotalNetAmount".ToUpper
                                            ' The dot is replaced by a comma before CDbl, which
                                            ' parses using the current culture. For example,
                                            ' "1234.50" becomes "1234,50". Text that cannot be
                                            ' converted throws an exception, which ends in the
                                            ' inner Catch.
                                            JK_Dokument.Naglowek.RazemNetto = CDbl(child.InnerText.Trim.Replace(".", ","))
                                        Case "TotalTaxAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = CDbl(child.InnerText.Trim.Replace(".", ","))
                                        Case "TotalGrossAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = CDbl(child.InnerText.Trim.Replace(".", ","))
                                    End Select

                                Next
                            End If
                            If subelement.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each child As XmlElement In subelement.SelectNodes("*")
                                    'InvoiceDate
                                    'SalesDate
                                    'InvoiceNumber
                                    'InvoicePaymentDueDate
                                    'InvoiceCurrency
                                    Select Case child.Name.ToUpper
                                        Case "InvoiceDate".ToUpper
                                            ' CDate also depends on the current culture. A date it
                                            ' cannot read aborts the whole import through the
                                            ' inner Catch.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(child.InnerText.Trim)
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(child.InnerText.Trim)
                                        Case "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = child.InnerText.Trim
                                        Case "InvoicePaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = CDate(child.InnerText.Trim)
                                        Case "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = child.InnerText.Trim
                                    End Select
                                Next
                            End If
                            ' The Invoice-Parties element names the seller, and its details are
                            ' written into Naglowek.Podmiot.
                            If subelement.Name.ToUpper = "Invoice-Parties".ToUpper Then
                                For Each child As XmlElement In subelement.SelectNodes("*")
                                    ' Only the Seller child is read, and any other child of
                                    ' Invoice-Parties is skipped.
                                    If child.Name.ToUpper = "Seller".ToUpper Then
                                        'NIP
                                        'nazwa
                                        'adres
                                        For Each detail As XmlElement In child.SelectNodes("*")
                                            Select Case detail.Name.ToUpper
                                                'Name 
                                                'StreetAndNumber 
                                                'PostalCode 
                                                'CityName 
                                                'TaxID 
                                                Case "Name".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = detail.InnerText.Trim
                                                Case "StreetAndNumber".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = detail.InnerText.Trim
                                                Case "PostalCode".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = detail.InnerText.Trim
                                                Case "CityName".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = detail.InnerText.Trim
                                                Case "TaxID".ToUpper
                                                    ' Spaces and dashes are stripped before the tax ID
                                                    ' is passed on. For example, "123-456 78 90" becomes
                                                    ' "1234567890".
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(detail.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                Case Else
                                                    Module_JK_Funkcje.oo()
                                            End Select
                                        Next
                                    End If
                                Next
                            End If
                            If subelement.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each child As XmlElement In subelement.SelectNodes("*")
                                    If child.Name.ToUpper = "Line".ToUpper Then
                                        For Each item_line As XmlElement In child.SelectNodes("*")
                                            ' Each Line-Item builds a fresh InvoiceLine, and any
                                            ' field whose element is absent keeps its default
                                            ' value.
                                            If item_line.Name.ToUpper = "Line-Item".ToUpper Then
                                                Dim pozycja As New InvoiceLine
                                                For Each detail As XmlElement In item_line.SelectNodes("*")
                                                    Select Case detail.Name.ToUpper
                                                        Case "SupplierItemCode".ToUpper
                                                            pozycja.KodTowaru = detail.InnerText.Trim
                                                            ' The supplier's code is used both as the item code
                                                            ' and as the supplier-side code.
                                                            pozycja.Kod_u_Dostawcy = detail.InnerText.Trim
                                                        Case "ItemDescription".ToUpper 'nazwa towaru
                                                            pozycja.Nazwa = detail.InnerText.Trim
                                                        Case "InvoiceQuantity".ToUpper
                                                            'XML
                                                            '<InvoiceQuantity>2PCE</InvoiceQuantity>
                                                            '<UnitOfMeasure>PC</UnitOfMeasure>
                                                            pozycja.Ilosc = CDbl(detail.InnerText.Trim.Replace(".", ","))
                                                        Case "UnitOfMeasure".ToUpper
                                                            ' The raw unit text, DefaultUnit and a mapping
                                                            ' specification are handed to the shared mapping
                                                            ' routine, and its result becomes the line's unit.
                                                            pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(detail.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                        Case "InvoiceUnitNetPrice".ToUpper
                                                            pozycja.Cena = CDbl(detail.InnerText.Trim.Replace(".", ","))
                                                        Case "TaxRate".ToUpper
                                                            ' The rate is converted to Double and back to text,
                                                            ' which normalises its form. For example, "23.00" is
                                                            ' stored as "23" under a culture that reads the
                                                            ' comma as the decimal separator. The VAT flag is
                                                            ' then derived from this normalised text.
                                                            pozycja.StawkaVAT = CStr(CDbl(detail.InnerText.Trim.Replace(".", ",")))
                                                            pozycja.FlagaVAT = Sprawdz_Flage_VAT(pozycja.StawkaVAT)
                                                        Case "EAN".ToUpper
                                                            pozycja.EAN = detail.InnerText.Trim
                                                    End Select
                                                Next
                                                ' The line is added only after all its child
                                                ' elements have been read, so the added item is
                                                ' complete.
                                                JK_Dokument.DodajPozycje(pozycja)
                                                pozycja_linia = True
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                        ' This runs once for each top-level element, which in practice means once
                        ' for the root.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next
                ' The button label shows the document symbol read by Rejestr_Odczytaj and the
                ' number of lines collected. Refresh repaints it straight away.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' In normal mode any successful parse returns True. In test mode a document with
                ' no Line-Item returns False even though parsing succeeded.
                Return IIf(Czy_Test, pozycja_linia, True)
            Catch ex As Exception
                ' The progress display is hidden on every failure path, in test mode too.
                JK_Progres_Ukryj(JK_Progres)
                ' In test mode the message box and the button relabelling are skipped, so a failed
                ' probe leaves the UI unchanged.
                If Not Czy_Test Then
                    JK_Komunikat(_Tlo.Tlo_1, _Ikona.Ikona_20, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' JK_Dokument is cleared so that later code does not work on a partly filled
                ' document.
                JK_Dokument = Nothing
                PATIO_DYSTRYBUCJA_SP_ZOO = False
                Exit Function
            End Try
        Catch ex As Exception
            ' Same cleanup as the inner handler, but the message reports a structural XML error
            ' instead of a decoding error.
            JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Komunikat(_Tlo.Tlo_1, _Ikona.Ikona_20, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            PATIO_DYSTRYBUCJA_SP_ZOO = False
            Exit Function
        End Try
    End Function

End Module
