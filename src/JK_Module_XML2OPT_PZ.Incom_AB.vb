' Reads an invoice supplied as XML text in one of two supplier layouts. It fills the shared
' JK_Dokument with dates, number, currency, totals, seller data and item lines, then appends it to
' JK_Dokumenty and enables the form's import buttons. Both functions walk the tree level by level
' and match element names without regard to case. Names they do not handle are skipped, and a
' repeated element overwrites the value stored by an earlier one. JK_Dokument is filled in place
' rather than created, so the caller must prepare it before either function runs. Malformed XML
' and unreadable field values take separate error paths; both hide the progress indicator, clear
' JK_Dokument and return False, and show a message only outside test mode.
Option Strict On

Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports System.Xml
Imports JK_Bibliotekax_4.Module_JK_XML

Partial Public Module JK_Module_XML2OPT_PZ

    '=============================================================================================================================================
    Public Function Incom_Group_S_A(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        ' Starts False and becomes True when an item line is added. It affects the result only
        ' when Czy_Test is set.
        Dim Czy_Sa_Pozycje As Boolean
        Try
            Dim m_xmld As XmlDocument = New XmlDocument()
            ' LoadXml throws on text that is not well-formed XML. That exception reaches the outer
            ' catch as a structure error before any field of JK_Dokument has been touched.
            m_xmld.LoadXml(dok)

            Try
                ' Enumerating the document visits its top-level nodes. The XML declaration and any
                ' comments there are not XmlElement and are passed over, so in practice only the
                ' root element is processed and JK_Dokumenty receives one entry.
                For Each Dokument As Object In m_xmld
                    If TypeOf Dokument Is XmlElement Then
                        ' Only the element children are taken, here and in every section, so a
                        ' text or comment node among them is skipped.
                        For Each e As XmlElement In CType(Dokument, XmlElement).SelectNodes("*")
                            ' Sections are recognised only by name and may come in any order. Both
                            ' sides are upper-cased, so "invoice-summary" matches as well.
                            If e.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each ee As XmlElement In e.SelectNodes("*")
                                    Select Case ee.Name.ToUpper
                                        Case "TotalNetAmount".ToUpper
                                            ' CDbl parses by the current culture after dots are
                                            ' turned into commas, so "1234.50" is read as 1234,50.
                                            ' Text that still does not parse throws and ends in
                                            ' the decoding catch below.
                                            JK_Dokument.Naglowek.RazemNetto = CDbl(ee.InnerText.Trim().Replace(".", ","))
                                        Case "TotalTaxAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = CDbl(ee.InnerText.Trim().Replace(".", ","))
                                        Case "TotalGrossAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = CDbl(ee.InnerText.Trim().Replace(".", ","))
                                    End Select
                                Next
                            End If
                            If e.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each ee As XmlElement In e.SelectNodes("*")
                                    Select Case ee.Name.ToUpper
                                        Case "InvoiceDate".ToUpper
                                            ' CDate also parses by the current culture. An
                                            ' unreadable date aborts the whole import through the
                                            ' decoding catch, even though earlier fields have
                                            ' already been stored.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(ee.InnerText.Trim())
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(ee.InnerText.Trim())
                                        Case "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = ee.InnerText.Trim()
                                        Case "InvoicePaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = CDate(ee.InnerText.Trim())
                                        Case "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = ee.InnerText.Trim()
                                    End Select
                                Next
                            End If
                            If e.Name.ToUpper = "Invoice-Parties".ToUpper Then
                                For Each ee As XmlElement In e.SelectNodes("*")
                                    If ee.Name.ToUpper = "Seller".ToUpper Then
                                        For Each eee As XmlElement In ee.SelectNodes("*")
                                            Select Case eee.Name.ToUpper
                                                Case "Name".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = eee.InnerText.Trim()
                                                Case "StreetAndNumber".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = eee.InnerText.Trim()
                                                Case "PostalCode".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = eee.InnerText.Trim()
                                                Case "CityName".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = eee.InnerText.Trim()
                                                Case "TaxID".ToUpper
                                                    ' Spaces and hyphens are removed before the value
                                                    ' reaches Ustaw_NIP, so "123-456 78 90" is passed as
                                                    ' "1234567890".
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(eee.InnerText.Trim().Replace(" ", "").Replace("-", ""))
                                                Case Else
                                                    Module_JK_Funkcje.oo()

                                            End Select
                                        Next
                                    End If
                                Next
                            End If

                            ' Item data sits two levels down, under Line and then Line-Item. Each
                            ' Line-Item yields its own position, so a Line that holds two
                            ' Line-Item elements adds two positions.
                            If e.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each ee As XmlElement In e.SelectNodes("*")
                                    If ee.Name.ToUpper = "Line".ToUpper Then
                                        For Each eee As XmlElement In ee.SelectNodes("*")
                                            If eee.Name.ToUpper = "Line-Item".ToUpper Then
                                                ' A new InvoiceLine is made for every Line-Item. Any
                                                ' field absent from the XML keeps the value the
                                                ' InvoiceLine constructor gives it.
                                                Dim Pozycja_ = New InvoiceLine
                                                For Each eeee As XmlElement In eee.SelectNodes("*")
                                                    Select Case eeee.Name.ToUpper
                                                        Case "SupplierItemCode".ToUpper
                                                            Pozycja_.KodTowaru = eeee.InnerText.Trim()
                                                        Case "ItemDescription".ToUpper
                                                            Pozycja_.Nazwa = eeee.InnerText.Trim()
                                                        Case "InvoiceQuantity".ToUpper
                                                            Pozycja_.Ilosc = CDbl(eeee.InnerText.Trim().Replace(".", ","))
                                                        Case "UnitOfMeasure".ToUpper
                                                            ' The raw unit code is passed to Oddaj_Mapowanie_JM
                                                            ' together with DefaultUnit and a mapping
                                                            ' specification, and whatever that call returns is
                                                            ' stored as the unit.
                                                            Pozycja_.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(eeee.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                        Case "InvoiceUnitNetPrice".ToUpper
                                                            Pozycja_.Cena = CDbl(eeee.InnerText.Trim().Replace(".", ","))
                                                        Case "TaxRate".ToUpper
                                                            ' A rate below 1 is read as a fraction and scaled to
                                                            ' percent, so "0.23" gives 23, while "23" stays 23
                                                            ' and "0" stays 0. IIf evaluates both branches, so
                                                            ' the text is parsed in either case. The number is
                                                            ' stored as a string.
                                                            Pozycja_.StawkaVAT = CStr(IIf(CDbl(eeee.InnerText.Trim().Replace(".", ",")) < 1, CDbl(eeee.InnerText.Trim().Replace(".", ",")) * 100, CDbl(eeee.InnerText.Trim().Replace(".", ","))))
                                                            ' The flag is derived from the rate string just
                                                            ' stored, so rate and flag always come from the same
                                                            ' value.
                                                            Pozycja_.FlagaVAT = Sprawdz_Flage_VAT(Pozycja_.StawkaVAT)
                                                        Case "EAN".ToUpper
                                                            Pozycja_.EAN = eeee.InnerText.Trim()
                                                    End Select
                                                Next
                                                ' The position is added only after all of its child
                                                ' elements have been read, so it enters the document
                                                ' complete.
                                                JK_Dokument.DodajPozycje(Pozycja_)
                                                ' Czy_Sa_Pozycje becomes True only once at least one item
                                                ' line has been added. Only test mode returns it.
                                                Czy_Sa_Pozycje = True
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                        ' Runs once the root element's sections have all been read, so the
                        ' document is listed only after every section parsed without an exception.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next

                ' The success path updates the form in test mode too. The label combines the
                ' document symbol read by Rejestr_Odczytaj with the number of positions now in
                ' JK_Dokument.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Trim(Rejestr_Odczytaj("Symbol dokumentu", False).ToString) & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' Outside test mode, success always returns True, even when no item lines were
                ' found. In test mode, the result is True only if at least one line was added.
                Return CBool(IIf(Czy_Test, Czy_Sa_Pozycje, True))


            Catch ex As Exception
                ' Handles errors raised after the XML has loaded, such as bad numbers, bad dates
                ' or failures in the called helpers. The progress indicator is hidden in every
                ' case; the message and the button reset happen only outside test mode.
                JK_Progres_Ukryj(JK_Progres)
                If Not Czy_Test Then
                    JK_Komunikat(_Tlo.Tlo_System, _Ikona.Error_System, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Trim(Rejestr_Odczytaj("Symbol dokumentu", False).ToString)
                End If
                ' JK_Dokument is cleared so that the half-filled header cannot be used afterwards,
                ' and the caller receives False.
                JK_Dokument = Nothing
                Return False
            End Try


        Catch ex As Exception
            ' Reached mainly when LoadXml rejects the text. The handling matches the inner catch,
            ' but the message names a structure error.
            JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Komunikat(_Tlo.Tlo_System, _Ikona.Error_System, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Trim(Rejestr_Odczytaj("Symbol dokumentu", False).ToString)
            End If
            JK_Dokument = Nothing
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Reads a second layout in which header fields, totals, the seller block and the item list all
    ''' sit directly under invoices/invoice rather than in separate sections. The result, the form
    ''' updates and the error handling follow the same rules as Incom_Group_S_A.
    ''' </summary>
    Public Function AB_SPOLKA_AKCYJNA(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        Dim Czy_Sa_Pozycje As Boolean
        Try
            Dim m_xmld As XmlDocument = New XmlDocument()
            m_xmld.LoadXml(dok)

            Try
                For Each Dokument As Object In m_xmld
                    If TypeOf Dokument Is XmlElement Then
                        ' Children are enumerated directly rather than through SelectNodes("*"),
                        ' so every child at these levels is cast to XmlElement. A comment or text
                        ' node here throws InvalidCastException and ends in the decoding catch.
                        For Each e As XmlElement In CType(Dokument, IEnumerable)
                            If e.Name.ToUpper = "invoices".ToUpper Then
                                For Each ee As XmlElement In e
                                    If ee.Name.ToUpper = "invoice".ToUpper Then
                                        For Each eee As XmlElement In ee
                                            Select Case eee.Name.ToUpper
                                                Case "inv_date".ToUpper
                                                    ' The single inv_date fills both the issue date and
                                                    ' the sale date.
                                                    JK_Dokument.Naglowek.DataWystawienia = CDate(eee.InnerText.Trim())
                                                    JK_Dokument.Naglowek.DataSprzedazy = CDate(eee.InnerText.Trim())
                                                Case "nbr".ToUpper
                                                    JK_Dokument.Naglowek.NumerObcy = eee.InnerText.Trim()
                                                Case "pay_date".ToUpper
                                                    JK_Dokument.Naglowek.Termin = CDate(eee.InnerText.Trim())
                                                Case "currency".ToUpper
                                                    JK_Dokument.Naglowek.Waluta = eee.InnerText.Trim()

                                                Case "total_netto".ToUpper
                                                    JK_Dokument.Naglowek.RazemNetto = CDbl(eee.InnerText.Trim().Replace(".", ","))
                                                Case "total_brutto".ToUpper
                                                    JK_Dokument.Naglowek.RazemBrutto = CDbl(eee.InnerText.Trim().Replace(".", ","))
                                                    ' The VAT total is derived as gross minus net, e.g.
                                                    ' 123 - 100 = 23. It uses whatever RazemNetto holds
                                                    ' at this moment, so total_netto must come before
                                                    ' total_brutto in the XML for the difference to be
                                                    ' right.
                                                    JK_Dokument.Naglowek.RazemVAT = JK_Dokument.Naglowek.RazemBrutto - JK_Dokument.Naglowek.RazemNetto
                                                ' In this layout the seller block is a child of
                                                ' invoice, so it is handled as one more case of the
                                                ' same Select.
                                                Case "Seller".ToUpper
                                                    For Each eeee As XmlElement In eee
                                                        Select Case eeee.Name.ToUpper
                                                            Case "Name".ToUpper
                                                                JK_Dokument.Naglowek.Podmiot.Nazwa = eeee.InnerText.Trim()
                                                            Case "addr_line1".ToUpper
                                                                JK_Dokument.Naglowek.Podmiot.Adres = eeee.InnerText.Trim()
                                                            Case "zip".ToUpper
                                                                JK_Dokument.Naglowek.Podmiot.KodPocztowy = eeee.InnerText.Trim()
                                                            Case "city".ToUpper
                                                                JK_Dokument.Naglowek.Podmiot.Miasto = eeee.InnerText.Trim()
                                                            Case "vat_code".ToUpper
                                                                ' As in the first layout, spaces and hyphens are
                                                                ' removed before Ustaw_NIP receives the number.
                                                                JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(eeee.InnerText.Trim().Replace(" ", "").Replace("-", ""))
                                                            Case Else
                                                                Module_JK_Funkcje.oo()
                                                        End Select
                                                    Next
                                                ' Each Line child of contents becomes one
                                                ' InvoiceLine. Any other child of contents is
                                                ' ignored.
                                                Case "contents".ToUpper
                                                    For Each eeee As XmlElement In eee
                                                        If eeee.Name.ToUpper = "Line".ToUpper Then
                                                            Dim Pozycja_ = New InvoiceLine
                                                            For Each eeeee As XmlElement In eeee
                                                                Select Case eeeee.Name.ToUpper
                                                                    Case "product_pn".ToUpper
                                                                        Pozycja_.KodTowaru = eeeee.InnerText.Trim()
                                                                    Case "product_name".ToUpper
                                                                        Pozycja_.Nazwa = eeeee.InnerText.Trim()
                                                                    Case "qty".ToUpper
                                                                        ' The same dot-to-comma conversion applies, so
                                                                        ' quantities and prices are parsed by the current
                                                                        ' culture.
                                                                        Pozycja_.Ilosc = CDbl(eeeee.InnerText.Trim().Replace(".", ","))
                                                                    Case "UnitOfMeasure".ToUpper
                                                                        Pozycja_.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(eeeee.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                                    Case "price_netto".ToUpper
                                                                        Pozycja_.Cena = CDbl(eeeee.InnerText.Trim().Replace(".", ","))
                                                                    Case "vat".ToUpper
                                                                        ' The rate is taken as given, with no fraction
                                                                        ' scaling, so "0.23" stays 0.23 and "23" stays 23.
                                                                        ' The flag that follows is derived from that string.
                                                                        Pozycja_.StawkaVAT = CStr(CDbl(eeeee.InnerText.Trim().Replace(".", ",")))
                                                                        Pozycja_.FlagaVAT = Sprawdz_Flage_VAT(Pozycja_.StawkaVAT)
                                                                    Case "ean".ToUpper
                                                                        Pozycja_.EAN = eeeee.InnerText.Trim()

                                                                End Select
                                                            Next
                                                            ' Each completed line is added and marks the
                                                            ' document as having positions.
                                                            JK_Dokument.DodajPozycje(Pozycja_)
                                                            Czy_Sa_Pozycje = True
                                                        End If
                                                    Next
                                            End Select
                                        Next
                                    End If
                                Next
                            End If
                        Next
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Trim(Rejestr_Odczytaj("Symbol dokumentu", False).ToString) & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' Same rule as the first layout: True on success, except that in test mode the
                ' result depends on whether any line was added.
                Return CBool(IIf(Czy_Test, Czy_Sa_Pozycje, True))


            Catch ex As Exception
                JK_Progres_Ukryj(JK_Progres)
                If Not Czy_Test Then JK_Komunikat(_Tlo.Tlo_System, _Ikona.Error_System, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                ' Here the button text is reset in test mode as well; only the message is
                ' suppressed.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Trim(Rejestr_Odczytaj("Symbol dokumentu", False).ToString)
                JK_Dokument = Nothing
                Return False
            End Try


        Catch ex As Exception
            JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Komunikat(_Tlo.Tlo_System, _Ikona.Error_System, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Trim(Rejestr_Odczytaj("Symbol dokumentu", False).ToString)
            End If
            ' On malformed XML the document is cleared and False is returned, as in the first
            ' layout.
            JK_Dokument = Nothing
            Return False

        End Try
    End Function

End Module
