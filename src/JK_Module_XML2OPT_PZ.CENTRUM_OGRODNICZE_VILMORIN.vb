Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Rejestry

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Fills the module-level JK_Dokument from a supplier's XML invoice. In test mode no message is
    ''' shown, and the result says whether at least one Line-Item was found. Otherwise True means
    ''' only that reading succeeded, even with zero lines. The save and compare buttons are enabled
    ''' in both modes.
    ''' </summary>
    Public Function CENTRUM_OGRODNICZE_OSTASZEWO_SP_ZOO(ByVal dok As String, Optional Czy_Test As Boolean = False) As Boolean
        ' Becomes True only after a Line-Item has been added to JK_Dokument. In test mode it is
        ' the whole result. With Czy_Test False it is never read.
        Dim Czy_Sa_Pozycje = False
        ' Only a failure in LoadXml reaches the outer handler, reported as a structure error.
        ' Faults while reading values go to the inner handler and are reported as decoding errors.
        Try
            ' A new XmlDocument is created on every call, so the parser keeps nothing from an
            ' earlier file. All accumulated state lives in JK_Dokument and JK_Dokumenty.
            Dim doc As New Xml.XmlDocument

            ' Text that is not well-formed XML throws here and goes straight to the outer handler,
            ' before any field of JK_Dokument has been assigned.
            doc.LoadXml(dok)

            ' The inner block covers everything from reading values through updating the form
            ' buttons. A failure while setting the caption or enabling the buttons is therefore
            ' also reported as a decoding error.
            Try
                ' Top-level nodes can include the XML declaration and comments, so only the root
                ' element is read.
                For Each dokument As Object In doc
                    ' A well-formed document has a single root element, so this branch runs once
                    ' per call and at most one document is appended to JK_Dokumenty.
                    If TypeOf dokument Is Xml.XmlElement Then
                        ' Only the element children are taken, here and in every section, so a
                        ' comment or text node among them is skipped.
                        For Each element As Xml.XmlElement In dokument.SelectNodes("*")

                            ' Names are compared in upper case, so letter case in the file does
                            ' not matter. Sections are matched independently, so their order does
                            ' not matter. A repeated section overwrites the header values again
                            ' and adds its lines again.
                            If element.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                ' Children of Invoice-Summary are read in file order, and a
                                ' repeated total overwrites the earlier one.
                                For Each item As Xml.XmlElement In element.SelectNodes("*")

                                    ' Both sides of every Case are upper-cased, so
                                    ' "totalnetamount" in the file matches "TotalNetAmount". Names
                                    ' not listed here match no Case and are ignored.
                                    Select Case item.Name.ToUpper

                                        Case "TotalNetAmount".ToUpper

                                            ' The decimal point is swapped for a comma and the
                                            ' value is kept as text, e.g. "1234.50" becomes
                                            ' "1234,50".
                                            JK_Dokument.Naglowek.RazemNetto = item.InnerText.Trim.Replace(".", ",")

                                        ' The tax total is converted the same way as the net
                                        ' total, e.g. "287.50" is stored as "287,50".
                                        Case "TotalTaxAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = item.InnerText.Trim.Replace(".", ",")

                                        ' The gross total is taken from the file as written. It is
                                        ' not computed from net plus VAT as in ABC_DATA_SA, so the
                                        ' three totals are not checked against each other.
                                        Case "TotalGrossAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = item.InnerText.Trim.Replace(".", ",")

                                    End Select

                                Next
                            End If
                            ' Header fields that are absent from the file keep whatever
                            ' JK_Dokument held before this call.
                            If element.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each item As Xml.XmlElement In element.SelectNodes("*")

                                    Select Case item.Name.ToUpper

                                        Case "InvoiceDate".ToUpper
                                            ' CDate reads with the current culture. Text it cannot
                                            ' read throws and rejects the whole document.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(item.InnerText.Trim)
                                        ' The sale date is read from its own element rather than
                                        ' copied from the issue date as in CDC_TXT. A file without
                                        ' SalesDate leaves that field as it was.
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(item.InnerText.Trim)
                                        ' The supplier's number is kept as trimmed text, and no
                                        ' characters are removed from it.
                                        Case "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = item.InnerText.Trim
                                        Case "InvoicePaymentDueDate".ToUpper
                                            ' Uses the same CDate conversion as the issue date. A
                                            ' due date the culture cannot read fails the whole
                                            ' import, not just this field.
                                            JK_Dokument.Naglowek.Termin = CDate(item.InnerText.Trim)
                                        ' The currency is copied as text, and it is not checked
                                        ' against any list of codes.
                                        Case "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = item.InnerText.Trim

                                    End Select

                                Next
                            End If
                            ' Only the Seller party is read. Any other party under Invoice-Parties
                            ' is passed over by the If below.
                            If element.Name.ToUpper = "Invoice-Parties".ToUpper Then
                                For Each item As Xml.XmlElement In element.SelectNodes("*")
                                    If item.Name.ToUpper = "Seller".ToUpper Then

                                        ' Each seller detail overwrites the matching Podmiot
                                        ' field, so if Seller appears twice the later values win.
                                        For Each dane As Xml.XmlElement In item.SelectNodes("*")

                                            Select Case dane.Name.ToUpper

                                                ' Name, street, postal code and city are copied as
                                                ' trimmed text with no mapping.
                                                Case "Name".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = dane.InnerText.Trim

                                                Case "StreetAndNumber".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = dane.InnerText.Trim

                                                Case "PostalCode".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = dane.InnerText.Trim

                                                Case "CityName".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = dane.InnerText.Trim

                                                ' Unlike CDC_TXT, no leading characters are cut from
                                                ' the tax id; only spaces and hyphens are removed
                                                ' before Ustaw_NIP.
                                                Case "TaxID".ToUpper
                                                    ' Spaces and hyphens are removed first, e.g.
                                                    ' "123-456-78-90" becomes "1234567890".
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(dane.InnerText.Trim.Replace(" ", "").Replace("-", ""))

                                                Case Else
                                                    oo()

                                            End Select

                                        Next

                                    End If
                                Next


                            End If
                            ' Lines are nested three levels deep. Invoice-Lines holds Line
                            ' elements, and each Line may hold several Line-Item elements, each of
                            ' which becomes its own position.
                            If element.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each item As Xml.XmlElement In element.SelectNodes("*")
                                    If item.Name.ToUpper = "Line".ToUpper Then

                                        For Each dane As Xml.XmlElement In item.SelectNodes("*")

                                            ' Other children of a Line are skipped. A Line with no
                                            ' Line-Item therefore adds nothing and leaves
                                            ' Czy_Sa_Pozycje unchanged.
                                            If dane.Name.ToUpper = "Line-Item".ToUpper Then

                                                ' One position is added per Line-Item even if some
                                                ' child elements are missing. Absent fields keep
                                                ' whatever InvoiceLine starts with.
                                                Dim NowaPozycja As New InvoiceLine

                                                ' Child elements may come in any order, because each
                                                ' Case sets one field independently. A repeated
                                                ' child overwrites the earlier value.
                                                For Each dd As Xml.XmlElement In dane.SelectNodes("*")

                                                    Select Case dd.Name.ToUpper

                                                        Case "SupplierItemCode".ToUpper
                                                            NowaPozycja.KodTowaru = dd.InnerText.Trim

                                                        Case "ItemDescription".ToUpper
                                                            NowaPozycja.Nazwa = dd.InnerText.Trim

                                                        ' The quantity is handled like the totals, e.g.
                                                        ' "2.5" becomes "2,5".
                                                        Case "InvoiceQuantity".ToUpper
                                                            NowaPozycja.Ilosc = dd.InnerText.Trim.Replace(".", ",")

                                                        Case "UnitOfMeasure".ToUpper
                                                            ' The unit is copied verbatim here.
                                                            ' VILMORIN_GARDEN_SP_ZOO passes it through the unit
                                                            ' mapping instead.
                                                            NowaPozycja.JM = dd.InnerText.Trim

                                                        ' The net unit price is converted the same way as
                                                        ' the quantity, e.g. "12.99" becomes "12,99".
                                                        Case "InvoiceUnitNetPrice".ToUpper
                                                            NowaPozycja.Cena = dd.InnerText.Trim.Replace(".", ",")

                                                        Case "TaxRate".ToUpper

                                                            ' CDbl reads with the current culture, so "23.00"
                                                            ' becomes "23,00" and reads as 23 where the comma is
                                                            ' the decimal separator. The flag is derived from
                                                            ' the rate just set, so these two lines must stay in
                                                            ' this order.
                                                            NowaPozycja.StawkaVAT = CDbl(dd.InnerText.Trim.Replace(".", ","))
                                                            NowaPozycja.FlagaVAT = Sprawdz_Flage_VAT(NowaPozycja.StawkaVAT)

                                                        ' EAN is set only by the two readers in this file.
                                                        ' CDC_TXT and ABC_DATA_SA leave it at its
                                                        ' InvoiceLine default.
                                                        Case "EAN".ToUpper
                                                            NowaPozycja.EAN = dd.InnerText.Trim

                                                    End Select

                                                Next

                                                ' Added only after all child elements of this
                                                ' Line-Item are read.
                                                JK_Dokument.DodajPozycje(NowaPozycja)
                                                ' The flag is set after DodajPozycje returns, so an
                                                ' add that throws leaves the flag as it was before
                                                ' this item.
                                                Czy_Sa_Pozycje = True
                                            End If

                                        Next

                                    End If
                                Next

                            End If

                        Next

                        ' Added only after every section is read. A failure midway leaves the list
                        ' as it was.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next

                ' The count is the length of JK_Dokument.Pozycje after parsing. It reflects every
                ' position the document holds, including any that were there before this call.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                ' Repaints the new caption at once, without waiting for the message loop.
                Form1.Button_Zapisz.Refresh()
                ' The three buttons are enabled even when no Line-Item was found, and in test mode
                ' as well.
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' IIf evaluates both arguments and returns Object, which is converted back to
                ' Boolean on return. In normal mode a file with no lines still returns True.
                Return IIf(Czy_Test, Czy_Sa_Pozycje, True)

            Catch ex As Exception

                ' The progress display is hidden in both modes. Test mode only skips the message
                ' and the caption reset.
                JK_Progres_Ukryj(JK_Progres)
                ' Below the decoding title the message shows only ex.Message, the exception's own
                ' text.
                If Czy_Test = False Then JK_Komunikat(_Tlo.Czerwony, _Ikona.Stop, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                If Czy_Test = False Then Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                ' Cleared so a half-filled document is not imported. The caller must create a new
                ' one before reading again.
                JK_Dokument = Nothing
                ' Returning False tells the caller that this file was not imported.
                Return False

            End Try

        Catch ex As Exception

            ' Same cleanup as the decoding error path, with a structure error message.
            JK_Progres_Ukryj(JK_Progres)
            ' Reached only when LoadXml rejects the text. The exception text is appended after the
            ' "Błąd struktury XML" prefix in the message body.
            If Czy_Test = False Then JK_Komunikat(_Tlo.Czerwony, _Ikona.Stop, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
            If Czy_Test = False Then Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            ' Mirrors the inner handler, so both failure paths leave JK_Dokument as Nothing.
            JK_Dokument = Nothing
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Same reading as CENTRUM_OGRODNICZE_OSTASZEWO_SP_ZOO, except the unit of measure is mapped
    ''' instead of copied.
    ''' </summary>
    Public Function VILMORIN_GARDEN_SP_ZOO(ByVal dok As String, Optional Czy_Test As Boolean = False) As Boolean
        ' Plays the same role as in CENTRUM_OGRODNICZE_OSTASZEWO_SP_ZOO, since only test mode
        ' returns it.
        Dim Czy_Sa_Pozycje = False
        ' There are two handlers again. The outer one takes text that LoadXml cannot parse, and
        ' the inner one takes anything thrown while reading values or updating the form.
        Try
            Dim doc As New Xml.XmlDocument

            doc.LoadXml(dok)

            Try
                ' Iterates the document's top-level nodes, and the TypeOf test picks out the
                ' single root element among them.
                For Each dokument As Object In doc
                    If TypeOf dokument Is Xml.XmlElement Then
                        ' dokument is typed Object, so SelectNodes is bound at run time. The "*"
                        ' pattern keeps only element children, which skips comments and text.
                        For Each element As Xml.XmlElement In dokument.SelectNodes("*")

                            ' Sections are recognised by upper-cased name in whatever order the
                            ' file gives them. Each matching section is processed every time it
                            ' appears.
                            If element.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each item As Xml.XmlElement In element.SelectNodes("*")

                                    Select Case item.Name.ToUpper

                                        Case "TotalNetAmount".ToUpper

                                            ' Net, tax and gross totals are all stored as
                                            ' comma-decimal text straight from the file, and
                                            ' nothing here recomputes gross from the other two.
                                            JK_Dokument.Naglowek.RazemNetto = item.InnerText.Trim.Replace(".", ",")

                                        Case "TotalTaxAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemVAT = item.InnerText.Trim.Replace(".", ",")

                                        Case "TotalGrossAmount".ToUpper
                                            JK_Dokument.Naglowek.RazemBrutto = item.InnerText.Trim.Replace(".", ",")

                                    End Select

                                Next
                            End If
                            ' Header values are assigned as they are met, so any header element
                            ' missing from the file leaves the previous value in place.
                            If element.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each item As Xml.XmlElement In element.SelectNodes("*")

                                    Select Case item.Name.ToUpper

                                        Case "InvoiceDate".ToUpper
                                            ' Dates go through CDate under the current culture, so
                                            ' one unreadable date aborts the whole document
                                            ' through the inner handler.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(item.InnerText.Trim)
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(item.InnerText.Trim)
                                        Case "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = item.InnerText.Trim
                                        Case "InvoicePaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = CDate(item.InnerText.Trim)
                                        Case "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = item.InnerText.Trim

                                    End Select

                                Next
                            End If
                            ' Only the Seller details fill Podmiot, and other parties are ignored.
                            If element.Name.ToUpper = "Invoice-Parties".ToUpper Then
                                For Each item As Xml.XmlElement In element.SelectNodes("*")
                                    If item.Name.ToUpper = "Seller".ToUpper Then

                                        For Each dane As Xml.XmlElement In item.SelectNodes("*")

                                            Select Case dane.Name.ToUpper

                                                Case "Name".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = dane.InnerText.Trim

                                                Case "StreetAndNumber".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = dane.InnerText.Trim

                                                Case "PostalCode".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = dane.InnerText.Trim

                                                Case "CityName".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = dane.InnerText.Trim

                                                Case "TaxID".ToUpper
                                                    ' Spaces and hyphens are stripped before the tax id
                                                    ' is passed on, e.g. "PL 123 456" becomes
                                                    ' "PL123456".
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(dane.InnerText.Trim.Replace(" ", "").Replace("-", ""))

                                                Case Else
                                                    oo()

                                            End Select

                                        Next

                                    End If
                                Next


                            End If
                            If element.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each item As Xml.XmlElement In element.SelectNodes("*")
                                    If item.Name.ToUpper = "Line".ToUpper Then

                                        For Each dane As Xml.XmlElement In item.SelectNodes("*")

                                            ' Each Line-Item inside a Line becomes its own
                                            ' InvoiceLine, so one Line can yield several
                                            ' positions.
                                            If dane.Name.ToUpper = "Line-Item".ToUpper Then

                                                Dim NowaPozycja As New InvoiceLine

                                                ' Element children of the Line-Item are read in file
                                                ' order, and each one sets a single field.
                                                For Each dd As Xml.XmlElement In dane.SelectNodes("*")

                                                    Select Case dd.Name.ToUpper

                                                        Case "SupplierItemCode".ToUpper
                                                            NowaPozycja.KodTowaru = dd.InnerText.Trim

                                                        Case "ItemDescription".ToUpper
                                                            NowaPozycja.Nazwa = dd.InnerText.Trim

                                                        Case "InvoiceQuantity".ToUpper
                                                            NowaPozycja.Ilosc = dd.InnerText.Trim.Replace(".", ",")

                                                        Case "InvoiceUnitNetPrice".ToUpper
                                                            NowaPozycja.Cena = dd.InnerText.Trim.Replace(".", ",")

                                                        Case "UnitOfMeasure".ToUpper
                                                            ' The mapping text appears twice, in the label and
                                                            ' in the definition. Keep both in step when editing.
                                                            ' DefaultUnit is handed over for units the mapping
                                                            ' does not cover.
                                                            NowaPozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(dd.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                                                        Case "TaxRate".ToUpper

                                                            ' The rate is converted first and the flag is
                                                            ' derived from it. For example "8.00" becomes "8,00"
                                                            ' and reads as 8 under a comma-decimal culture.
                                                            NowaPozycja.StawkaVAT = CDbl(dd.InnerText.Trim.Replace(".", ","))
                                                            NowaPozycja.FlagaVAT = Sprawdz_Flage_VAT(NowaPozycja.StawkaVAT)

                                                        Case "EAN".ToUpper
                                                            NowaPozycja.EAN = dd.InnerText.Trim

                                                    End Select

                                                Next

                                                ' The position is added only after all of its
                                                ' children are read. Children that are missing leave
                                                ' their InvoiceLine defaults in place.
                                                JK_Dokument.DodajPozycje(NowaPozycja)
                                                Czy_Sa_Pozycje = True
                                            End If

                                        Next

                                    End If
                                Next

                            End If

                        Next

                        ' The document is appended only after every section of the root has been
                        ' read.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next

                ' The caption shows the document symbol on the first line and the number of
                ' positions on the second.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' Normal mode returns True even with zero positions. Test mode returns whether any
                ' Line-Item was added.
                Return IIf(Czy_Test, Czy_Sa_Pozycje, True)

            Catch ex As Exception

                ' The progress display is hidden whether or not this is a test call.
                JK_Progres_Ukryj(JK_Progres)
                ' The message and the caption reset below are both skipped in test mode, so a test
                ' call fails silently.
                If Czy_Test = False Then JK_Komunikat(_Tlo.Czerwony, _Ikona.Stop, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                If Czy_Test = False Then Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                ' Set to Nothing, as in the other reader, so the half-filled document is dropped.
                JK_Dokument = Nothing
                Return False

            End Try

        Catch ex As Exception

            JK_Progres_Ukryj(JK_Progres)
            ' The same structure message as the other reader, shown only outside test mode.
            If Czy_Test = False Then JK_Komunikat(_Tlo.Czerwony, _Ikona.Stop, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
            If Czy_Test = False Then Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            ' Both failure paths end identically, with JK_Dokument set to Nothing and False
            ' returned.
            JK_Dokument = Nothing
            Return False

        End Try
    End Function


End Module
