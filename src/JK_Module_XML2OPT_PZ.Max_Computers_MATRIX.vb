' Two import routines fill the shared JK_Dokument from a supplier file and then append it to
' JK_Dokumenty. One reads an XML invoice and the other a text export split into named blocks; each
' sets the header, the seller or contractor, and the invoice lines. Both expect JK_Dokument to
' exist before the call, and both enable the Form1 save and compare buttons with a caption showing
' the line count. When a step inside their Try fails, they hide the JK_Progres progress and show
' an error unless Czy_Test is set. They then set JK_Dokument to Nothing and return False. In both,
' numbers are converted by swapping the dot for a comma, and units go through Oddaj_Mapowanie_JM
' with the same mapping arguments.
Imports JK_Bibliotekax_4
Imports ICDNBase
Imports ICDNTwrb1
Imports ICDNHlmn
Imports ADODB
Imports IOP_KASBOLib
Imports ICDNHeal

Partial Public Module JK_Module_XML2OPT_PZ

#Region "XML"
    ''' <summary>
    ''' Elements are matched by upper-cased name, so tag case does not matter, and unknown children
    ''' of invoice are ignored. Every child of invoice, Summary, Seller, Lines and Line must be an
    ''' element, because those For Each loops cast to XmlElement and a text or comment node there
    ''' throws into the inner Catch.
    ''' </summary>
    Public Function Max_Computers(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Czy_OK As Boolean = False
        Try
            Dim xdoc As New System.Xml.XmlDocument
            ' If LoadXml rejects the string, control skips the inner Try and reaches the outer
            ' Catch, which reports a structure error instead of a decoding error.
            xdoc.LoadXml(dok)
            Try
                ' Iterating the document also visits the declaration and other top-level nodes;
                ' only the root element passes the TypeOf test, and its children are searched for
                ' invoice.
                For Each o As Object In xdoc
                    If TypeOf o Is System.Xml.XmlElement Then
                        For Each xe As System.Xml.XmlElement In o
                            If xe.Name.ToUpper = "invoice".ToUpper Then
                                For Each tmp As System.Xml.XmlElement In xe
                                    Select Case tmp.Name.ToUpper
                                        Case "Summary".ToUpper
                                            For Each tmp2 As System.Xml.XmlElement In tmp
                                                Select Case tmp2.Name.ToUpper
                                                    Case "netValue".ToUpper
                                                        ' CDbl reads with the current culture, so the dot is
                                                        ' swapped for a comma first: where the comma is the
                                                        ' decimal separator, "1234.50" becomes "1234,50" and
                                                        ' parses to 1234.5. Summary totals are taken as
                                                        ' given, not recomputed from the lines.
                                                        JK_Dokument.Naglowek.RazemNetto = CDbl(tmp2.InnerText.Trim.Replace(".", ","))
                                                    Case "vatValue".ToUpper
                                                        JK_Dokument.Naglowek.RazemVAT = CDbl(tmp2.InnerText.Trim.Replace(".", ","))
                                                    Case "grossValue".ToUpper
                                                        JK_Dokument.Naglowek.RazemBrutto = CDbl(tmp2.InnerText.Trim.Replace(".", ","))
                                                End Select
                                            Next
                                        Case "documentDate".ToUpper
                                            ' CDate also uses the current culture; an unparsable
                                            ' date throws into the inner Catch.
                                            JK_Dokument.Naglowek.DataWystawienia = CDate(tmp.InnerText.Trim)
                                        Case "SalesDate".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = CDate(tmp.InnerText.Trim)
                                        Case "number".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = tmp.InnerText.Trim
                                        Case "DueDate".ToUpper
                                            JK_Dokument.Naglowek.Termin = CDate(tmp.InnerText.Trim)
                                        Case "PaymentType".ToUpper
                                            JK_Dokument.Naglowek.FormaPlat = tmp.InnerText.Trim
                                        Case "Seller".ToUpper
                                            For Each tmp2 As System.Xml.XmlElement In tmp
                                                Select Case tmp2.Name.ToUpper
                                                    Case "Name".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Nazwa = tmp2.InnerText.Trim
                                                    Case "Address".ToUpper
                                                        JK_Dokument.Naglowek.Podmiot.Adres = tmp2.InnerText.Trim
                                                    Case "VatId".ToUpper
                                                        ' Spaces and dashes are stripped before Ustaw_NIP,
                                                        ' so "PL 123-45-67" arrives as "PL1234567".
                                                        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(tmp2.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                    Case Else
                                                        oo()
                                                End Select
                                            Next
                                        Case "Lines".ToUpper
                                            For Each tmp2 As System.Xml.XmlElement In tmp
                                                If tmp2.Name.ToUpper = "Line".ToUpper Then
                                                    ' Each Line element gets its own InvoiceLine; fields
                                                    ' whose tags are absent keep their defaults.
                                                    Dim kosz As New InvoiceLine
                                                    For Each tmp3 As System.Xml.XmlElement In tmp2
                                                        Select Case tmp3.Name.ToUpper
                                                            Case "code".ToUpper
                                                                kosz.KodTowaru = tmp3.InnerText.Trim
                                                            Case "Name".ToUpper
                                                                kosz.Nazwa = tmp3.InnerText.Trim
                                                            Case "quantity".ToUpper
                                                                kosz.Ilosc = CDbl(tmp3.InnerText.Trim.Replace(".", ","))
                                                            Case "UnitOfMeasure".ToUpper
                                                                ' The mapping label and default string here match
                                                                ' the text import, so both formats yield the same
                                                                ' units.
                                                                kosz.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(tmp3.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                            Case "netPrice".ToUpper
                                                                kosz.Cena = CDbl(tmp3.InnerText.Trim.Replace(".", ","))
                                                            Case "VatRate".ToUpper
                                                                ' Only the percent sign is removed, so "23%" gives
                                                                ' 23, and FlagaVAT is derived from that rate.
                                                                kosz.StawkaVAT = CDbl(tmp3.InnerText.Trim.Replace("%", ""))
                                                                kosz.FlagaVAT = Sprawdz_Flage_VAT(kosz.StawkaVAT)
                                                        End Select
                                                    Next
                                                    JK_Dokument.DodajPozycje(kosz)
                                                    ' Czy_OK is set once any Line has been added; it
                                                    ' only affects the return value in test mode.
                                                    Czy_OK = True
                                                End If

                                            Next
                                    End Select
                                Next
                            End If
                        Next
                        ' Runs once for the root element, so the document is added even if no
                        ' invoice element or line was found.
                        JK_Dokumenty.Add(JK_Dokument)
                    End If
                Next
                ' The caption joins the document symbol from the registry with the line count,
                ' e.g. two Line elements give "liczba pozycji: 2".
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & CStr(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False)).Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()

                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True
                ' In test mode the result says whether any line was parsed; otherwise reaching
                ' here returns True.
                Return IIf(Czy_Test, Czy_OK, True)

            Catch ex As Exception
                ' Bad numbers, dates or node casts end here. JK_Dokument becomes Nothing, so a new
                ' one must be set up before the next import.
                module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Not Czy_Test Then
                    JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd dekodowania danych pliku XML", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & CStr(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False)).Trim
                End If
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & CStr(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False)).Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try

    End Function

#End Region

#Region "TXT"
    ''' <summary>
    ''' Reads three regions of the text: lines after "Kontrahent{" up to the first "}", lines after
    ''' "Dokument{" up to "Pozycja dokumentu{", and everything from there on as position blocks.
    ''' Fields are taken by fixed line index, and the value is the text after the first "=".
    ''' </summary>
    Public Function MATRIX_PL_SA_HANDEL_2001_HANDEL_v3_22(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Czy_OK As Boolean = False
        ' InStr and Mid are 1-based, so adding the marker length plus its line break starts the
        ' slice at the first field line: a marker at position 1 with a 13-character prefix gives
        ' Mid(dok, 14).
        Dim tmp As String = Mid(dok, InStr(dok, "Kontrahent{") + ("Kontrahent{" & vbCrLf).Length)
        tmp = Mid(tmp, 1, InStr(tmp, "}") - 1)
        Dim tab_parametry() As String = tmp.Split(vbCrLf)
        tmp = Mid(dok, InStr(dok, "Dokument{") + ("Dokument{" & vbCrLf).Length)
        tmp = Mid(tmp, 1, InStr(tmp, "Pozycja dokumentu{") - 1)
        Dim tab_parametry_dok() As String = tmp.Split(vbCrLf)
        tmp = Mid(dok, InStr(dok, "Pozycja dokumentu{"))
        Dim tab_poz() As String = tmp.Split(vbCrLf)
        Try
            ' For "Nazwa=ABC" InStr finds "=" at 6, so Mid from 7 gives "ABC"; a line without "="
            ' yields InStr 0 and so the whole line. Contractor indices: 2 name, 3 city, 4 to 6
            ' joined as "a b / c" for the address, 7 postal code, 9 tax number.
            JK_Dokument.Naglowek.Podmiot.Nazwa = Mid(tab_parametry(2), InStr(tab_parametry(2), "=") + 1).Trim
            JK_Dokument.Naglowek.Podmiot.Adres = Mid(tab_parametry(4), InStr(tab_parametry(4), "=") + 1).Trim & " " & Mid(tab_parametry(5), InStr(tab_parametry(5), "=") + 1).Trim & " / " & Mid(tab_parametry(6), InStr(tab_parametry(6), "=") + 1).Trim
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = Mid(tab_parametry(7), InStr(tab_parametry(7), "=") + 1).Trim
            JK_Dokument.Naglowek.Podmiot.Miasto = Mid(tab_parametry(3), InStr(tab_parametry(3), "=") + 1).Trim
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(Mid(tab_parametry(9), InStr(tab_parametry(9), "=") + 1).Trim.Replace(" ", "").Replace("-", ""))
            ' Document block indices: 1 external number, 7 issue date, 8 sale date, 29 payment
            ' form; a shorter block throws an index error into the Catch.
            JK_Dokument.Naglowek.DataWystawienia = CDate(Mid(tab_parametry_dok(7), InStr(tab_parametry_dok(7), "=") + 1).Trim)
            JK_Dokument.Naglowek.DataSprzedazy = CDate(Mid(tab_parametry_dok(8), InStr(tab_parametry_dok(8), "=") + 1).Trim)
            JK_Dokument.Naglowek.NumerObcy = Mid(tab_parametry_dok(1), InStr(tab_parametry_dok(1), "=") + 1).Trim
            JK_Dokument.Naglowek.FormaPlat = Mid(tab_parametry_dok(29), InStr(tab_parametry_dok(29), "=") + 1).Trim
            ' Blanking the last split element keeps it from matching "}" in the loop, so a
            ' trailing brace cannot add the final line a second time.
            tab_poz(tab_poz.Length - 1) = ""
            Dim Kosz As New InvoiceLine
            ' Licznik counts lines within the current position block, with the "Pozycja
            ' dokumentu{" line itself as 1.
            Dim Licznik = 1
            For Each tmp In tab_poz
                If tmp.Trim = "Pozycja dokumentu{" Then
                    Kosz = Nothing
                    Licznik = 1
                End If
                ' Block lines: 2 code, 3 name, 4 unit, 6 quantity, 9 net price, 10 net value, 11
                ' VAT value, 15 VAT rate; other lines are skipped.
                Select Case Licznik
                    Case 2
                        Kosz.KodTowaru = Mid(tmp.Trim, InStr(tmp.Trim, "=") + 1).Trim
                    Case 3
                        Kosz.Nazwa = Mid(tmp.Trim, InStr(tmp.Trim, "=") + 1).Trim
                    Case 4
                        Kosz.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(Mid(tmp.Trim, InStr(tmp.Trim, "=") + 1).Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                    Case 6
                        Kosz.Ilosc = CDbl(Mid(tmp.Trim, InStr(tmp.Trim, "=") + 1).Trim.Replace(".", ","))
                    Case 9
                        Kosz.Cena = CDbl(Mid(tmp.Trim, InStr(tmp.Trim, "=") + 1).Trim.Replace(".", ","))
                    Case 10
                        ' Header totals are summed over the positions rather than read from a
                        ' summary. For example, net 100 and 50 with VAT 23 and 11.5 give net 150,
                        ' VAT 34.5 and gross 184.5. Gross is recomputed after each VAT line, and
                        ' the sums start from whatever values JK_Dokument already holds.
                        JK_Dokument.Naglowek.RazemNetto += CDbl(Mid(tmp.Trim, InStr(tmp.Trim, "=") + 1).Trim.Replace(".", ","))
                    Case 11
                        JK_Dokument.Naglowek.RazemVAT += CDbl(Mid(tmp.Trim, InStr(tmp.Trim, "=") + 1).Trim.Replace(".", ","))
                        JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemNetto + JK_Dokument.Naglowek.RazemVAT
                    Case 15
                        Kosz.StawkaVAT = CDbl(Mid(tmp.Trim, InStr(tmp.Trim, "=") + 1).Trim.Replace("%", ""))
                        Kosz.FlagaVAT = Sprawdz_Flage_VAT(Kosz.StawkaVAT)
                End Select
                Licznik += 1
                ' The counter has already advanced; a closing brace adds the filled line and marks
                ' success.
                If tmp.Trim = "}" Then
                    JK_Dokument.DodajPozycje(Kosz)
                    Czy_OK = True
                End If
            Next
            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & CStr(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False)).Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
            Form1.Button_Zapisz.Refresh()
            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True
            ' Here the document joins JK_Dokumenty only after every position parsed without error.
            JK_Dokumenty.Add(JK_Dokument)
            Return IIf(Czy_Test, Czy_OK, True)
        Catch ex As Exception
            ' Any failure inside the Try clears JK_Dokument and returns False; the message appears
            ' only outside test mode.
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Not Czy_Test Then
                JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Czerwone, JK_Funkcje_Graficzne._Ikona.Blad, "Błąd struktury pliku", ex.Message, "", JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & CStr(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False)).Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try

    End Function

#End Region
End Module
