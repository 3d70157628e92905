' Reads an invoice XML string into the module-level JK_Dokument and adds that document to
' JK_Dokumenty. It then enables the import and compare buttons on Form1. The walk goes from the
' root element to each DOKUMENT, then to NAGLOWEK and POZYCJE. NAGLOWEK supplies the dates, the
' number, the totals under KWOTY and the seller under SPRZEDAWCA. Each POZYCJA under POZYCJE
' becomes one InvoiceLine. The function writes into JK_Dokument but never creates it, so the
' caller must set it first; on failure the function sets it to Nothing.
Imports JK_Bibliotekax_4
Imports System
Imports System.Drawing.Imaging
Imports ADODB

Partial Public Module JK_Module_XML2OPT_PZ


    ''' <summary>
    ''' Both Catch blocks return False. On success the result depends on Czy_Test. With Czy_Test
    ''' set, it returns True only if at least one POZYCJA was read. Otherwise it returns True even
    ''' when the XML held no lines.
    ''' </summary>
    Public Function Optima(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        ' Becomes True only after a POZYCJA has been added, so in test mode it is the "at least
        ' one line was imported" signal.
        Dim Czy_OK As Boolean = False
        Try
            ' The outer Catch takes malformed XML thrown by LoadXml, titled "Błąd struktury XML".
            ' The inner Catch takes conversion or content errors that happen while fields are
            ' read.
            Dim xdok = New Xml.XmlDocument()
            xdok.LoadXml(dok)

            Try
                ' Enumerating an XmlDocument yields every top-level node, including any
                ' declaration or comments, so the TypeOf test keeps only the root element.
                For Each element1 As Object In xdok
                    If TypeOf element1 Is Xml.XmlElement Then

                        ' Each child here, and at every deeper loop, is cast to XmlElement, so a
                        ' comment or text node at these levels raises a cast error that the inner
                        ' Catch reports.
                        For Each element2 As Xml.XmlElement In element1
                            ' Both sides are upper-cased, so tag matching ignores case: "Dokument"
                            ' and "DOKUMENT" both match.
                            If element2.Name.ToUpper() = "DOKUMENT".ToUpper Then
                                For Each element3 As Xml.XmlElement In element2
                                    If element3.Name.ToUpper() = "NAGLOWEK".ToUpper Then
                                        For Each element4 As Xml.XmlElement In element3
                                            Select Case element4.Name.ToUpper

                                                Case "DATA_WYSTAWIENIA".ToUpper
                                                    ' CDate parses with the current culture, so the date
                                                    ' text must be in a form that culture accepts.
                                                    JK_Dokument.Naglowek.DataWystawienia = CDate(element4.InnerText.Trim)

                                                Case "DATA_DOKUMENTU".ToUpper
                                                    JK_Dokument.Naglowek.DataSprzedazy = CDate(element4.InnerText.Trim)

                                                Case "NUMER_PELNY".ToUpper
                                                    JK_Dokument.Naglowek.NumerObcy = element4.InnerText.Trim

                                            End Select

                                            ' This check runs after the Select above and apart
                                            ' from it, because KWOTY and SPRZEDAWCA are containers
                                            ' whose children are read here rather than single
                                            ' values.
                                            If element4.Name.ToUpper() = "KWOTY".ToUpper Then
                                                For Each element5 As Xml.XmlElement In element4
                                                    Select Case element5.Name.ToUpper

                                                        Case "RAZEM_NETTO_WAL".ToUpper
                                                            ' The dot becomes a comma before CDbl, so with a
                                                            ' comma-decimal culture "1234.50" becomes "1234,50"
                                                            ' and parses as 1234.5.
                                                            JK_Dokument.Naglowek.RazemNetto = CDbl(element5.InnerText.Trim.Replace(".", ","))

                                                        Case "RAZEM_VAT".ToUpper
                                                            JK_Dokument.Naglowek.RazemVAT = CDbl(element5.InnerText.Trim.Replace(".", ","))

                                                        Case "RAZEM_BRUTTO".ToUpper
                                                            JK_Dokument.Naglowek.RazemBrutto = CDbl(element5.InnerText.Trim.Replace(".", ","))

                                                    End Select
                                                Next
                                            End If

                                            If element4.Name.ToUpper = "SPRZEDAWCA".ToUpper Then
                                                For Each element5 As Xml.XmlElement In element4
                                                    Select Case element5.Name.ToUpper

                                                        Case "NAZWA".ToUpper
                                                            JK_Dokument.Naglowek.Podmiot.Nazwa = element5.InnerText.Trim

                                                        ' The seller address is nested one level deeper, so
                                                        ' its ULICA, KOD_POCZTOWY and MIASTO children are
                                                        ' read in their own loop.
                                                        Case "ADRES".ToUpper
                                                            For Each element6 As Xml.XmlElement In element5
                                                                Select Case element6.Name.ToUpper

                                                                    Case "ULICA".ToUpper
                                                                        JK_Dokument.Naglowek.Podmiot.Adres = element6.InnerText.Trim
                                                                    Case "KOD_POCZTOWY".ToUpper
                                                                        JK_Dokument.Naglowek.Podmiot.KodPocztowy = element6.InnerText.Trim
                                                                    Case "MIASTO".ToUpper
                                                                        JK_Dokument.Naglowek.Podmiot.Miasto = element6.InnerText.Trim

                                                                    Case Else
                                                                        oo()

                                                                End Select
                                                            Next

                                                        Case "NIP".ToUpper
                                                            ' Spaces and hyphens are stripped before Ustaw_NIP,
                                                            ' so "123-456-78 90" is passed as "1234567890".
                                                            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(element5.InnerText.Trim.Replace(" ", "").Replace("-", ""))

                                                        Case Else
                                                            oo()
                                                    End Select
                                                Next
                                            End If
                                        Next
                                    End If

                                    ' This runs for each child of DOKUMENT, independently of the
                                    ' NAGLOWEK branch, so header and line sections may appear in
                                    ' either order.
                                    If element3.Name.ToUpper() = "POZYCJE".ToUpper Then
                                        For Each element4 As Xml.XmlElement In element3
                                            If element4.Name.ToUpper = "POZYCJA".ToUpper Then

                                                ' A new InvoiceLine for each POZYCJA keeps values
                                                ' from one line out of the next. A tag missing from
                                                ' this POZYCJA leaves that field at whatever
                                                ' InvoiceLine starts with.
                                                Dim Pozycja As New InvoiceLine

                                                For Each element5 As Xml.XmlElement In element4
                                                    Select Case element5.Name.ToUpper

                                                        Case "ILOSC".ToUpper
                                                            Pozycja.Ilosc = CDbl(element5.InnerText.Trim.Replace(".", ","))

                                                        Case "JM".ToUpper
                                                            ' The mapping literal pairs a source unit with a
                                                            ' target unit using ^ and separates the pairs with
                                                            ' #: PCE^SZT, L^LITR and L.^LITR.
                                                            Pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(element5.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)

                                                        Case "TOWAR".ToUpper
                                                            For Each element6 As Xml.XmlElement In element5
                                                                Select Case element6.Name.ToUpper

                                                                    Case "KOD".ToUpper
                                                                        Pozycja.KodTowaru = element6.InnerText.Trim

                                                                    Case "NAZWA".ToUpper
                                                                        Pozycja.Nazwa = element6.InnerText.Trim

                                                                    Case "EAN".ToUpper
                                                                        Pozycja.EAN = element6.InnerText.Trim

                                                                End Select
                                                            Next
                                                        Case "STAWKA_VAT".ToUpper
                                                            For Each element6 As Xml.XmlElement In element5
                                                                Select Case element6.Name.ToUpper

                                                                    Case "STAWKA".ToUpper
                                                                        ' The rate uses the same dot-to-comma conversion as
                                                                        ' the totals, so "23.00" is read as 23.
                                                                        Pozycja.StawkaVAT = CDbl(element6.InnerText.Trim.Replace(".", ","))
                                                                        ' FlagaVAT is derived right after StawkaVAT is set,
                                                                        ' so it always follows the rate of this same line.
                                                                        Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)

                                                                End Select
                                                            Next

                                                        Case "CENY".ToUpper
                                                            For Each element6 As Xml.XmlElement In element5
                                                                Select Case element6.Name.ToUpper

                                                                    ' Both price tags write to Cena, so the last one in
                                                                    ' document order wins. For example, PO_RABACIE_PLN
                                                                    ' 10.00 followed by POCZATKOWA_WAL_CENNIKA 12.00
                                                                    ' leaves Cena at 12.
                                                                    Case "PO_RABACIE_PLN".ToUpper, "POCZATKOWA_WAL_CENNIKA".ToUpper
                                                                        Pozycja.Cena = CDbl(element6.InnerText.Trim.Replace(".", ","))

                                                                End Select
                                                            Next

                                                    End Select
                                                Next
                                                ' The line is added only after all its children have
                                                ' been processed, so every field it received is
                                                ' already set when DodajPozycje runs.
                                                JK_Dokument.DodajPozycje(Pozycja)
                                                Czy_OK = True
                                            End If
                                        Next
                                    End If
                                Next
                                ' Runs once for each DOKUMENT element, after both its header and
                                ' its lines have been read into JK_Dokument.
                                JK_Dokumenty.Add(JK_Dokument)

                            End If
                        Next
                    End If
                Next

                ' The caption shows the symbol returned by Rejestr_Odczytaj and the count from
                ' Pozycje.Length, which counts every line held by JK_Dokument at this point.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim + Environment.NewLine + "liczba pozycji: " + CStr(JK_Dokument.Pozycje.Length)
                ' Refresh repaints the new caption at once rather than waiting for the next
                ' message-loop paint.
                Form1.Button_Zapisz.Refresh()
                ' The save and compare buttons are enabled only on this success path. Czy_Test
                ' does not prevent these UI changes.
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' IIf returns Object, which is converted back to Boolean for the function result.
                Return IIf(Czy_Test = True, Czy_OK, True)

            Catch ex As Exception
                ' The progress indicator is hidden only on failure. On success it is left for the
                ' caller to handle.
                JK_Progres_Ukryj(JK_Progres)
                ' In test mode the error dialog and the caption reset are skipped, so a failed
                ' test parse changes no UI text.
                If Czy_Test = False Then
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone_Szare, JK_Funkcje_Graficzne._Ikona.Blad,
                             "Błąd dekodowania danych pliku XML",
                             ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak,
                             True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    ' The caption is reset without the line count, because the count would
                    ' describe a document that is being discarded.
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' Clearing JK_Dokument discards the partly filled header and lines. Anything
                ' already added to JK_Dokumenty by an earlier DOKUMENT element is not removed
                ' here.
                JK_Dokument = Nothing
                Return False
            End Try

        Catch ex As Exception
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone_Szare, JK_Funkcje_Graficzne._Ikona.Blad,
                             "Błąd struktury XML",
                             "Błąd struktury XML " + ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak,
                             True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            ' On a structure error no field has been read, but JK_Dokument is cleared the same
            ' way, so the caller must recreate it before the next call.
            JK_Dokument = Nothing
            Return False
        End Try

    End Function

End Module
