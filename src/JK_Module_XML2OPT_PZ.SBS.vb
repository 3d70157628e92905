' Reads an invoice XML string with Invoice-Header, Invoice-Parties, Invoice-Summary and
' Invoice-Lines sections into the shared JK_Dokument, adds that document to JK_Dokumenty and
' enables the import and compare buttons on Form1. SBS_Sp_z_oo walks the child sections of the
' root element by case-insensitive name. It adds up the summary totals, copies the seller and
' header fields, and builds one InvoiceLine per Line-Item, which it passes to
' JK_Dokument.DodajPozycje. JK_Dokument must exist before the call, and its totals are added with
' += onto whatever values it already holds. Two nested Try blocks separate unparsable XML from a
' failure while reading values. Both hide the progress indicator, clear JK_Dokument and return
' False, and show a message only outside test mode.
Imports System.Windows.Forms
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports System.Xml

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' With Czy_Test True, the result tells whether at least one Line-Item was read, and no error
    ''' message is shown. Otherwise a successful parse returns True.
    ''' </summary>
    Public Function SBS_Sp_z_oo(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        ' Becomes True only after a Line-Item has been added, so in test mode a file with no
        ' Invoice-Lines/Line/Line-Item path returns False.
        Dim czy_pozy_ok As Boolean = False

        Try
            Dim Dokument_XML As New XmlDocument()
            ' Text that is not well-formed XML throws here and is caught by the outer Catch, which
            ' reports a structure error.
            Dokument_XML.LoadXml(dok)

            Try
                ' Enumerating the XmlDocument yields its top-level nodes, such as the declaration,
                ' comments and the root element. Only an element passes the check, and each such
                ' element adds JK_Dokument to JK_Dokumenty once.
                For Each node1 In Dokument_XML
                    If TypeOf node1 Is XmlElement Then
                        ' Only the element children are taken, here and in every section, so a
                        ' comment or text node among them is skipped.
                        For Each node2 As XmlElement In CType(node1, XmlElement).SelectNodes("*")
                            ' Both sides are upper-cased, so "invoice-summary" also matches. The
                            ' four section checks are independent, so the sections may come in any
                            ' order.
                            If node2.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each node3 As XmlElement In node2.SelectNodes("*")
                                    If node3.Name.ToUpper = "Tax-Summary".ToUpper Then

                                        For Each node4 As XmlElement In node3.SelectNodes("*")
                                            ' There is one Tax-Summary-Line per VAT rate, so the
                                            ' amounts of every line are added up into the totals.
                                            If node4.Name.ToUpper = "Tax-Summary-Line".ToUpper Then
                                                For Each node5 As XmlElement In node4.SelectNodes("*")

                                                    Select Case node5.Name.ToUpper
                                                        Case "TaxableAmount".ToUpper
                                                            ' The point is turned into a comma before CDbl,
                                                            ' which parses with the current culture, so "123.45"
                                                            ' becomes "123,45" and then 123.45 under a
                                                            ' comma-decimal culture. Text that does not parse
                                                            ' throws into the inner Catch.
                                                            JK_Dokument.Naglowek.RazemNetto += CDbl(node5.InnerText.Trim.Replace(".", ","))
                                                        Case "TaxAmount".ToUpper
                                                            JK_Dokument.Naglowek.RazemVAT += CDbl(node5.InnerText.Trim.Replace(".", ","))
                                                        Case "GrossAmount".ToUpper
                                                            JK_Dokument.Naglowek.RazemBrutto += CDbl(node5.InnerText.Trim.Replace(".", ","))
                                                    End Select
                                                Next
                                            End If

                                        Next
                                    End If
                                Next
                            End If

                            If node2.Name.ToUpper = "Invoice-Parties".ToUpper Then
                                For Each node3 As XmlElement In node2.SelectNodes("*")
                                    If node3.Name.ToUpper = "Seller".ToUpper Then
                                        For Each node4 As XmlElement In node3.SelectNodes("*")
                                            Select Case node4.Name.ToUpper
                                                Case "Name".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = node4.InnerText.Trim
                                                Case "StreetAndNumber".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = node4.InnerText.Trim
                                                Case "PostalCode".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = node4.InnerText.Trim
                                                Case "CityName".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = node4.InnerText.Trim
                                                Case "TaxID".ToUpper
                                                    ' Spaces and hyphens are stripped before Ustaw_NIP
                                                    ' receives the value, so "123-456-32-18" arrives as
                                                    ' "1234563218".
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(node4.InnerText.Trim.Replace(" ", "").Replace("-", ""))

                                            End Select
                                        Next
                                    End If
                                Next
                            End If

                            If node2.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each node3 As XmlElement In node2.SelectNodes("*")
                                    Select Case node3.Name.ToUpper
                                        Case "InvoiceDate".ToUpper
                                            ' CDate parses with the current culture. A date it
                                            ' cannot read throws, and the whole document is
                                            ' discarded.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(node3.InnerText.Trim)
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(node3.InnerText.Trim)
                                        Case "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = node3.InnerText.Trim

                                        Case "InvoicePaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = CDate(node3.InnerText.Trim)
                                        Case "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = node3.InnerText.Trim

                                    End Select
                                Next
                            End If

                            If node2.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each node3 As XmlElement In node2.SelectNodes("*")
                                    If node3.Name.ToUpper = "Line".ToUpper Then
                                        For Each node4 As XmlElement In node3.SelectNodes("*")
                                            If node4.Name.ToUpper = "Line-Item".ToUpper Then
                                                ' A fresh InvoiceLine is made for each Line-Item.
                                                ' Elements missing from the XML leave the matching
                                                ' fields at their InvoiceLine defaults.
                                                Dim _NP As New InvoiceLine
                                                For Each node5 As XmlElement In node4.SelectNodes("*")
                                                    Select Case node5.Name.ToUpper
                                                        Case "LineNumber".ToUpper
                                                            _NP.LP = CInt(node5.InnerText.Trim)
                                                        Case "BuyerItemCode".ToUpper
                                                            _NP.Kod_u_Dostawcy = node5.InnerText.Trim
                                                        Case "SupplierItemCode".ToUpper
                                                            _NP.KodTowaru = node5.InnerText.Trim
                                                        Case "ItemDescription".ToUpper
                                                            _NP.Nazwa = node5.InnerText.Trim
                                                        Case "InvoiceQuantity".ToUpper
                                                            _NP.Ilosc = CDbl(node5.InnerText.Trim.Replace(".", ","))
                                                        Case "UnitOfMeasure".ToUpper
                                                            ' Passes the raw unit text, DefaultUnit, a title and
                                                            ' the mapping text to Oddaj_Mapowanie_JM, which
                                                            ' decides the unit stored in JM.
                                                            _NP.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(node5.InnerText.Trim,
                                                                                                            DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>",
                                                                                                            "PCE^SZT#L^LITR#L.^LITR", False)

                                                        Case "InvoiceUnitNetPrice".ToUpper
                                                            _NP.Cena = CDbl(node5.InnerText.Trim.Replace(".", ","))
                                                        Case "TaxRate".ToUpper
                                                            ' Going through CDbl and back to a string normalises
                                                            ' the rate text: "23.00" becomes "23,00", then 23,
                                                            ' then "23". Sprawdz_Flage_VAT then derives the flag
                                                            ' from that normalised text.
                                                            _NP.StawkaVAT = CStr(CDbl(node5.InnerText.Trim.Replace(".", ",")))
                                                            _NP.FlagaVAT = Sprawdz_Flage_VAT(_NP.StawkaVAT)
                                                        Case "EAN".ToUpper
                                                            _NP.EAN = node5.InnerText.Trim

                                                    End Select
                                                Next
                                                ' The line is added only after all of its child
                                                ' elements have been read. A conversion error inside
                                                ' a Line-Item aborts before this point, so that line
                                                ' is never added.
                                                JK_Dokument.DodajPozycje(_NP)
                                                czy_pozy_ok = True
                                            End If
                                        Next

                                    End If
                                Next
                            End If

                        Next
                        ' Runs after every section of this root element has been handled, even
                        ' when none of the names matched.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next


                ' The button caption shows the document symbol read from the registry and the
                ' number of lines now in JK_Dokument. Refresh repaints the button at once, before
                ' the method returns.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True


                ' IIf returns Object, which is converted to Boolean on return. Outside test mode
                ' this is True even when no lines were read.
                Return IIf(Czy_Test, czy_pozy_ok, True)
            Catch ex As Exception
                ' Reached when a value fails to convert or a field assignment throws after the XML
                ' has loaded. Any totals and lines already written are abandoned with JK_Dokument.
                JK_Progres_Ukryj(JK_Progres)
                If Not Czy_Test Then
                    JK_Komunikat(_Tlo.Tlo_Czerwony, _Ikona.Bladd, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    ' Resets the caption without the line count, so it does not describe a
                    ' document that was discarded.
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' Clearing the shared document means callers find no document after a failed
                ' parse.
                JK_Dokument = Nothing

                Return False
            End Try
        Catch ex As Exception
            ' Reached mainly when LoadXml rejects the text, before any field of JK_Dokument has
            ' been touched.
            JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Komunikat(_Tlo.Tlo_Czerwony, _Ikona.Bladd, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing

            ' Both failure paths return False in test and normal mode alike.
            Return False
        End Try
    End Function

End Module
