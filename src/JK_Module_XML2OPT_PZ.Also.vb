' Reads an invoice XML string into the shared JK_Dokument. Header elements fill the document
' header and seller data, each Line under Lines becomes an InvoiceLine appended to the document,
' and Summary supplies the totals. The filled document is added to JK_Dokumenty, and Form1's
' import buttons are enabled with the line count shown. JK_Dokument must exist before Also is
' called, and any failure sets it to Nothing, so the caller must create a new one before the next
' call. Czy_Test suppresses the error dialogs and makes the return value report whether any line
' was read.
Imports System.Xml
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.JK_Rejestry

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Returns True on success. With Czy_Test set, it returns True only if at least one Line
    ''' element was read; any exception returns False.
    ''' </summary>
    Public Function Also(ByVal dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim Result As Boolean = False
        Try
            ' A string that is not well-formed XML fails here and reaches the outer handler with
            ' the "structure" message. Errors while reading values reach the inner handler
            ' instead.
            Dim doc As New XmlDocument : doc.LoadXml(dok)
            Try
                ' The document's children can include a declaration or comments, but only the
                ' single root element passes the type check. A successful parse therefore adds
                ' JK_Dokument to JK_Dokumenty once.
                For Each node In doc
                    If TypeOf (node) Is XmlElement Then
                        For Each n As XmlElement In node
                            If n.Name = "Header" Then
                                For Each el As XmlElement In n
                                    Select Case el.Name
                                        Case "ClientId"
                                            JK_Dokument.Naglowek.Podmiot.Akronim = el.InnerText.Trim
                                        Case "InvoiceDate"
                                            ' CDate parses with the current culture, so a date
                                            ' text it cannot read throws and ends the import
                                            ' through the inner handler.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(el.InnerText.Trim)
                                        Case "SaleDate"
                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(el.InnerText.Trim)
                                        Case "InvoiceId"
                                            JK_Dokument.Naglowek.NumerObcy = el.InnerText.Trim
                                        Case "DueDate"
                                            JK_Dokument.Naglowek.Termin = CDate(el.InnerText.Trim)
                                        Case "Currency"
                                            JK_Dokument.Naglowek.Waluta = el.InnerText.Trim
                                        Case "PaymentMethod"
                                            JK_Dokument.Naglowek.FormaPlat = el.InnerText.Trim
                                        Case "Seller"
                                            For Each e As XmlElement In el
                                                Select Case e.Name
                                                    Case "Name"
                                                        JK_Dokument.Naglowek.Podmiot.Nazwa = e.InnerText.Trim
                                                    Case "Address"
                                                        JK_Dokument.Naglowek.Podmiot.Adres = e.InnerText.Trim
                                                    Case "PostalCode"
                                                        JK_Dokument.Naglowek.Podmiot.KodPocztowy = e.InnerText.Trim
                                                    Case "City"
                                                        JK_Dokument.Naglowek.Podmiot.Miasto = e.InnerText.Trim
                                                    Case "TaxId"
                                                        ' Spaces and hyphens are removed before the tax id
                                                        ' is stored, so "123-456 78 90" is passed on as
                                                        ' "1234567890".
                                                        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(e.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                    Case Else : oo()
                                                End Select
                                            Next
                                        Case Else : oo()
                                    End Select
                                Next
                            ElseIf n.Name = "Lines" Then
                                For Each el As XmlElement In n
                                    If el.Name = "Line" Then
                                        ' A new InvoiceLine is built for every Line, so a field
                                        ' that is missing from a line keeps the InvoiceLine
                                        ' default rather than the previous line's value.
                                        Dim wiersz As New InvoiceLine
                                        For Each l As XmlElement In el
                                            If l.Name = "PartNumber" Then
                                                wiersz.KodTowaru = l.InnerText.Trim()
                                            ElseIf l.Name = "ProductName" Then
                                                wiersz.Nazwa = l.InnerText.Trim()
                                            ElseIf l.Name = "Qty" Then
                                                ' The dot is swapped for a comma before CDbl, which
                                                ' reads "2.5" as 2.5 only under a culture whose
                                                ' decimal separator is a comma.
                                                wiersz.Ilosc = CDbl(l.InnerText.Trim.Replace(".", ","))
                                            ElseIf l.Name = "UnitOfMeasure" Then
                                                wiersz.JM = Oddaj_Mapowanie_JM(l.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                            ElseIf l.Name = "Price" Then
                                                wiersz.Cena = CDbl(l.InnerText.Trim.Replace(".", ","))
                                            ElseIf l.Name = "VatRate" Then  ' "VatRate" -> "0.23"
                                                ' The rate arrives as a fraction and is stored as a
                                                ' percentage: "0.23" becomes "0,23", then 0.23, then
                                                ' 23. The VAT flag is derived from that percentage.
                                                wiersz.StawkaVAT = CDbl(l.InnerText.Trim.Replace(".", ",")) * 100
                                                wiersz.FlagaVAT = Sprawdz_Flage_VAT(wiersz.StawkaVAT)
                                            ElseIf l.Name = "Notices" Then
                                                For Each Abc As XmlElement In l
                                                    If Abc.Name = "Notice" Then
                                                        ' Each Notice overwrites Opis, so only the last
                                                        ' Notice in the group is kept.
                                                        wiersz.Opis = Abc.InnerText.Trim()
                                                    Else : oo()
                                                    End If
                                                Next
                                            End If
                                        Next
                                        ' Result becomes True only after a line has been added,
                                        ' and it is the value returned in test mode.
                                        JK_Dokument.DodajPozycje(wiersz)
                                        Result = True
                                    End If
                                Next
                            ElseIf n.Name = "Summary" Then
                                For Each el As XmlElement In n
                                    Select Case el.Name
                                        Case "TotalNetValue"
                                            JK_Dokument.Naglowek.RazemNetto = CDbl(el.InnerText.Trim.Replace(".", ","))
                                        Case "TotalVatValue"
                                            JK_Dokument.Naglowek.RazemVAT = CDbl(el.InnerText.Trim.Replace(".", ","))
                                            ' The gross total uses whatever RazemNetto holds when
                                            ' TotalVatValue is read. TotalNetValue must come
                                            ' first: net 100 and VAT 23 give 123, but the reverse
                                            ' order adds the VAT to the earlier net value.
                                            JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemVAT + JK_Dokument.Naglowek.RazemNetto
                                    End Select
                                Next
                            End If
                        Next
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next
                ' The button caption combines the registry's document symbol with the number of
                ' lines now held by JK_Dokument.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine &
                                           "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' IIf returns an Object, so CBool converts it back. Outside test mode, success is
                ' reported even when no lines were found.
                Return CBool((IIf(Czy_Test, Result, True)))
            Catch ex As Exception
                ' This handler catches failures in value conversion, line adding and the Form1
                ' updates. In test mode it only clears the document and returns False, without
                ' showing a dialog.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "", "Błąd dekodowania danych pliku XML||Może wybrany jest zły typ pliku? ||" & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' The partly filled document is dropped, so a later read of JK_Dokument sees
                ' Nothing rather than half-imported data.
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            ' The same cleanup as the inner handler runs here, but the message reports a structure
            ' error for text that could not be loaded as XML.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Blad, JK_Funkcje_Graficzne._Ikona.Blad, "", "Błąd struktury XML||Może wybrany jest zły typ pliku? ||" & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try
    End Function

End Module
