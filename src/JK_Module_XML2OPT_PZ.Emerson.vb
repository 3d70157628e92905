' Reads one invoice from an XML string into the shared JK_Dokument and appends that document to
' JK_Dokumenty. It fills the summary totals, the header dates, number and currency, the seller's
' details, and one InvoiceLine per Line-Item. It then enables the import buttons on Form1. The
' caller must have prepared JK_Dokument, since the code writes into its fields without creating
' it. Malformed XML is caught by the outer handler and decoding errors by the inner one. Both
' handlers clear JK_Dokument and return False.
Imports System.Xml
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.JK_Konta
Imports JK_Bibliotekax_4.JK_Produkty


Partial Public Module JK_Module_XML2OPT_PZ


    ''' <summary>
    ''' With Czy_Test set, no messages are shown, and on success the result is True only if at least
    ''' one Line-Item was read. Otherwise success always returns True.
    ''' </summary>
    Public Function Emerson(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim czy_sa_pozycje As Boolean = False
        Try

            Dim doc As New XmlDocument
            ' LoadXml throws for text that is not well-formed XML, and that exception is caught by
            ' the outer handler as a structure error.
            doc.LoadXml(dok)

            Try

                ' Only element nodes are processed, so the XML declaration and comments are
                ' skipped and only the root's children are read.
                For Each element As Object In doc
                    If TypeOf element Is XmlElement Then

                        ' Here element is typed Object, so SelectNodes is late-bound. The "*" path
                        ' returns only child elements. Names are compared in upper case
                        ' throughout, so tag case does not matter.
                        For Each el As XmlElement In element.SelectNodes("*")

                            If el.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each item As XmlElement In el.SelectNodes("*")
                                    Select Case item.Name.ToUpper
                                        ' The dot is swapped for a comma before CDbl, which reads
                                        ' numbers in the current culture. For example, "1234.50"
                                        ' becomes "1234,50", which is 1234.5 where the comma is
                                        ' the decimal separator.
                                        Case "TotalNetAmount".ToUpper : JK_Dokument.Naglowek.RazemNetto = CDbl(item.InnerText.Trim.Replace(".", ","))
                                        Case "TotalTaxAmount".ToUpper : JK_Dokument.Naglowek.RazemVAT = CDbl(item.InnerText.Trim.Replace(".", ","))
                                        Case "TotalGrossAmount".ToUpper : JK_Dokument.Naglowek.RazemBrutto = CDbl(item.InnerText.Trim.Replace(".", ","))
                                    End Select
                                Next
                            End If
                            If el.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each item As XmlElement In el.SelectNodes("*")
                                    Select Case item.Name.ToUpper
                                        ' CDate also follows the current culture. An unparsable
                                        ' date throws, and the inner handler then discards the
                                        ' whole document.
                                        Case "InvoiceDate".ToUpper : JK_Dokument.Naglowek.DataWystawienia = CDate(item.InnerText.Trim)
                                        Case "SalesDate".ToUpper : JK_Dokument.Naglowek.DataSprzedazy = CDate(item.InnerText.Trim)
                                        Case "InvoiceNumber".ToUpper : JK_Dokument.Naglowek.NumerObcy = item.InnerText.Trim
                                        Case "InvoicePaymentDueDate".ToUpper : JK_Dokument.Naglowek.Termin = CDate(item.InnerText.Trim)
                                        Case "InvoiceCurrency".ToUpper : JK_Dokument.Naglowek.Waluta = item.InnerText.Trim

                                    End Select
                                Next
                            End If


                            If el.Name.ToUpper = "Invoice-Parties".ToUpper Then

                                For Each el2 As XmlElement In el.SelectNodes("*")

                                    ' Only the Seller party is read; any other party element under
                                    ' Invoice-Parties is ignored.
                                    If el2.Name.ToUpper = "Seller".ToUpper Then


                                        For Each item As XmlElement In el2.SelectNodes("*")
                                            Select Case item.Name.ToUpper
                                                Case "Name".ToUpper : JK_Dokument.Naglowek.Podmiot.Nazwa = item.InnerText.Trim
                                                Case "StreetAndNumber".ToUpper : JK_Dokument.Naglowek.Podmiot.Adres = item.InnerText.Trim
                                                Case "PostalCode".ToUpper : JK_Dokument.Naglowek.Podmiot.KodPocztowy = item.InnerText.Trim
                                                Case "CityName".ToUpper : JK_Dokument.Naglowek.Podmiot.Miasto = item.InnerText.Trim
                                                ' Spaces and hyphens are stripped before the tax ID
                                                ' is stored, so "123-456-78 90" is passed as
                                                ' "1234567890".
                                                Case "TaxID".ToUpper : JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(item.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                ' Any Seller child not listed above leads to a call
                                                ' to oo().
                                                Case Else : oo()
                                            End Select
                                        Next
                                    End If
                                Next
                            End If

                            If el.Name.ToUpper = "Invoice-Lines".ToUpper Then

                                For Each el2 As XmlElement In el.SelectNodes("*")
                                    If el2.Name.ToUpper = "Line".ToUpper Then


                                        For Each el3 As XmlElement In el2.SelectNodes("*")
                                            ''Ilość składników pozycji
                                            ''InnerText - zwraca wartość - najczęściej "tekst"
                                            If el3.Name.ToUpper = "Line-Item".ToUpper Then
                                                ' A fresh InvoiceLine is made for each Line-Item.
                                                ' Fields whose tags are absent keep the values
                                                ' InvoiceLine starts with.
                                                Dim poz As New InvoiceLine
                                                For Each item As XmlElement In el3.SelectNodes("*")
                                                    ' Select Case True tests the cases in order and
                                                    ' takes the first one that is true, which here
                                                    ' amounts to matching on the item's name.
                                                    Select Case True
                                                        Case item.Name.ToUpper = "SupplierItemCode".ToUpper : poz.KodTowaru = item.InnerText.Trim
                                                        Case item.Name.ToUpper = "ItemDescription".ToUpper : poz.Nazwa = item.InnerText.Trim
                                                        Case item.Name.ToUpper = "InvoiceQuantity".ToUpper : poz.Ilosc = CDbl(item.InnerText.Trim.Replace(".", ","))
                                                        ' The unit code is passed to Oddaj_Mapowanie_JM
                                                        ' together with DefaultUnit and a mapping text, and
                                                        ' the result becomes the line's unit.
                                                        Case item.Name.ToUpper = "UnitOfMeasure".ToUpper : poz.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(item.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                        Case item.Name.ToUpper = "InvoiceUnitNetPrice".ToUpper : poz.Cena = CDbl(item.InnerText.Trim.Replace(".", ","))
                                                        ' The rate goes through CDbl and back to text, so
                                                        ' "23.00" becomes "23,00", then 23, then "23". The
                                                        ' VAT flag is derived from that normalised string.
                                                        Case item.Name.ToUpper = "TaxRate".ToUpper : poz.StawkaVAT = CStr(CDbl(item.InnerText.Trim.Replace(".", ","))) : poz.FlagaVAT = Sprawdz_Flage_VAT(poz.StawkaVAT)
                                                        Case item.Name.ToUpper = "EAN".ToUpper : poz.EAN = item.InnerText.Trim
                                                    End Select
                                                Next
                                                ' A line is added only after all of its child
                                                ' elements have been read, and the flag records that
                                                ' at least one line exists.
                                                JK_Dokument.DodajPozycje(poz)
                                                czy_sa_pozycje = True
                                            End If

                                        Next
                                    End If
                                Next
                            End If

                        Next
                        ' The document is added once per root-level element, and an XmlDocument
                        ' has a single root element.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next

                ' The button caption shows the document symbol read from the registry and the
                ' current number of lines in JK_Dokument.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' IIf returns Object, so CBool converts the chosen value back to Boolean.
                Return CBool(IIf(Czy_Test, czy_sa_pozycje, True))

            Catch ex As Exception
                ' The progress indicator is hidden before any message box is shown.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If

                ' Clearing the shared document leaves callers with no current document after a
                ' decoding failure.
                JK_Dokument = Nothing
                Return False
            End Try

        Catch ex As Exception
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                ' This handler is reached mainly when LoadXml rejects the input, so its message
                ' speaks of the XML structure.
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            ' The same cleanup as in the inner handler applies, so both failure paths leave
            ' JK_Dokument as Nothing.
            JK_Dokument = Nothing
            Return False
        End Try


    End Function
End Module
