' Parses an XML invoice text into the shared JK_Dokument object: header fields fill its Naglowek,
' each POZYCJA element becomes an InvoiceLine added through DodajPozycje, and the finished
' document is appended to JK_Dokumenty. It then relabels and enables the import buttons on Form1.
' In test mode no message box is shown and the result tells whether any line was found. On any
' failure it hides the progress indicator, sets JK_Dokument to Nothing and returns False.
' JK_Dokument must already hold an object, since its fields are written directly.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.JK_Rejestry


Partial Module JK_Module_XML2OPT_PZ

#Region "Funkcje dla danych XML"
    Public Function ZIAJA_XML(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Dim Czy_Sa_Pozycje As Boolean = False
        Try
            Dim doc = New Xml.XmlDocument()
            ' Without a resolver the parser does not fetch external DTDs or entities named in the
            ' text.
            doc.XmlResolver = Nothing
            doc.LoadXml(dok)

            ' The inner Try separates data errors (bad numbers, dates, unexpected nodes) from
            ' parse errors, which reach the outer Catch with a different message.
            Try
                ' Only top-level elements named DOKUMENT, compared case-insensitively, are read;
                ' the XML declaration and comments fail the TypeOf test and are skipped.
                For Each p In doc
                    If TypeOf (p) Is Xml.XmlElement Then
                        If p.Name.ToUpper = "DOKUMENT".ToUpper Then
                            ' Children are cast to XmlElement, so a comment or text node directly
                            ' inside DOKUMENT throws and ends in the inner Catch.
                            For Each w As Xml.XmlElement In p
                                If w.Name.ToUpper = "NAGLOWEK".ToUpper Then
                                    For Each i As Xml.XmlElement In w
                                        Select Case i.Name.ToUpper
                                            Case "DATA_DOKUMENTU".ToUpper
                                                ' Both issue and sale date take the same value;
                                                ' CDate parses it with the current culture.
                                                JK_Dokument.Naglowek.DataWystawienia = CDate(i.InnerText.Trim)
                                                JK_Dokument.Naglowek.DataSprzedazy = CDate(i.InnerText.Trim)
                                            Case "NR_DOKUMENTU".ToUpper
                                                JK_Dokument.Naglowek.NumerObcy = i.InnerText.Trim
                                            Case "KOD_DOSTAWCY".ToUpper
                                                JK_Dokument.Naglowek.Podmiot.Nazwa = i.InnerText.Trim
                                            Case "NIP_DOSTAWCY".ToUpper
                                                JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(i.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                            Case "WART_NET".ToUpper
                                                ' The dot becomes a comma so CDbl reads it under a
                                                ' comma-decimal culture, e.g. "1234.50" becomes
                                                ' "1234,50" and then 1234.5.
                                                JK_Dokument.Naglowek.RazemNetto = CDbl(i.InnerText.Trim.Replace(".", ","))
                                        End Select
                                    Next
                                End If
                                If w.Name.ToUpper = "POZYCJE".ToUpper Then
                                    For Each i As Xml.XmlElement In w
                                        If i.Name.ToUpper = "POZYCJA".ToUpper Then
                                            ' A fresh line per POZYCJA; fields missing from the
                                            ' XML keep their default values and unknown elements
                                            ' are ignored.
                                            Dim POZ As New InvoiceLine
                                            For Each q As Xml.XmlElement In i
                                                Select Case q.Name.ToUpper
                                                    Case "ILOSC".ToUpper
                                                        POZ.Ilosc = CDbl(q.InnerText.Trim.Replace(".", ","))
                                                    Case "NAZWA".ToUpper
                                                        POZ.Nazwa = q.InnerText.Trim
                                                    Case "KOD_KRESKOWY".ToUpper
                                                        POZ.EAN = q.InnerText.Trim
                                                    Case "PROC_VAT".ToUpper
                                                        ' The rate passes through CDbl to normalise it, e.g.
                                                        ' "23.00" becomes 23 and then "23", and the VAT flag
                                                        ' is derived from that normalised text.
                                                        POZ.StawkaVAT = CStr(CDbl(q.InnerText.Trim.Replace(".", ",")))
                                                        POZ.FlagaVAT = Sprawdz_Flage_VAT(POZ.StawkaVAT)
                                                    Case "CENA_NET".ToUpper
                                                        POZ.Cena = CDbl(q.InnerText.Trim.Replace(".", ","))
                                                End Select
                                            Next
                                            JK_Dokument.DodajPozycje(POZ)
                                            Czy_Sa_Pozycje = True
                                        End If
                                    Next
                                End If
                            Next
                            ' Runs once for each DOKUMENT element and adds the same JK_Dokument
                            ' reference each time.
                            JK_Dokumenty.Add(JK_Dokument)
                        End If
                    End If
                Next

                ' The label shows the document symbol read from the registry and how many lines
                ' were added.
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokument.Pozycje.Length
                Form1.Button_Zapisz.Refresh()
                Form1.Button_Zapisz.Enabled = True
                Form1.Button_Porownaj_z_ZD.Enabled = True
                Form1.Button_ZapiszDokumeny.Enabled = True

                ' Outside test mode the result is True even when no POZYCJA was found.
                Return IIf(Czy_Test, Czy_Sa_Pozycje, True)
            Catch ex As Exception
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Tlo_Tęcza, _Ikona.Error_Ciemny, "Błąd dekodowania danych pliku XML", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If
                ' Clearing the document keeps a partly filled one from being saved later.
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            ' Reached mainly when LoadXml rejects malformed text.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Tlo_Tęcza, _Ikona.Error_Ciemny, "Błąd struktury XML", "Błąd struktury XML " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try
    End Function

#End Region

End Module
