' Parses invoice XML text into the shared JK_Dokumenty list of _Dokument headers with InvoiceLine
' positions, handling two layouts: an Invoices/Invoice export with nested BillTo, InvoiceLines and
' TaxDetails, read by Faktura_XML_AR, and a JPK_FA file whose Faktura headers and FakturaWiersz
' rows are siblings joined by invoice number, read by JPK_FA_v4. Both functions load the text with
' external resolution switched off and walk the root element's children, matching names
' case-insensitively. Each header is filled in the module-level JK_Dokument and then appended to
' JK_Dokumenty. On success both functions update and enable the import buttons on Form1. On any
' exception they hide the progress indicator, show an error dialog unless in test mode, set
' JK_Dokument to Nothing and return False.
Imports JK_Bibliotekax_4
Imports ICDNHlmn
Imports ICDNTwrb1
Imports System.Data.SqlClient
Imports System.Xml

Partial Public Module JK_Module_XML2OPT_PZ



    ''' <summary>
    ''' Reads the Invoices/Invoice layout: one _Dokument per Invoice element, with its lines nested
    ''' inside. In test mode (Czy_Test) no dialog is shown, and a successful parse returns whether
    ''' at least one line was attached; otherwise it returns True.
    ''' </summary>
    Public Function Faktura_XML_AR(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        ' Becomes True as soon as any InvoiceLine is added to any document, and stays True for the
        ' rest of the call.
        Dim Items As Boolean = False

        Try
            Dim inv As New XmlDocument
            ' With no resolver, DTDs or external entities that the text refers to are not fetched
            ' while loading.
            inv.XmlResolver = Nothing
            ' Malformed XML throws here and is handled by the outer catch, which reports a
            ' structure error rather than a decoding error.
            inv.LoadXml(dok)
            Try
                ' Iterating the XmlDocument visits its top-level nodes, such as the declaration,
                ' comments and the root; the TypeOf test keeps only the root element.
                For Each _XmlElement_0 In inv 'Dokument
                    If TypeOf (_XmlElement_0) Is XmlElement Then
                        ' The "As XmlElement" loops cast every child node, so a comment or mixed
                        ' text inside these elements throws InvalidCastException, which the inner
                        ' catch reports as a decoding error.
                        For Each _XmlElement_1 As XmlElement In _XmlElement_0 'Invoice_Doc_1
                            If _XmlElement_1.Name.ToUpper = "Invoices".ToUpper Then
                                For Each _XmlElement_2 As XmlElement In _XmlElement_1 'Invoice_Doc_2
                                    If _XmlElement_2.Name.ToUpper = "Invoice".ToUpper Then

                                        ' A fresh header object for each Invoice; the fields below
                                        ' are set in whatever order the child elements appear.
                                        JK_Dokument = New _Dokument


                                        For Each _XmlElement_3 As XmlElement In _XmlElement_2 'Invoice_3
                                            Select Case _XmlElement_3.Name.ToUpper
                                                Case "InvoiceDate".ToUpper
                                                    ' CDate parses using the current culture, so the
                                                    ' date text must be in a form that culture accepts,
                                                    ' or the whole import fails in the inner catch.
                                                    JK_Dokument.Naglowek.DataWystawienia = CDate(_XmlElement_3.InnerText.Trim)
                                                Case "ARInvoiceField1Value".ToUpper
                                                    ' The sale date is taken from a custom field and
                                                    ' parsed by the module helper rather than CDate, and
                                                    ' its .Value is read directly.
                                                    JK_Dokument.Naglowek.DataSprzedazy = Module_JK_Funkcje.JK_Data_Parse(_XmlElement_3.InnerText.Trim, "").Value
                                                Case "InvoiceNumber".ToUpper
                                                    JK_Dokument.Naglowek.NumerObcy = _XmlElement_3.InnerText.Trim
                                                Case "DueDate".ToUpper
                                                    JK_Dokument.Naglowek.Termin = CDate(_XmlElement_3.InnerText.Trim)
                                                Case "InvoiceCurrency".ToUpper
                                                    JK_Dokument.Naglowek.Waluta = _XmlElement_3.InnerText.Trim
                                                Case "BillTo".ToUpper
                                                    For Each _XmlElement_4 As XmlElement In _XmlElement_3 'BillTo_4
                                                        Select Case _XmlElement_4.Name.ToUpper
                                                            Case "Name".ToUpper
                                                                JK_Dokument.Naglowek.Podmiot.Nazwa = _XmlElement_4.InnerText.Trim
                                                            Case "Address1".ToUpper
                                                                JK_Dokument.Naglowek.Podmiot.Adres = _XmlElement_4.InnerText.Trim
                                                            Case "City".ToUpper
                                                                JK_Dokument.Naglowek.Podmiot.Miasto = _XmlElement_4.InnerText.Trim

                                                        End Select
                                                    Next
                                                Case "VATNumber".ToUpper
                                                    ' Spaces and hyphens are stripped before the number
                                                    ' is stored, e.g. "PL 123-456-78-90" becomes
                                                    ' "PL1234567890".
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(_XmlElement_3.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                Case "TotalTaxAmountInInvoiceCurrency".ToUpper
                                                    ' The dot-to-comma swap makes "23.00" read as 23
                                                    ' under a culture whose decimal separator is a
                                                    ' comma; CDbl relies on the current culture for
                                                    ' this.
                                                    JK_Dokument.Naglowek.RazemVAT = CDbl(_XmlElement_3.InnerText.Trim.Replace(".", ","))
                                                Case "TotalInvoiceInInvoiceCurrency".ToUpper
                                                    JK_Dokument.Naglowek.RazemNetto = CDbl(_XmlElement_3.InnerText.Trim.Replace(".", ","))
                                                    ' Gross is derived here from whatever RazemVAT holds
                                                    ' at this moment, so it is correct only when
                                                    ' TotalTaxAmountInInvoiceCurrency comes before this
                                                    ' element. For example, with VAT 23.00 and this
                                                    ' total 100.00, the result is 123.
                                                    JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemVAT + JK_Dokument.Naglowek.RazemNetto
                                                Case "InvoiceLines".ToUpper
                                                    ' Each child of InvoiceLines becomes one
                                                    ' InvoiceLine, whatever its name, and fields the
                                                    ' child lacks keep their defaults.
                                                    For Each _XmlElement_4 As XmlElement In _XmlElement_3 'InvoiceLines_4
                                                        Dim _Pozycja As InvoiceLine
                                                        _Pozycja = New InvoiceLine
                                                        For Each _XmlElement_5 As XmlElement In _XmlElement_4 'InvoiceLine_5
                                                            Select Case _XmlElement_5.Name.ToUpper
                                                                Case "Quantity".ToUpper
                                                                    _Pozycja.Ilosc = CDbl(_XmlElement_5.InnerText.Trim.Replace(".", ","))
                                                                Case "UnitOfMeasure".ToUpper
                                                                    ' The unit code is translated by the shared mapping
                                                                    ' helper, given DefaultUnit and a default mapping
                                                                    ' text; JPK_FA_v4 makes the same call.
                                                                    _Pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(_XmlElement_5.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                                Case "OriginalCurrency".ToUpper
                                                                    _Pozycja.Waluta = _XmlElement_5.InnerText.Trim
                                                                Case "UnitPrice".ToUpper
                                                                    _Pozycja.Cena = CDbl(_XmlElement_5.InnerText.Trim.Replace(".", ","))
                                                                Case "ChargeTypeCode".ToUpper
                                                                    _Pozycja.KodTowaru = _XmlElement_5.InnerText.Trim
                                                                Case "Description".ToUpper
                                                                    _Pozycja.Nazwa = _XmlElement_5.InnerText.Trim
                                                                Case "TaxDetails".ToUpper
                                                                    ' These defaults, "23" and "2", are reset for each
                                                                    ' TaxDetails element and are kept when that element
                                                                    ' carries no TaxPercentage or TaxCode.
                                                                    Dim StawkaVAT As String = 23
                                                                    Dim FlagaVAT As String = 2

                                                                    ' When several TaxDetail children are present, each
                                                                    ' one overwrites the rate and flag, so the last
                                                                    ' TaxDetail decides the values stored on the line.
                                                                    For Each _XmlElement_6 As XmlElement In _XmlElement_5 'TaxDetails_6
                                                                        If _XmlElement_6.Name.ToUpper = "TaxDetail".ToUpper Then
                                                                            For Each _XmlElement_7 As XmlElement In _XmlElement_6 'TaxDetail_7
                                                                                Select Case _XmlElement_7.Name.ToUpper
                                                                                    Case "TaxPercentage".ToUpper
                                                                                        ' The Double result is stored back into a String,
                                                                                        ' e.g. "8.00" becomes "8,00", then 8, then "8".
                                                                                        StawkaVAT = CDbl(_XmlElement_7.InnerText.Trim.Replace(".", ","))
                                                                                    Case "TaxCode".ToUpper
                                                                                        ' NP or EXMPT gives flag 4, ZW gives flag 1, and
                                                                                        ' every other code gives flag 2. The comparison is
                                                                                        ' on trimmed, upper-cased text.
                                                                                        If _XmlElement_7.InnerText.Trim.ToUpper = "NP" Or _XmlElement_7.InnerText.Trim.ToUpper = "EXMPT" Then
                                                                                            FlagaVAT = 4
                                                                                        Else
                                                                                            If _XmlElement_7.InnerText.Trim.ToUpper = "ZW" Then
                                                                                                FlagaVAT = 1
                                                                                            Else
                                                                                                FlagaVAT = 2
                                                                                            End If
                                                                                        End If
                                                                                End Select
                                                                            Next
                                                                        End If
                                                                    Next
                                                                    _Pozycja.StawkaVAT = StawkaVAT
                                                                    _Pozycja.FlagaVAT = FlagaVAT
                                                            End Select
                                                        Next
                                                        ' The line is added only after all its children have
                                                        ' been read, so a line is added even if none of its
                                                        ' fields were recognised.
                                                        JK_Dokument.DodajPozycje(_Pozycja)
                                                        Items = True
                                                    Next
                                                Case Else
                                                    ' Header elements not listed above fall through
                                                    ' here, and none of the document's fields are set
                                                    ' from them.
                                                    Module_JK_Funkcje.oo()
                                            End Select
                                        Next
                                        ' The document is appended once its Invoice element is
                                        ' fully read; this function only adds to JK_Dokumenty and
                                        ' never clears it.
                                        JK_Dokumenty.Add(JK_Dokument)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
                ' The count shown is JK_Dokumenty.Count, which counts whole documents in the
                ' shared list, including any that were already there before this call.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & _
                "liczba pozycji: " & CStr(JK_Dokumenty.Count)
                ' Repainting before the buttons are enabled makes the new two-line caption visible
                ' straight away.
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' IIf returns Object, which is converted to the Boolean return value.
                Return IIf(Czy_Test, Items, True)
            Catch ex As Exception
                ' Errors during the walk land here: bad dates or numbers, or non-element children.
                ' Any documents appended before the failure stay in JK_Dokumenty.
                module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, _
                                                  JK_Funkcje_Graficzne._Ikona.Exclamation, _
                                                  "Błąd dekodowania danych pliku XML", _
                                                  ex.Message, _
                                                  "", JK_Funkcje_Graficzne._Button_Ikona.OK, _
                                                  "", JK_Funkcje_Graficzne._Button_Ikona.Brak, _
                                                  True, -1, DialogResult.OK, -1, _
                                                  "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    ' The caption is reset without the count, but the buttons keep whatever
                    ' enabled state they had before.
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' Clearing the current header here means later code cannot pick up a half-filled
                ' document.
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            ' Reached when LoadXml rejects the text, or when the inner error handler itself
            ' throws.
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, _
                                              JK_Funkcje_Graficzne._Ikona.Exclamation, _
                                              "Błąd struktury XML", "Błąd struktury XML " & ex.Message, _
                                              "", JK_Funkcje_Graficzne._Button_Ikona.OK, _
                                              "", JK_Funkcje_Graficzne._Button_Ikona.Brak, _
                                              True, -1, DialogResult.OK, -1, _
                                              "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

            End If
            ' The same cleanup as the inner handler, so callers see one shape of result: False,
            ' with JK_Dokument set to Nothing.
            JK_Dokument = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the JPK_FA layout, in which Faktura headers and FakturaWiersz rows are siblings under
    ''' the root and rows are linked to headers by invoice number. The return value and test-mode
    ''' behaviour are the same as in Faktura_XML_AR.
    ''' </summary>
    Public Function JPK_FA_v4(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        ' Starts as Nothing and is rebuilt for every FakturaWiersz from the previous instance.
        Dim Matcher As InvoiceMatcher = Nothing
        Dim Items As Boolean = False
        Try
            Dim inv As New XmlDocument
            inv.XmlResolver = Nothing
            inv.LoadXml(dok)
            Try
                ' Identification from Podmiot1/IdentyfikatorPodmiotu is gathered into these locals
                ' during the walk.
                Dim NIP As String = ""
                Dim PelnaNazwa As String = ""
                For Each _XmlElement_0 In inv 'Dokument
                    If TypeOf (_XmlElement_0) Is XmlElement Then
                        For Each _XmlElement_1 As XmlElement In _XmlElement_0 'Invoice_Doc_1

                            '=============================================
                            If _XmlElement_1.Name.ToUpper = "Podmiot1".ToUpper Then

                                For Each _XmlElement_2 As XmlElement In _XmlElement_1 'Invoice_Doc_2
                                    If _XmlElement_2.Name.ToUpper = "IdentyfikatorPodmiotu".ToUpper Then
                                        For Each _XmlElement_3 As XmlElement In _XmlElement_2 'Podmiot1_3
                                            Select Case _XmlElement_3.Name.ToUpper
                                                Case "NIP".ToUpper
                                                    NIP = _XmlElement_3.InnerText.Trim
                                                Case "PelnaNazwa".ToUpper
                                                    PelnaNazwa = _XmlElement_3.InnerText.Trim
                                            End Select
                                        Next
                                    End If
                                Next
                            End If
                            '=============================================
                            If _XmlElement_1.Name.ToUpper = "Faktura".ToUpper Then
                                ' Each Faktura element starts a new header; net totals are not
                                ' read here and are built up later from the matched rows.
                                JK_Dokument = New _Dokument
                                For Each _XmlElement_2 As XmlElement In _XmlElement_1 'Invoice_Doc_2
                                    Select Case _XmlElement_2.Name.ToUpper
                                        Case "P_1".ToUpper
                                            ' P_1 maps to the issue date and P_6 to the sale date,
                                            ' and both are parsed with CDate under the current
                                            ' culture.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(_XmlElement_2.InnerText.Trim)
                                        Case "P_6".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(_XmlElement_2.InnerText.Trim)
                                        Case "P_2A".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = _XmlElement_2.InnerText.Trim
                                        Case "KodWaluty".ToUpper
                                            JK_Dokument.Naglowek.Waluta = _XmlElement_2.InnerText.Trim
                                        Case "P_3A".ToUpper
                                            JK_Dokument.Naglowek.Podmiot.Nazwa = _XmlElement_2.InnerText.Trim
                                        Case "P_3B".ToUpper
                                            JK_Dokument.Naglowek.Podmiot.Adres = _XmlElement_2.InnerText.Trim
                                        Case "P_5B".ToUpper
                                            ' As in the other layout, spaces and hyphens are
                                            ' removed from P_5B before it is stored.
                                            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(_XmlElement_2.InnerText.Trim.Replace(" ", "").Replace("-", ""))


                                        Case Else
                                            Module_JK_Funkcje.oo()
                                    End Select
                                Next
                                ' Every Faktura is appended, even when its P_2A repeats an earlier
                                ' one; because Find returns the first match, rows for a repeated
                                ' number all go to the earliest such header.
                                JK_Dokumenty.Add(JK_Dokument)
                            End If
                            '=============================================
                            If _XmlElement_1.Name.ToUpper = "FakturaWiersz".ToUpper Then
                                ' A new matcher for each row; its NumerObcy2 supplies the invoice
                                ' number that MatchesNumerObcy is given as the search predicate.
                                Matcher = New InvoiceMatcher(Matcher)
                                ' Clearing the number makes sure a row without P_2B never carries
                                ' over the previous row's invoice number.
                                Matcher.NumerObcy2 = ""
                                Dim _Pozycja As InvoiceLine
                                _Pozycja = New InvoiceLine
                                For Each _XmlElement_2 As XmlElement In _XmlElement_1 'Invoice_Doc_2
                                    Select Case _XmlElement_2.Name.ToUpper
                                        ' The literals "P_2B" and "P_8A" are already upper-case,
                                        ' so comparing them without ToUpper gives the same result
                                        ' as the other cases.
                                        Case "P_2B"
                                            Matcher.NumerObcy2 = _XmlElement_2.InnerText.Trim
                                        Case "P_8B".ToUpper
                                            ' P_8B is the quantity; the dot is swapped for a comma
                                            ' before CDbl, exactly as for the other amounts.
                                            _Pozycja.Ilosc = CDbl(_XmlElement_2.InnerText.Trim.Replace(".", ","))
                                        Case "P_8A"
                                            _Pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(_XmlElement_2.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                            Module_JK_Funkcje.oo()
                                        Case "P_9A".ToUpper
                                            _Pozycja.Cena = CDbl(_XmlElement_2.InnerText.Trim.Replace(".", ","))
                                        Case "P_7".ToUpper
                                            _Pozycja.Nazwa = _XmlElement_2.InnerText.Trim
                                        Case "P_12".ToUpper
                                            ' The rate is kept as text with a comma, e.g. "23" or
                                            ' "8,5", and is passed to Sprawdz_Flage_VAT to obtain
                                            ' the flag.
                                            _Pozycja.StawkaVAT = _XmlElement_2.InnerText.Trim.Replace(".", ",")

                                            _Pozycja.FlagaVAT = Sprawdz_Flage_VAT(_Pozycja.StawkaVAT)
                                            ' Any flag other than 2 forces the rate to 0, so for
                                            ' such rows only the flag carries the tax treatment.
                                            If _Pozycja.FlagaVAT <> 2 Then
                                                _Pozycja.StawkaVAT = 0
                                            End If

                                        Case Else
                                            Module_JK_Funkcje.oo()
                                    End Select
                                Next

                                '=======
                                Dim k As Int32
                                ' Matching searches only the documents already in JK_Dokumenty, so
                                ' a row must come after its Faktura in the file or it will not
                                ' find its header.
                                k = JK_Dokumenty.FindIndex(AddressOf Matcher.MatchesNumerObcy)
                                If k >= 0 Then
                                    Dim _Dokument As JK_Module_XML2OPT_PZ._Dokument
                                    ' Find uses the same predicate as FindIndex, so it returns the
                                    ' first matching document, the one at index k.
                                    _Dokument = JK_Dokumenty.Find(AddressOf Matcher.MatchesNumerObcy)
                                    _Dokument.DodajPozycje(_Pozycja)
                                    Items = True
                                    ' The net total grows by price times quantity for each matched
                                    ' row, e.g. a price of 12.5 with a quantity of 4 adds 50.
                                    _Dokument.Naglowek.RazemNetto += _Pozycja.Cena * _Pozycja.Ilosc
                                    ' Writing back at index k keeps the changes in the list even
                                    ' if _Dokument is a structure, for which Find would return a
                                    ' copy.
                                    JK_Dokumenty.Item(k) = _Dokument
                                Else
                                    ' An unmatched row is reported in the status log and dropped,
                                    ' and Items is left unchanged.
                                    Form_Status_Dodaj_Opis("#CBłąd! W pliku brak nagłóka faktury o numerze: " & Matcher.NumerObcy2 & ", pomijam pozycje faktury!", False, "", False, False)
                                End If
                                '======
                                Module_JK_Funkcje.oo()


                            End If
                            '=============================================
                        Next
                    End If
                Next
                ' The caption and button states are handled the same way as in Faktura_XML_AR, and
                ' the count again includes documents from earlier calls.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & _
                "liczba pozycji: " & CStr(JK_Dokumenty.Count)
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' In test mode this returns True only when at least one row found its header.
                Return IIf(Czy_Test, Items, True)
            Catch ex As Exception
                ' Conversion or cast errors during the walk end here; headers and rows added
                ' before the failure remain in JK_Dokumenty.
                module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, _
                                                  JK_Funkcje_Graficzne._Ikona.Exclamation, _
                                                  "Błąd dekodowania danych pliku XML", _
                                                  ex.Message, _
                                                  "", JK_Funkcje_Graficzne._Button_Ikona.OK, _
                                                  "", JK_Funkcje_Graficzne._Button_Ikona.Brak, _
                                                  True, -1, DialogResult.OK, -1, _
                                                  "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' The current header is cleared so that no partly read Faktura is used afterwards.
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            ' Reached when the text is not well-formed XML, or when the inner handler throws.
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, _
                                              JK_Funkcje_Graficzne._Ikona.Exclamation, _
                                              "Błąd struktury XML", "Błąd struktury XML " & ex.Message, _
                                              "", JK_Funkcje_Graficzne._Button_Ikona.OK, _
                                              "", JK_Funkcje_Graficzne._Button_Ikona.Brak, _
                                              True, -1, DialogResult.OK, -1, _
                                              "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim

            End If
            ' The same cleanup and False result as the inner handler, so callers handle both
            ' failure kinds in one way.
            JK_Dokument = Nothing
            Return False
        End Try
    End Function

End Module
