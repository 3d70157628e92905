' Parses two supplier XML invoice formats into the shared module-level JK_Dokument: one with short
' lowercase nag/poz tags, and one with Invoice-Header, Invoice-Parties, Invoice-Lines and
' Invoice-Summary sections. Each function loads the text into an XmlDocument and walks the root
' element's direct children. It copies header fields into JK_Dokument.Naglowek, turns each line
' element into an InvoiceLine added through DodajPozycje, and then appends JK_Dokument to
' JK_Dokumenty. JK_Dokument must exist before either call. On any exception it is set to Nothing,
' an error box is shown unless in test mode, and False is returned. On success the main form's
' import buttons are enabled and labelled with the line count.
Imports System.Xml
Imports JK_Bibliotekax_4

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Reads the short-tag format; Czy_Test suppresses dialogs and makes the result depend on
    ''' whether any line was found.
    ''' </summary>
    Public Function Intercars(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Resultb As Boolean = False 'jeżeli brak pozycji to dokument nie nadaje się do importu
        ' The parser reads no seller elements from this format, so the seller acronym and tax
        ' number are set to fixed values before parsing.
        JK_Dokument.Naglowek.Podmiot.Akronim = "InterCars"
        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("1181452946")

        Try
            Dim xml = New XmlDocument
            Dim Pozycja As InvoiceLine

            ' Malformed XML throws here and lands in the outer Catch, which reports a structure
            ' error rather than a decoding error.
            xml.LoadXml(dok)

            Try
                ' Iterating the document yields its top-level nodes; the TypeOf check skips the
                ' declaration and any comments so only the root element is walked.
                For Each dok2 In xml
                    If TypeOf dok2 Is System.Xml.XmlElement Then
                        For Each elem1 As XmlElement In dok2
                            ' Tag names are compared case-insensitively by upper-casing both
                            ' sides, so NAG, Nag and nag all match.
                            If elem1.Name.ToUpper = "nag".ToUpper Then

                                For Each i As XmlElement In elem1

                                    Select Case i.Name.ToUpper
                                        ' Amounts are stored with a comma decimal separator, so
                                        ' "1234.50" becomes "1234,50".
                                        Case "war_n".ToUpper() : JK_Dokument.Naglowek.RazemNetto = i.InnerText.Trim.Replace(".", ",")
                                        ' The issue date tag fills both the issue date and the
                                        ' sale date.
                                        Case "dat_w".ToUpper() : JK_Dokument.Naglowek.DataWystawienia = JK_Data_Parse(i.InnerText.Trim, "").Value : JK_Dokument.Naglowek.DataSprzedazy = JK_Data_Parse(i.InnerText.Trim, "").Value
                                        Case "nr".ToUpper() : JK_Dokument.Naglowek.NumerObcy = i.InnerText.Trim
                                        Case "dat_pl".ToUpper() : JK_Dokument.Naglowek.Termin = JK_Data_Parse(i.InnerText.Trim, "").Value
                                        Case "wal_kod".ToUpper() : JK_Dokument.Naglowek.Waluta = i.InnerText.Trim
                                        Case "spo_pl_kod".ToUpper() : JK_Dokument.Naglowek.FormaPlat = i.InnerText.Trim
                                    End Select
                                Next
                            End If

                            If elem1.Name.ToUpper = "poz".ToUpper Then
                                ' A fresh InvoiceLine per poz element keeps values from one line
                                ' from leaking into the next; children missing from a poz leave
                                ' the defaults.
                                Pozycja = New InvoiceLine
                                For Each i As XmlElement In elem1
                                    Select Case i.Name.ToUpper
                                        Case "indeks".ToUpper() : Pozycja.KodTowaru = i.InnerText.Trim
                                        Case "nazwa".ToUpper() : Pozycja.Nazwa = i.InnerText.Trim
                                        ' The unit is not read from the XML: each time the
                                        ' quantity tag is seen, the unit is mapped from the
                                        ' constant "szt" with DefaultUnit and the same mapping
                                        ' settings as the other format.
                                        Case "ilosc".ToUpper() : Pozycja.Ilosc = i.InnerText.Trim.Replace(".", ",") : Pozycja.JM = Oddaj_Mapowanie_JM("szt", DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                        Case "tow_kod".ToUpper() : Pozycja.NrKatalogowy = i.InnerText.Trim
                                        Case "cena".ToUpper() : Pozycja.Cena = i.InnerText.Trim.Replace(".", ",")
                                        ' A rate such as "23%" loses the percent sign and becomes
                                        ' 23; the VAT flag is derived from that rate, so it must
                                        ' be set after StawkaVAT.
                                        Case "vat".ToUpper() : Pozycja.StawkaVAT = CDbl(i.InnerText.Trim.Replace("%", "")) : Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)
                                    End Select
                                Next

                                JK_Dokument.DodajPozycje(Pozycja)
                                ' Resultb records that at least one line was found; it only
                                ' affects the return value in test mode.
                                Resultb = True
                            End If

                        Next
                        ' Added once per root element, after all of its header and line children
                        ' have been applied.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next

                ' The caption shows the document symbol read from the settings store plus the line
                ' count, e.g. two poz elements give "liczba pozycji: 2"; Refresh repaints it at
                ' once.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf &
                                "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()

                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' In test mode a document with no lines returns False; outside test mode reaching
                ' this line always returns True, even with zero lines.
                Return IIf(Czy_Test, Resultb, True)

            Catch ex As Exception
                ' Errors raised while reading elements or filling fields, after loading succeeded,
                ' end here.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.CError, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.Zamknij, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' Clearing the shared document means the caller must create a new JK_Dokument
                ' before parsing again.
                JK_Dokument = Nothing

                Return False
            End Try

        Catch ex As Exception
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.CError, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.Zamknij, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the sectioned Invoice-* format, where the seller comes from the Seller party instead
    ''' of fixed values.
    ''' </summary>
    Public Function Vaupe(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Resultb As Boolean = False 'jeżeli brak pozycji to dokument nie nadaje się do importu

        Try
            Dim xml = New XmlDocument
            Dim Pozycja As InvoiceLine

            xml.LoadXml(dok)

            Try
                For Each dok2 In xml
                    If TypeOf dok2 Is System.Xml.XmlElement Then
                        ' SelectNodes("*") returns only element children, so text or comment nodes
                        ' between sections are never cast to XmlElement.
                        For Each elem1 As XmlElement In dok2.SelectNodes("*")
                            ' Each section is checked independently, so their order inside the
                            ' root does not matter.
                            If elem1.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each i As XmlElement In elem1.SelectNodes("*")
                                    Select Case i.Name.ToUpper
                                        Case "TotalNetAmount".ToUpper() : JK_Dokument.Naglowek.RazemNetto = i.InnerText.Trim.Replace(".", ",")
                                        Case "TotalTaxAmount".ToUpper() : JK_Dokument.Naglowek.RazemVAT = i.InnerText.Trim.Replace(".", ",")
                                        Case "TotalGrossAmount".ToUpper() : JK_Dokument.Naglowek.RazemBrutto = i.InnerText.Trim.Replace(".", ",")
                                    End Select
                                Next
                            End If

                            If elem1.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each i As XmlElement In elem1.SelectNodes("*")
                                    Select Case i.Name.ToUpper
                                        Case "InvoiceDate".ToUpper()
                                            ' Dates are assigned as trimmed text, without the
                                            ' JK_Data_Parse step used in the short-tag format.
                                            JK_Dokument.Naglowek.DataWystawienia = i.InnerText.Trim
                                        Case "SalesDate".ToUpper()
                                            JK_Dokument.Naglowek.DataSprzedazy = i.InnerText.Trim
                                        Case "InvoiceNumber".ToUpper()
                                            JK_Dokument.Naglowek.NumerObcy = i.InnerText.Trim
                                        Case "InvoicePaymentDueDate".ToUpper()  '<InvoicePaymentDueDate>2024-02-26</InvoicePaymentDueDate>
                                            JK_Dokument.Naglowek.Termin = i.InnerText.Trim
                                        Case "InvoiceCurrency".ToUpper()
                                            JK_Dokument.Naglowek.Waluta = i.InnerText.Trim
                                    End Select
                                Next
                            End If
                            If elem1.Name.ToUpper = "Invoice-Parties".ToUpper Then
                                For Each i As XmlElement In elem1.SelectNodes("*")
                                    ' Only the Seller party is read; other parties under
                                    ' Invoice-Parties are skipped.
                                    If i.Name.ToUpper = "Seller".ToUpper Then
                                        For Each j As XmlElement In i.SelectNodes("*")
                                            Select Case j.Name.ToUpper
                                                Case "Name".ToUpper : JK_Dokument.Naglowek.Podmiot.Nazwa = j.InnerText.Trim
                                                Case "StreetAndNumber".ToUpper : JK_Dokument.Naglowek.Podmiot.Adres = j.InnerText.Trim
                                                Case "PostalCode".ToUpper : JK_Dokument.Naglowek.Podmiot.KodPocztowy = j.InnerText.Trim
                                                Case "CityName".ToUpper : JK_Dokument.Naglowek.Podmiot.Miasto = j.InnerText.Trim
                                                ' Spaces and dashes are removed before the tax
                                                ' number is stored, so "12-34 56" becomes "123456".
                                                Case "TaxID".ToUpper : JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(j.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                Case Else : oo()
                                            End Select
                                        Next
                                    End If
                                Next
                            End If

                            If elem1.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each i As XmlElement In elem1.SelectNodes("*")
                                    ' Lines are nested as Invoice-Lines, Line, Line-Item; each
                                    ' Line-Item, not each Line, produces one InvoiceLine.
                                    If i.Name.ToUpper = "Line".ToUpper Then
                                        For Each j As XmlElement In i.SelectNodes("*")
                                            If j.Name.ToUpper = "Line-Item".ToUpper Then
                                                Pozycja = New InvoiceLine
                                                For Each k As XmlElement In j.SelectNodes("*")
                                                    Select Case k.Name.ToUpper
                                                        Case "SupplierItemCode".ToUpper : Pozycja.KodTowaru = k.InnerText.Trim
                                                        Case "ItemDescription".ToUpper : Pozycja.Nazwa = k.InnerText.Trim
                                                        Case "InvoiceQuantity".ToUpper : Pozycja.Ilosc = k.InnerText.Trim.Replace(".", ",")
                                                        ' Here the unit comes from the UnitOfMeasure text,
                                                        ' mapped with DefaultUnit and the same mapping
                                                        ' settings as the short-tag format.
                                                        Case "UnitOfMeasure".ToUpper : Pozycja.JM = Oddaj_Mapowanie_JM(k.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                        Case "InvoiceUnitNetPrice".ToUpper : Pozycja.Cena = k.InnerText.Trim.Replace(".", ",")
                                                        ' The point in the rate text is turned into a comma
                                                        ' before CDbl, matching the comma decimal form used
                                                        ' for the other amounts; the flag is then derived
                                                        ' from the stored rate.
                                                        Case "TaxRate".ToUpper : Pozycja.StawkaVAT = CDbl(k.InnerText.Trim.Replace(".", ",")) : Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)
                                                        Case "EAN".ToUpper : Pozycja.EAN = k.InnerText.Trim
                                                    End Select
                                                Next
                                                JK_Dokument.DodajPozycje(Pozycja)
                                                Resultb = True
                                            End If
                                        Next

                                    End If
                                Next
                            End If
                        Next
                        ' As in the short-tag format, the document is appended once after all of
                        ' the root's sections are processed.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next


                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf &
                    "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()

                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' Same return rule as the short-tag format: Resultb only matters in test mode.
                Return IIf(Czy_Test, Resultb, True)

            Catch ex As Exception
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.CError, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.Zamknij, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                JK_Dokument = Nothing

                Return False
            End Try

        Catch ex As Exception
            ' A load failure reports a structure error here, and the shared document is cleared
            ' just as in the inner handler.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.CError, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.Zamknij, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing

            Return False
        End Try
    End Function

End Module
