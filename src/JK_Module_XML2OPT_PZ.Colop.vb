' Parses one Comarch XL invoice given as an XML string into the shared JK_Dokument and then
' enables the form's import buttons. The walk goes from the root element into each DOKUMENT
' element. NAGLOWEK supplies the dates, the foreign number, the totals (KWOTY) and the seller
' (SPRZEDAWCA). Each POZYCJA under POZYCJE becomes an InvoiceLine. JK_Dokument must already exist
' before the call, because the code only fills it. On any failure it is set to Nothing and the
' function returns False.
Imports JK_Bibliotekax_4

Partial Public Module JK_Module_XML2OPT_PZ

#Region "Przetwarzanie plików Comarch XL XML"

    ''' <summary>
    ''' Czy_Test runs a silent check: error messages and the button-text reset are skipped, and the
    ''' result says whether any line was found.
    ''' </summary>
    Function Colop(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        ' Set only after a POZYCJA is added, so a document with a header but no lines leaves it
        ' False.
        Dim Czy_Choc_Jedna As Boolean = False

        ' The outer Try catches LoadXml failures, meaning text that is not well-formed XML. The
        ' inner Try catches conversion and cast errors raised while reading the elements.
        Try

            Dim xmlDoc1 As New System.Xml.XmlDocument
            xmlDoc1.LoadXml(dok)

            Try

                ' Enumerating an XmlDocument yields its child nodes, so the XML declaration and
                ' comments are skipped by the type test and only the root element is walked.
                For Each el As Object In xmlDoc1

                    If TypeOf el Is System.Xml.XmlElement Then

                        ' Each child is cast to XmlElement, so a text or comment node at this
                        ' level raises an exception and ends in the inner Catch; the same holds
                        ' for every nested loop below.
                        For Each el2 As System.Xml.XmlElement In el

                            ' Names are compared after ToUpper on both sides, which makes every
                            ' element match case-insensitive.
                            If el2.Name.ToUpper = "DOKUMENT".ToUpper Then

                                For Each el3 As System.Xml.XmlElement In el2

                                    If el3.Name.ToUpper = "NAGLOWEK".ToUpper Then

                                        For Each el4 As System.Xml.XmlElement In el3

                                            Select Case el4.Name.ToUpper

                                                ' CType from String to DateTime parses with the
                                                ' current culture, so the date text must be in a
                                                ' format that culture accepts.
                                                Case "DATA_WYSTAWIENIA".ToUpper : JK_Dokument.Naglowek.DataWystawienia = CType(el4.InnerText.Trim, DateTime)
                                                Case "DATA_OPERACJI".ToUpper : JK_Dokument.Naglowek.DataSprzedazy = CType(el4.InnerText.Trim, DateTime)

                                                Case "NUMER_PELNY".ToUpper : JK_Dokument.Naglowek.NumerObcy = el4.InnerText.Trim

                                            End Select

                                            ' KWOTY is a child of NAGLOWEK, not of DOKUMENT, so it
                                            ' is checked at the same level as the dates.
                                            If el4.Name.ToUpper = "KWOTY".ToUpper Then

                                                For Each el5 As System.Xml.XmlElement In el4

                                                    Select Case el5.Name.ToUpper

                                                        ' Dots are swapped for commas before conversion,
                                                        ' which expects a culture with a comma decimal
                                                        ' separator: "1234.50" becomes "1234,50" and then
                                                        ' 1234.5.
                                                        Case "RAZEM_NETTO_WAL".ToUpper : JK_Dokument.Naglowek.RazemNetto = CType(el5.InnerText.Trim.Replace(".", ","), Double)
                                                        Case "RAZEM_VAT".ToUpper : JK_Dokument.Naglowek.RazemVAT = CType(el5.InnerText.Trim.Replace(".", ","), Double)
                                                        Case "RAZEM_BRUTTO".ToUpper : JK_Dokument.Naglowek.RazemBrutto = CType(el5.InnerText.Trim.Replace(".", ","), Double)

                                                    End Select

                                                Next

                                            End If

                                            If el4.Name.ToUpper = "SPRZEDAWCA".ToUpper Then

                                                For Each el5 As System.Xml.XmlElement In el4

                                                    Select Case el5.Name.ToUpper

                                                        Case "NAZWA".ToUpper : JK_Dokument.Naglowek.Podmiot.Nazwa = el5.InnerText.Trim

                                                        Case "ADRES".ToUpper
                                                            For Each el6 As System.Xml.XmlElement In el5
                                                                Select Case el6.Name.ToUpper
                                                                    Case "ULICA".ToUpper : JK_Dokument.Naglowek.Podmiot.Adres = el6.InnerText.Trim
                                                                    Case "KOD_POCZTOWY".ToUpper : JK_Dokument.Naglowek.Podmiot.KodPocztowy = el6.InnerText.Trim
                                                                    Case "MIASTO".ToUpper : JK_Dokument.Naglowek.Podmiot.Miasto = el6.InnerText.Trim
                                                                    Case Else : oo()
                                                                End Select
                                                            Next

                                                        ' Spaces and dashes are removed before the value
                                                        ' reaches Ustaw_NIP, for example "123-456-78-90"
                                                        ' becomes "1234567890".
                                                        Case "NIP".ToUpper : JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(el5.InnerText.Trim.Replace(" ", "").Replace("-", ""))

                                                        Case Else : oo()

                                                    End Select

                                                Next

                                            End If

                                        Next

                                    End If

                                    If el3.Name.ToUpper = "POZYCJE".ToUpper Then

                                        For Each el4 As System.Xml.XmlElement In el3

                                            If el4.Name.ToUpper = "POZYCJA".ToUpper Then

                                                ' A fresh line per POZYCJA; fields that are absent
                                                ' from the XML keep the InvoiceLine defaults.
                                                Dim NowaPozycja As New InvoiceLine()

                                                For Each el5 As System.Xml.XmlElement In el4
                                                    Select Case el5.Name.ToUpper

                                                        Case "ILOSC".ToUpper : NowaPozycja.Ilosc = CType(el5.InnerText.Trim.Replace(".", ","), Double)
                                                        ' The raw unit text is handed to the mapping routine
                                                        ' together with DefaultUnit and the mapping string,
                                                        ' which decides the stored unit.
                                                        Case "JM".ToUpper : NowaPozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(el5.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR")

                                                        Case "TOWAR".ToUpper
                                                            For Each el6 As System.Xml.XmlElement In el5
                                                                Select Case el6.Name.ToUpper
                                                                    Case "KOD".ToUpper : NowaPozycja.KodTowaru = el6.InnerText.Trim
                                                                    Case "NAZWA".ToUpper : NowaPozycja.Nazwa = el6.InnerText.Trim
                                                                    Case "EAN".ToUpper : NowaPozycja.EAN = el6.InnerText.Trim
                                                                End Select
                                                            Next

                                                        Case "STAWKA_VAT".ToUpper
                                                            For Each el6 As System.Xml.XmlElement In el5
                                                                Select Case el6.Name.ToUpper
                                                                    Case "STAWKA".ToUpper
                                                                        ' Converting to Double and back to String normalises
                                                                        ' the rate: "23.00" becomes "23,00", then 23, then
                                                                        ' "23". The flag on the next line is derived from
                                                                        ' this normalised text.
                                                                        NowaPozycja.StawkaVAT = CStr(CType(el6.InnerText.Trim.Replace(".", ","), Double))
                                                                        NowaPozycja.FlagaVAT = Sprawdz_Flage_VAT(NowaPozycja.StawkaVAT)
                                                                End Select
                                                            Next

                                                        Case "CENY".ToUpper
                                                            For Each el6 As System.Xml.XmlElement In el5
                                                                Select Case el6.Name.ToUpper
                                                                    ' Both price elements write to Cena, so whichever
                                                                    ' appears later inside CENY wins. If PO_RABACIE_PLN
                                                                    ' is 10.00 and POCZATKOWA_WAL_CENNIKA comes after it
                                                                    ' with 12.00, Cena ends as 12.
                                                                    Case "PO_RABACIE_PLN".ToUpper, "POCZATKOWA_WAL_CENNIKA".ToUpper
                                                                        NowaPozycja.Cena = CType(el6.InnerText.Trim.Replace(".", ","), Double)
                                                                End Select
                                                            Next

                                                    End Select
                                                Next

                                                ' Every POZYCJA is added, even one whose children
                                                ' were all unknown.
                                                JK_Dokument.DodajPozycje(NowaPozycja)
                                                Czy_Choc_Jedna = True
                                            End If

                                        Next

                                    End If

                                Next

                                ' The same JK_Dokument reference is added for each DOKUMENT
                                ' element, so several DOKUMENT elements share one header, which
                                ' later ones overwrite, and one growing list of lines.
                                JK_Dokumenty.Add(JK_Dokument)

                            End If

                        Next

                    End If

                Next

                ' The button text shows the document symbol read from the registry and the count
                ' of lines now held in JK_Dokument.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' IIf returns Object, hence the CType. Outside test mode success is True even when
                ' no line was read.
                Return CType(IIf(Czy_Test, Czy_Choc_Jedna, True), Boolean)

            Catch ex As Exception
                ' The progress display is hidden before reporting, so it does not stay visible
                ' after the failure.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Error2, JK_Funkcje_Graficzne._Ikona.Error2, "Błąd dekodowania danych pliku XML", ex.Message)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim
                End If
                ' Clearing the shared document tells later steps that nothing usable was parsed.
                JK_Dokument = Nothing
                Return False
            End Try

        Catch ex As Exception
            ' Reached mainly when LoadXml rejects malformed input, before any field has been
            ' assigned.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Error2, JK_Funkcje_Graficzne._Ikona.Error2, "Błąd struktury XML", "Błąd struktury XML " & ex.Message)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try

    End Function

#End Region

End Module
