' Two importers turn a supplier invoice XML string into the shared module-level JK_Dokument:
' Press_Glass reads a nested NAGLOWEK/Pozycja layout, and Yawal reads a flat layout with an
' INVOICE_LINES block. Both fill the header fields, the seller party and one InvoiceLine per
' position, turning decimal points into commas. They then append JK_Dokument to JK_Dokumenty and
' update Form1's import buttons. Errors from LoadXml and errors from reading the data are caught
' separately; either way JK_Dokument is replaced by a new _Dokument and False is returned. With
' Czy_Test set, dialogs are suppressed and the result tells whether any position was read.
Imports JK_Bibliotekax_4

Partial Public Module JK_Module_XML2OPT_PZ
#Region "Funkcje"
#Region "Funkcje własne"

    ''' <summary>
    ''' Parses the Press_Glass layout into JK_Dokument. Element names match case-insensitively
    ''' because both sides are upper-cased before comparison. Outside test mode it returns True on
    ''' any successful parse; in test mode it returns True only if at least one Pozycja element was
    ''' added.
    ''' </summary>
    Public Function Press_Glass(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Result As Boolean = False
        Try


            Dim Dokument_XML As New Xml.XmlDocument


            ' Malformed XML throws here and lands in the outer Catch, which reports a structure
            ' error rather than a decoding error.
            Dokument_XML.LoadXml(dok)
            Try
                ' Enumerating the XmlDocument visits its top-level nodes; only the root element
                ' passes the TypeOf check, so an XML declaration or a comment before it is
                ' skipped.
                For Each xmlNode1 As Object In Dokument_XML
                    If (TypeOf xmlNode1 Is Xml.XmlElement) Then

                        ' Each child of the root is cast to XmlElement, so a text or comment node
                        ' directly under the root raises an exception that ends in the inner
                        ' Catch.
                        For Each xmlElement As Xml.XmlElement In xmlNode1

                            If xmlElement.Name.ToUpper = "NAGLOWEK".ToUpper Then
                                For Each xmlElement1 As Xml.XmlElement In xmlElement
                                    ' Header values are copied as trimmed text with no date or
                                    ' number conversion. The same child is then also tested
                                    ' against Podsumowanie and StronaUmowy below.
                                    Select Case xmlElement1.Name.ToUpper
                                        Case "DataWystawienia".ToUpper
                                            JK_Dokument.Naglowek.DataWystawienia = xmlElement1.InnerText.Trim
                                        Case "DataSprzedazy".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = xmlElement1.InnerText.Trim
                                        Case "NumerFaktury".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = xmlElement1.InnerText.Trim
                                        Case "TerminPlatnosci".ToUpper
                                            JK_Dokument.Naglowek.Termin = xmlElement1.InnerText.Trim
                                        Case "FormaPlatnosci".ToUpper
                                            JK_Dokument.Naglowek.FormaPlat = xmlElement1.InnerText.Trim

                                    End Select
                                    If xmlElement1.Name.ToUpper = "Podsumowanie".ToUpper Then
                                        For Each xmlElement2 As Xml.XmlElement In xmlElement1
                                            If xmlElement2.Name.ToUpper = "PodsumowanieFaktury".ToUpper Then
                                                For Each xmlElement3 As Xml.XmlElement In xmlElement2
                                                    Select Case xmlElement3.Name.ToUpper
                                                        Case "WartoscNetto".ToUpper
                                                            ' Totals stay as text with the decimal point swapped
                                                            ' for a comma, e.g. "1234.50" becomes "1234,50".
                                                            JK_Dokument.Naglowek.RazemNetto = xmlElement3.InnerText.Trim.Replace(".", ",")

                                                        Case "KwotaVAT".ToUpper
                                                            JK_Dokument.Naglowek.RazemVAT = xmlElement3.InnerText.Trim.Replace(".", ",")
                                                        Case "WartoscBrutto".ToUpper
                                                            JK_Dokument.Naglowek.RazemBrutto = xmlElement3.InnerText.Trim.Replace(".", ",")
                                                    End Select

                                                Next
                                            End If
                                        Next
                                    End If
                                    If xmlElement1.Name.ToUpper = "StronaUmowy".ToUpper Then

                                        ' Only the first attribute of StronaUmowy is checked,
                                        ' whatever its name, and the comparison with "Sprzedajacy"
                                        ' is case-sensitive. Any other value is ignored, so only
                                        ' that party's data reaches Podmiot. A StronaUmowy element
                                        ' without attributes throws here and goes to the inner
                                        ' Catch.
                                        If xmlElement1.Attributes.Item(0).Value = "Sprzedajacy" Then
                                            For Each xmlElement2 As Xml.XmlElement In xmlElement1
                                                Select Case xmlElement2.Name.ToUpper
                                                    Case "NAZWA".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Nazwa = xmlElement2.InnerText.Trim
                                                    Case "ULICA".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Adres = xmlElement2.InnerText.Trim
                                                    Case "KodPocztowy".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.KodPocztowy = xmlElement2.InnerText.Trim
                                                    Case "Miejscowosc".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Miasto = xmlElement2.InnerText.Trim
                                                    Case "NIP".ToUpper
                                                        ' Spaces and dashes are removed before the tax
                                                        ' number is handed to Ustaw_NIP, e.g. "123-456 78
                                                        ' 90" becomes "1234567890".
                                                        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(xmlElement2.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                    Case Else : oo()
                                                End Select

                                            Next
                                        End If
                                    End If
                                Next
                            End If
                            If xmlElement.Name.ToUpper = "Pozycja".ToUpper Then
                                ' A fresh InvoiceLine is created for every Pozycja element. Fields
                                ' absent from the XML keep whatever values a new InvoiceLine
                                ' starts with.
                                Dim Pozycja As New InvoiceLine
                                For Each xmlElement1 As Xml.XmlElement In xmlElement
                                    Select Case xmlElement1.Name.ToUpper
                                        Case "ILOSC".ToUpper
                                            Pozycja.Ilosc = xmlElement1.InnerText.Trim.Replace(".", ",")
                                        Case "Jednostka".ToUpper
                                            ' The unit text goes through Oddaj_Mapowanie_JM with
                                            ' DefaultUnit and the same mapping arguments Yawal
                                            ' uses, so both importers map units identically.
                                            Pozycja.JM = Oddaj_Mapowanie_JM(xmlElement1.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                        Case "Opis".ToUpper, "Opis1".ToUpper
                                            ' Opis and Opis1 are joined with one space in document
                                            ' order, e.g. "Szyba" then "float 4mm" gives "Szyba
                                            ' float 4mm". Trim drops the leading space left when
                                            ' Nazwa was still empty.
                                            Pozycja.Nazwa = (Pozycja.Nazwa + " " + xmlElement1.InnerText.Trim).Trim
                                            ' The product code is recomputed after every
                                            ' description part, so it ends up as the CRC32 of the
                                            ' full joined name, with any "-" in its text form
                                            ' turned into "#". Identical descriptions therefore
                                            ' get identical codes.
                                            Pozycja.KodTowaru = JK_CRC32_Oddaj(Pozycja.Nazwa.ToString, JK_CRC32_Module._Encoding_Enum.UTF8).ToString.Replace("-", "#")
                                            Pozycja.EAN = ""
                                        Case "StawkaVAT".ToUpper
                                            For Each xmlElement2 As Xml.XmlElement In xmlElement1
                                                Select Case xmlElement2.Name.ToUpper
                                                    Case "Procent".ToUpper
                                                        ' "." becomes "," and "%" is removed before CDbl,
                                                        ' which parses with the current culture. For
                                                        ' example, "23.00%" becomes "23,00", which under a
                                                        ' comma-decimal culture gives 23 and is stored as
                                                        ' "23". Non-numeric text throws into the inner
                                                        ' Catch.
                                                        Pozycja.StawkaVAT = CStr(CDbl(xmlElement2.InnerText.Trim.Replace(".", ",").Replace("%", "")))
                                                        ' FlagaVAT is derived from the normalized rate, so
                                                        ' it must be set after StawkaVAT.
                                                        Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)
                                                End Select

                                            Next
                                        Case "CenaPLN".ToUpper
                                            Pozycja.Cena = xmlElement1.InnerText.Trim.Replace(".", ",")
                                    End Select
                                Next
                                ' Each position is appended once all of its children are read.
                                ' Result turning True here is the only thing test mode reports
                                ' back.
                                JK_Dokument.DodajPozycje(Pozycja)
                                Result = True
                            End If
                        Next
                        ' Runs once per root element, after all its children were read; an
                        ' exception earlier in the loop skips this Add.
                        JK_Dokumenty.Add(JK_Dokument)

                    End If
                Next
                ' The caption shows the register's document symbol and the number of positions now
                ' in JK_Dokument. The three action buttons are enabled only after a parse with no
                ' exception.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' Outside test mode, success is reported even when no Pozycja was found. IIf
                ' returns Object, which is converted back to the Boolean return type.
                Return IIf(Czy_Test = True, Result, True)
            Catch ex As Exception
                ' Reached for errors while reading the loaded XML, such as a non-element child, a
                ' StronaUmowy without attributes or an unparsable VAT rate. The progress display
                ' is hidden in both modes; the dialog and caption reset happen only outside test
                ' mode.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Wybor, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' Replacing the document ensures no partly read header or positions remain in
                ' JK_Dokument after a failure.
                JK_Dokument = New _Dokument
                Return False
            End Try

        Catch ex As Exception
            ' Reached when LoadXml rejects the string. The cleanup matches the decoding-error
            ' path, but the message title and text say "Błąd struktury XML".
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Wybor, "Błąd struktury XML", "Błąd struktury XML " + ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = New _Dokument
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Parses the Yawal layout, where header values sit directly under the root and positions sit
    ''' under INVOICE_LINES. Return values, test mode, button updates and error handling match
    ''' Press_Glass.
    ''' </summary>
    Public Function Yawal(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Result As Boolean = False
        Try


            Dim Dokument_XML As New Xml.XmlDocument


            Dokument_XML.LoadXml(dok)
            Try
                For Each xmlNode1 As Object In Dokument_XML

                    If (TypeOf xmlNode1 Is Xml.XmlElement) Then
                        ' As in Press_Glass, every child of the root must be an element, or the
                        ' cast throws into the inner Catch.
                        For Each xmlElement As Xml.XmlElement In xmlNode1

                            Select Case xmlElement.Name.ToUpper
                                Case "INVOICE_DATE".ToUpper
                                    ' The single invoice date fills both the issue date and the
                                    ' sale date.
                                    JK_Dokument.Naglowek.DataWystawienia = xmlElement.InnerText.Trim
                                    JK_Dokument.Naglowek.DataSprzedazy = xmlElement.InnerText.Trim
                                Case "INVOICE_NO".ToUpper
                                    JK_Dokument.Naglowek.NumerObcy = xmlElement.InnerText.Trim
                                Case "DUE_DATE".ToUpper
                                    JK_Dokument.Naglowek.Termin = xmlElement.InnerText.Trim
                                Case "PAY_TERM_DESCRIPTION".ToUpper
                                    JK_Dokument.Naglowek.FormaPlat = xmlElement.InnerText.Trim
                                Case "NET_CURR_AMOUNT".ToUpper
                                    ' Header totals are kept as text with "." replaced by ",",
                                    ' e.g. "99.90" becomes "99,90".
                                    JK_Dokument.Naglowek.RazemNetto = xmlElement.InnerText.Trim.Replace(".", ",")
                                Case "VAT_CURR_AMOUNT".ToUpper
                                    JK_Dokument.Naglowek.RazemVAT = xmlElement.InnerText.Trim.Replace(".", ",")
                                Case "GROSS_CURR_AMOUNT".ToUpper
                                    JK_Dokument.Naglowek.RazemBrutto = xmlElement.InnerText.Trim.Replace(".", ",")
                                Case "SUPPLIER_VAT_NO".ToUpper
                                    ' The supplier VAT number is stripped of spaces and dashes
                                    ' before Ustaw_NIP, as in Press_Glass.
                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(xmlElement.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                Case "SUPPLIER_NAME".ToUpper
                                    JK_Dokument.Naglowek.Podmiot.Nazwa = xmlElement.InnerText.Trim

                                Case "SUPPLIER_DOCUMENT_ADDRESS".ToUpper
                                    ' Address data is two levels down: each child of
                                    ' SUPPLIER_DOCUMENT_ADDRESS holds ADDRESS_1, ZIP_CODE and
                                    ' CITY. If there are several such children, the last one's
                                    ' values win.
                                    For Each _ADDRESSLines As Xml.XmlElement In xmlElement
                                        For Each _ADDRESS As Xml.XmlElement In _ADDRESSLines
                                            Select Case _ADDRESS.Name.ToUpper
                                                Case "ADDRESS_1".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = _ADDRESS.InnerText.Trim
                                                Case "ZIP_CODE".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.KodPocztowy = _ADDRESS.InnerText.Trim
                                                Case "CITY".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Miasto = _ADDRESS.InnerText.Trim
                                            End Select
                                        Next

                                    Next

                                Case "INVOICE_LINES".ToUpper

                                    For Each _INVOICE_LINE As Xml.XmlElement In xmlElement
                                        ' Only INVOICE_LINE children become positions; any other
                                        ' element inside INVOICE_LINES is skipped.
                                        If _INVOICE_LINE.Name.ToUpper = "INVOICE_LINE".ToUpper Then
                                            Dim Pozycja As New InvoiceLine
                                            For Each _INVOICE_LINE_ATR As Xml.XmlElement In _INVOICE_LINE
                                                Select Case _INVOICE_LINE_ATR.Name.ToUpper
                                                    Case "INVOICED_QTY".ToUpper
                                                        Pozycja.Ilosc = _INVOICE_LINE_ATR.InnerText.Trim.Replace(".", ",")
                                                    Case "PRICE_UNIT_MEAS".ToUpper
                                                        Pozycja.JM = Oddaj_Mapowanie_JM(_INVOICE_LINE_ATR.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                    Case "ORDER_NO".ToUpper
                                                        ' ORDER_NO serves as the position name, and the
                                                        ' product code is the CRC32 of that name, so lines
                                                        ' with the same ORDER_NO share a code.
                                                        Pozycja.Nazwa = _INVOICE_LINE_ATR.InnerText.Trim
                                                        Pozycja.KodTowaru = JK_CRC32_Oddaj(Pozycja.Nazwa.ToString, JK_CRC32_Module._Encoding_Enum.UTF8).ToString.Replace("-", "#")
                                                        Pozycja.EAN = ""
                                                    Case "VAT_PERCENT".ToUpper
                                                        ' Same normalization as in Press_Glass: "8.00"
                                                        ' becomes "8,00", which under a comma-decimal
                                                        ' culture parses to 8 and is stored as "8".
                                                        Pozycja.StawkaVAT = CStr(CDbl(_INVOICE_LINE_ATR.InnerText.Trim.Replace(".", ",").Replace("%", "")))
                                                        Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)
                                                    Case "NET_AMOUNT".ToUpper
                                                        ' NET_AMOUNT is stored as the line price, with the
                                                        ' decimal point turned into a comma.
                                                        Pozycja.Cena = _INVOICE_LINE_ATR.InnerText.Trim.Replace(".", ",")
                                                End Select
                                            Next

                                            ' Result becomes True only once an INVOICE_LINE has
                                            ' been added, which is what test mode returns.
                                            JK_Dokument.DodajPozycje(Pozycja)
                                            Result = True
                                        End If
                                    Next
                            End Select
                        Next
                        ' Added once per root element, after the header and all lines were read.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' As in Press_Glass, test mode reports whether any line was read, while normal
                ' mode reports True for any parse without an exception.
                Return IIf(Czy_Test = True, Result, True)

            Catch ex As Exception
                ' Catches data errors after a successful load, such as an unparsable VAT_PERCENT;
                ' the dialog and caption reset are skipped in test mode.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Wybor, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' The partly filled document is discarded so a failed import leaves an empty
                ' JK_Dokument.
                JK_Dokument = New _Dokument
                Return False
            End Try

        Catch ex As Exception
            ' Catches XML that LoadXml cannot parse and applies the same cleanup, with a
            ' structure-error message.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwony, JK_Funkcje_Graficzne._Ikona.Wybor, "Błąd struktury XML", "Błąd struktury XML " + ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = New _Dokument
            Return False
        End Try
    End Function


#End Region

#End Region


End Module
