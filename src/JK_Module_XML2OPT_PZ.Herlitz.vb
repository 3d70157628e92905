' Reads a Herlitz invoice held as an XML string into the shared JK_Dokument: totals, header dates,
' number and currency, seller details, and one InvoiceLine for each Line-Item. It then appends
' that document to JK_Dokumenty and sets up Form1's import buttons. Element names are compared
' after upper-casing both sides, so case does not matter, and elements that are not recognised are
' skipped. Decimal points in amounts are turned into commas before storage. Malformed XML and
' errors while reading are caught by separate handlers; each hides the progress indicator, clears
' JK_Dokument and returns False, and shows a dialog only outside test mode.
Imports System.Xml
Imports JK_Bibliotekax_4

Partial Public Module JK_Module_XML2OPT_PZ


#Region "Moduł Herlitz"

#Region "Odczytanie dokumentu Herlitz"
    ''' <summary>
    ''' With Czy_Test True, errors raise no dialog, and success returns whether at least one
    ''' Line-Item was read; with it False, success always returns True.
    ''' </summary>
    Public Function Herlitz(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        ' One variable is reused for every Line-Item; it is filled field by field and then handed
        ' to DodajPozycje.
        Dim Pozycja_XML As InvoiceLine

        Dim Czy_Sa_Pozycje As Boolean = False
        Try

            ' LoadXml throws on text that is not well-formed XML, which ends up in the outer
            ' handler ("Błąd struktury XML") and not the inner one.
            Dim doc As New XmlDocument()
            doc.LoadXml(dok)

            Try
                ' Only element nodes are walked, so the XML declaration and comments are
                ' skipped.
                For Each zbior As Object In doc
                    If TypeOf zbior Is XmlElement Then
                        ' SelectNodes("*") yields only the direct element children of the root, so
                        ' the sections must sit one level below it.
                        For Each p1 As XmlElement In zbior.SelectNodes("*")
                            If p1.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each P1_1 As XmlElement In p1.SelectNodes("*")
                                    Select Case P1_1.Name.ToUpper
                                        Case "TotalNetAmount".ToUpper
                                            ' Totals are copied as text, with the point turned
                                            ' into a comma, e.g. "1234.56" becomes "1234,56"; they
                                            ' are not checked against the lines.
                                            JK_Dokument.Naglowek.RazemNetto = P1_1.InnerText.Trim.Replace(".", ",")
                                        Case "TotalTaxAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = P1_1.InnerText.Trim.Replace(".", ",")
                                        Case "TotalGrossAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = P1_1.InnerText.Trim.Replace(".", ",")
                                    End Select
                                Next
                            End If
                            If p1.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each P1_1 As XmlElement In p1.SelectNodes("*")
                                    Select Case P1_1.Name.ToUpper
                                        Case "InvoiceDate".ToUpper
                                            ' Dates and the due date are stored exactly as they
                                            ' appear in the XML, trimmed but not parsed.
                                            JK_Dokument.Naglowek.DataWystawienia = P1_1.InnerText.Trim
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = P1_1.InnerText.Trim
                                        Case "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = P1_1.InnerText.Trim
                                        Case "InvoicePaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = P1_1.InnerText.Trim
                                        Case "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = P1_1.InnerText.Trim
                                    End Select
                                Next
                            End If
                            If p1.Name.ToUpper = "Invoice-Parties".ToUpper Then
                                For Each p1_1 As XmlElement In p1.SelectNodes("*")
                                    ' Only the Seller party is read; any other child of
                                    ' Invoice-Parties is passed over.
                                    If p1_1.Name.ToUpper = "Seller".ToUpper Then
                                        For Each p1_1_1 As XmlElement In p1_1.SelectNodes("*")
                                            Select Case p1_1_1.Name.ToUpper
                                                Case "Name".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = p1_1_1.InnerText.Trim
                                                Case "StreetAndNumber".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = p1_1_1.InnerText.Trim
                                                Case "PostalCode".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = p1_1_1.InnerText.Trim
                                                Case "CityName".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = p1_1_1.InnerText.Trim
                                                Case "TaxID".ToUpper
                                                    ' Spaces and hyphens are removed before the tax ID
                                                    ' is stored, e.g. "123-456-78 90" becomes
                                                    ' "1234567890".
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(p1_1_1.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                Case Else

                                                    ' Any Seller child other than the five handled names
                                                    ' goes to this library call instead of being stored.
                                                    JK_Bibliotekax_4.Module_JK_Funkcje.JK_Funkcje_Do_Zrobienia_Przypomnienie()
                                            End Select
                                        Next
                                    End If
                                Next
                            End If
                            If p1.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each p1_1 As XmlElement In p1.SelectNodes("*")
                                    If p1_1.Name.ToUpper = "Line".ToUpper Then
                                        For Each p1_1_2 As XmlElement In p1_1.SelectNodes("*")
                                            If p1_1_2.Name.ToUpper = "Line-Item".ToUpper Then
                                                ' Cleared before each Line-Item so that a field
                                                ' missing from this item keeps no value from the
                                                ' previous one.
                                                Pozycja_XML = Nothing

                                                For Each P1_1_2_1 As XmlElement In p1_1_2.SelectNodes("*")
                                                    Select Case P1_1_2_1.Name.ToUpper
                                                        Case "SupplierItemCode".ToUpper
                                                            Pozycja_XML.KodTowaru = P1_1_2_1.InnerText.Trim
                                                        Case "ItemDescription".ToUpper
                                                            Pozycja_XML.Nazwa = P1_1_2_1.InnerText.Trim
                                                        Case "InvoiceQuantity".ToUpper
                                                            ' Quantity stays text; "12.5" is stored as "12,5".
                                                            Pozycja_XML.Ilosc = P1_1_2_1.InnerText.Trim.Replace(".", ",")
                                                        Case "UnitOfMeasure".ToUpper
                                                            ' The unit code is passed through the library's unit
                                                            ' mapping, with DefaultUnit and the mapping text
                                                            ' PCE^SZT#L^LITR#L.^LITR as arguments.
                                                            Pozycja_XML.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(P1_1_2_1.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                                                        Case "InvoiceUnitNetPrice".ToUpper
                                                            Pozycja_XML.Cena = P1_1_2_1.InnerText.Trim.Replace(".", ",")
                                                        Case "TaxRate".ToUpper
                                                            ' The rate goes through CDbl after the comma swap,
                                                            ' which gives a normalised number under a
                                                            ' comma-decimal culture: "23.00" becomes "23,00",
                                                            ' then 23, then "23". Text that is not numeric
                                                            ' throws here and ends in the inner handler.
                                                            Pozycja_XML.StawkaVAT = CStr(CDbl(P1_1_2_1.InnerText.Trim.Replace(".", ",")))
                                                            Pozycja_XML.FlagaVAT = Sprawdz_Flage_VAT(Pozycja_XML.StawkaVAT)
                                                        Case "EAN".ToUpper
                                                            Pozycja_XML.EAN = P1_1_2_1.InnerText.Trim
                                                    End Select

                                                Next
                                                ' The item is added even if none of the known child
                                                ' elements were present.
                                                JK_Dokument.DodajPozycje(Pozycja_XML)
                                                Czy_Sa_Pozycje = True
                                            End If
                                        Next
                                    End If
                                Next
                            End If

                        Next
                        ' Runs once for each element node at document level; a parsed XmlDocument
                        ' has one root, so the document is added once.
                        JK_Dokumenty.Add(JK_Dokument)

                    End If
                Next
                ' The button caption combines the document symbol from the registry with the
                ' number of lines now held in JK_Dokument.Pozycje.
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & CStr(JK_Dokument.Pozycje.Length)

                My.Forms.Form1.Button_Zapisz.Refresh()
                ' The buttons are enabled on success even when Czy_Test is set.
                My.Forms.Form1.Button_Zapisz.Enabled = True
                My.Forms.Form1.Button_Porownaj_z_ZD.Enabled = True
                My.Forms.Form1.Button_ZapiszDokumeny.Enabled = True
                ' IIf returns Object, which is converted to Boolean on return.
                Return IIf(Czy_Test, Czy_Sa_Pozycje, True)
            Catch ex As Exception
                ' Reached when the XML parsed but reading it failed, e.g. a TaxRate CDbl cannot
                ' convert.
                JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Not Czy_Test Then
                    JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Stop, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Ok, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' JK_Dokument is cleared so that partly filled header or line data from this file
                ' is not used later.
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            ' Reached mainly when LoadXml rejects the text; the clean-up matches the inner handler
            ' except for the dialog wording.
            JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Stop, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Ok, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try
    End Function

#End Region

#End Region


End Module
