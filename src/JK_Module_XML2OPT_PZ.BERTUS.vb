' Reads one invoice from an XML string into the shared JK_Dokument and prepares Form1 to import
' it. The child sections of the single root element are walked in document order. Invoice-Header
' and the Seller inside Invoice-Parties fill header fields, and Tax-Summary lines fill the net,
' VAT and gross totals. Each Line-Item under Invoice-Lines becomes an InvoiceLine added to the
' document. The filled document is appended to JK_Dokumenty and the import buttons are enabled; on
' failure JK_Dokument is set to Nothing and False is returned, with a message shown only outside
' test mode.
Imports System.Math
Imports System.Xml
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Html
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.module_jk_progres

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Czy_Test suppresses error messages and makes a successful result report whether at least one
    ''' line item was read; otherwise success returns True even when no items were found. Element
    ''' names are matched case-insensitively by upper-casing both sides.
    ''' </summary>
    Public Function BERTUS(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        ' Set only when a Line-Item is added, and read only in test mode.
        Dim czypobrano As Boolean = False
        ' The outer handler catches failures of parsing itself, while the inner one catches errors
        ' met while reading values, so each case gets its own message.
        Try
            Dim Dokument_XML As New Xml.XmlDocument
            Dokument_XML.LoadXml(dok)
            Try
                ' Only element nodes at document level are processed, which skips the declaration
                ' and comments; a well-formed document has exactly one, so JK_Dokument is added to
                ' JK_Dokumenty once per call.
                For Each wezeldok As Object In Dokument_XML
                    If TypeOf wezeldok Is XmlElement Then
                        ' Only the element children are taken, here and in every section, so a
                        ' comment or text node among them is skipped.
                        For Each sekcja As XmlElement In wezeldok.SelectNodes("*")
                            ' Sections are checked independently and in document order, so a
                            ' repeated section overwrites values set by an earlier one.
                            If sekcja.Name.ToUpper = "Invoice-Summary".ToUpper Then
                                For Each wezel As XmlElement In sekcja.SelectNodes("*")
                                    If wezel.Name.ToUpper = "Tax-Summary".ToUpper Then
                                        ' i counts the amounts read and is tested only before each
                                        ' Tax-Summary-Line, so a line once started is read in
                                        ' full. A first line with all three amounts gives i = 3,
                                        ' and later lines are skipped. A first line with only
                                        ' TaxableAmount and TaxAmount gives i = 2, so the second
                                        ' line is also read and its amounts overwrite the first.
                                        Dim i As Integer = 0
                                        For Each w4 As XmlElement In wezel.SelectNodes("*")
                                            If i < 3 AndAlso w4.Name.ToUpper = "Tax-Summary-Line".ToUpper Then
                                                For Each w5 As XmlElement In w4.SelectNodes("*")
                                                    Select Case w5.Name.ToUpper

                                                        Case "TaxableAmount".ToUpper
                                                            i += 1
                                                            ' Amounts are kept as text with the decimal point
                                                            ' turned into a comma, e.g. 1234.50 becomes 1234,50;
                                                            ' no numeric check is made here.
                                                            JK_Dokument.Naglowek.RazemNetto = w5.InnerText.Trim.Replace(".", ",")
                                                        Case "TaxAmount".ToUpper
                                                            i += 1
                                                            JK_Dokument.Naglowek.RazemVAT = w5.InnerText.Trim.Replace(".", ",")
                                                        Case "GrossAmount".ToUpper
                                                            i += 1
                                                            JK_Dokument.Naglowek.RazemBrutto = w5.InnerText.Trim.Replace(".", ",")

                                                    End Select
                                                Next
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                            If sekcja.Name.ToUpper = "Invoice-Parties".ToUpper Then
                                For Each wezel As XmlElement In sekcja.SelectNodes("*")
                                    ' Only the Seller is read; any other party element in this
                                    ' section is ignored.
                                    If wezel.Name.ToUpper = "Seller".ToUpper Then
                                        For Each w4 As XmlElement In wezel.SelectNodes("*")
                                            Select Case w4.Name.ToUpper
                                                Case "Name".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = w4.InnerText.Trim
                                                Case "StreetAndNumber".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = w4.InnerText.Trim
                                                Case "PostalCode".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = w4.InnerText.Trim
                                                Case "CityName".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = w4.InnerText.Trim
                                                Case "TaxID".ToUpper
                                                    ' Spaces and hyphens are stripped before the value
                                                    ' is passed to Ustaw_NIP, e.g. 123-456 78 90 becomes
                                                    ' 1234567890.
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(w4.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                            End Select
                                        Next
                                    End If
                                Next
                            End If
                            If sekcja.Name.ToUpper = "Invoice-Header".ToUpper Then
                                For Each wezel As XmlElement In sekcja.SelectNodes("*")
                                    Select Case wezel.Name.ToUpper
                                        Case "InvoiceDate".ToUpper
                                            ' Dates and the currency are stored as the raw trimmed
                                            ' text, without parsing.
                                            JK_Dokument.Naglowek.DataWystawienia = wezel.InnerText.Trim
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = wezel.InnerText.Trim
                                        Case "InvoiceNumber".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = wezel.InnerText.Trim
                                        Case "InvoicePaymentDueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = wezel.InnerText.Trim
                                        Case "InvoiceCurrency".ToUpper
                                            JK_Dokument.Naglowek.Waluta = wezel.InnerText.Trim
                                    End Select
                                Next
                            End If
                            If sekcja.Name.ToUpper = "Invoice-Lines".ToUpper Then
                                For Each wezel As XmlElement In sekcja.SelectNodes("*")
                                    ' Items are taken only from Line-Item elements nested inside
                                    ' Line; a Line-Item placed directly under Invoice-Lines is not
                                    ' read.
                                    If wezel.Name.ToUpper = "Line".ToUpper Then
                                        For Each wyrob As XmlElement In wezel.SelectNodes("*")
                                            If wyrob.Name.ToUpper = "Line-Item".ToUpper Then
                                                ' A fresh InvoiceLine is created for each item, and
                                                ' any field whose element is missing keeps its
                                                ' default value.
                                                Dim pozycja As New InvoiceLine
                                                For Each wyrob1 As XmlElement In wyrob.SelectNodes("*")
                                                    Select Case wyrob1.Name.ToUpper
                                                        Case "SupplierItemCode".ToUpper
                                                            pozycja.KodTowaru = wyrob1.InnerText.Trim
                                                        Case "ItemDescription".ToUpper
                                                            pozycja.Nazwa = wyrob1.InnerText.Trim
                                                        Case "InvoiceQuantity".ToUpper
                                                            pozycja.Ilosc = wyrob1.InnerText.Trim.Replace(".", ",")
                                                        Case "UnitOfMeasure".ToUpper
                                                            ' The raw unit code is passed to Oddaj_Mapowanie_JM
                                                            ' together with DefaultUnit, a label and a mapping
                                                            ' string. The result is stored in place of the raw
                                                            ' code.
                                                            pozycja.JM = Oddaj_Mapowanie_JM(wyrob1.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                        Case "InvoiceUnitNetPrice".ToUpper
                                                            pozycja.Cena = wyrob1.InnerText.Trim.Replace(".", ",")
                                                        Case "TaxRate".ToUpper
                                                            ' Converting through CDbl and back normalises the
                                                            ' rate text under the current culture, e.g. 23.00
                                                            ' becomes 23,00 and then 23 where the comma is the
                                                            ' decimal separator. A non-numeric rate throws and
                                                            ' ends in the decoding-error handler. The VAT flag
                                                            ' is derived from the normalised text.
                                                            pozycja.StawkaVAT = CStr(CDbl(wyrob1.InnerText.Trim.Replace(".", ",")))
                                                            pozycja.FlagaVAT = Sprawdz_Flage_VAT(pozycja.StawkaVAT)
                                                        Case "EAN".ToUpper
                                                            pozycja.EAN = wyrob1.InnerText.Trim
                                                    End Select
                                                Next
                                                ' Each item is added as soon as its elements are
                                                ' read, so items keep the order of the file.
                                                JK_Dokument.DodajPozycje(pozycja)
                                                czypobrano = True
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next
                ' The caption shows the document symbol read from the register and the number of
                ' items now in JK_Dokument.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' IIf returns Object, which is converted to the Boolean result; outside test mode
                ' success is True even when no items were added.
                Return IIf(Czy_Test, czypobrano, True)
            Catch ex As Exception
                ' The progress indicator is hidden in both modes so it does not stay open after a
                ' failure, and the caption is reset without the item count.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' The partly filled document is no longer held in JK_Dokument once decoding has
                ' failed.
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            ' Reached mainly when LoadXml rejects the text, e.g. unclosed tags, before any field
            ' has been set.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try
    End Function
End Module
