' Turns spreadsheet exports into invoice documents: each function reads named worksheets into
' DataTables, builds _Dokument objects holding InvoiceLine positions, and appends them to the
' shared JK_Dokumenty list. The shared JK_Dokument is used as the document currently being filled.
' Beck_Heun_xls reads one sheet in which header fields repeat on every row, and splits documents
' and lines by changes in key columns. TEKNOMET_Sprzedaz_xls reads a header sheet and a line sheet
' and joins them by document number. On success both enable the form's save and compare buttons;
' on failure both hide the progress indicator, show a message unless in test mode, clear
' JK_Dokument and return False.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Partial Public Module JK_Module_XML2OPT_PZ

    ''' <summary>
    ''' Makes a single pass over the rows, keeping one open document and one open line and flushing
    ''' them into JK_Dokument and JK_Dokumenty when a key changes or the rows run out. Documents are
    ''' appended to JK_Dokumenty, which is not emptied here. Czy_Test suppresses the message boxes
    ''' and changes what a successful return means.
    ''' </summary>
    Public Function Beck_Heun_xls(ByVal _FileName As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        Beck_Heun_xls = False
        Dim _Powrot As Boolean = False
        Try


            Dim _Dane As DataTable
            _Dane = New DataTable

            ' The demo-licence flag chooses between 5 and -1 for this argument of the sheet
            ' reader; every other argument is fixed.
            _Dane = JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(_FileName, "Verkaufsauftragszeilen", JK_CRC32_Module._Encoding_Enum.Domyslne, True, 3, False, IIf(Module_JK_Licencja._Czy_Wersja_Demo, 5, -1), "", "")
            ' More than one row is required because the loop below starts at index 1, so row 0 is
            ' never read.
            If _Dane.Rows.Count > 1 Then
                Try
                    Dim _Belegnr As String = ""
                    Dim Czy_jest_naglowek As Boolean = False
                    Dim _Nr As String = ""
                    Dim Czy_jest_pozycja As Boolean = False


                    Dim _Opis As String = ""
                    Dim _pozycja As New InvoiceLine
                    Dim _Wiersz As DataRow
                    Dim Czy_jest_dokument As Boolean = False
                    Dim Czy_jest_pozycja_doc As Boolean = False
                    For i As Integer = 1 To _Dane.Rows.Count - 1
                        _Wiersz = _Dane.Rows(i)

                        ' A non-blank Belegnr that differs from the stored one closes the current
                        ' document and opens a new one. Rows with a blank Belegnr stay in the
                        ' current document.
                        If _Wiersz.Item("Belegnr#").ToString.Trim <> "" AndAlso _Belegnr.Trim <> _Wiersz.Item("Belegnr#") Then
                            If Czy_jest_pozycja_doc = True Then
                                _pozycja.Opis = _Opis
                                JK_Dokument.DodajPozycje(_pozycja)
                            End If
                            If Czy_jest_dokument = True Then
                                JK_Dokumenty.Add(JK_Dokument)
                                Czy_jest_dokument = False
                                Czy_jest_pozycja_doc = False
                            End If

                            JK_Dokument = New _Dokument
                            Czy_jest_dokument = True
                            _Belegnr = _Wiersz.Item("Belegnr#")
                            ' The issue date is the time of import, not a value from the file;
                            ' only the sale date comes from the sheet.
                            JK_Dokument.Naglowek.DataWystawienia = Now
                            JK_Dokument.Naglowek.DataSprzedazy = _Wiersz.Item("Warenausg#-Datum")
                            JK_Dokument.Naglowek.NumerObcy = _Wiersz.Item("Belegnr#")
                            JK_Dokument.Naglowek.Waluta = _Wiersz.Item("Währungscode")
                            JK_Dokument.Naglowek.Podmiot.Akronim = _Wiersz.Item("Verk# an Deb#-Nr#")
                        End If


                        ' A row with a non-blank Nr starts a new line when its Nr differs from the
                        ' previous one or its Belegnr differs from the current document; a row
                        ' with a blank Nr never does. A row repeating the previous Nr within the
                        ' same document starts no new line and adds nothing, so only the first row
                        ' of such a run supplies quantity and price.
                        If _Wiersz.Item("Nr#").ToString.Trim <> "" AndAlso (_Nr.Trim <> _Wiersz.Item("Nr#") Or _Belegnr.Trim <> _Wiersz.Item("Belegnr#")) Then
                            If Czy_jest_pozycja_doc = True Then
                                _pozycja.Opis = _Opis
                                JK_Dokument.DodajPozycje(_pozycja)
                            End If

                            _pozycja = New InvoiceLine
                            Czy_jest_pozycja_doc = True
                            _Nr = _Wiersz.Item("Nr#")
                            _Opis = "KPos.:" & _Wiersz.Item("KPos#").ToString.Trim & vbNewLine
                            _pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(_Wiersz.Item("Einheit").ToString.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                            ' Dots are replaced by commas before CDbl, which parses with the
                            ' current culture, so this conversion expects a comma decimal
                            ' separator: "12.5" becomes "12,5" and then 12.5. A blank cell makes
                            ' CDbl throw, and the inner Catch handles it.
                            _pozycja.Ilosc = CDbl(_Wiersz.Item("Menge").ToString.Trim.Replace(".", ","))
                            _pozycja.Cena = CDbl(_Wiersz.Item("VK-Preis inkl# Rabatt und TZ").ToString.Trim.Replace(".", ","))
                            _pozycja.Nazwa = _Wiersz.Item("Beschreibung").ToString.Trim
                            _pozycja.KodTowaru = _Wiersz.Item("Nr#").ToString.Trim

                            Dim Stawka_VAT As Double = -1
                            ' The VAT rate comes from gross divided by net, rounded to two
                            ' decimals, so it has whole-percent resolution. For example, 123 / 100
                            ' = 1.23, minus 1, times 100 gives about 23. If either amount is zero
                            ' the rate stays -1.
                            If CDbl(_Wiersz.Item("Betrag inkl# MwSt#").ToString.Trim.Replace(".", ",")) <> 0 AndAlso _
                                CDbl(_Wiersz.Item("Betrag").ToString.Trim.Replace(".", ",")) <> 0 Then
                                Stawka_VAT = Math.Round(CDbl(_Wiersz.Item("Betrag inkl# MwSt#").ToString.Trim.Replace(".", ",")) / CDbl(_Wiersz.Item("Betrag").ToString.Trim.Replace(".", ",")), 2, MidpointRounding.AwayFromZero) - 1
                                Stawka_VAT = Stawka_VAT * 100
                            End If

                            ' A zero unit price gives the line a Wartosc of 0.01; a non-zero price
                            ' leaves Wartosc unset here.
                            If _pozycja.Cena = 0 Then _pozycja.Wartosc = 0.01
                            _pozycja.StawkaVAT = Stawka_VAT
                            _pozycja.FlagaVAT = Sprawdz_Flage_VAT(_pozycja.StawkaVAT)
                            ' Only flag 2 keeps the computed rate; every other flag forces the
                            ' rate to 0.
                            If _pozycja.FlagaVAT <> 2 Then _pozycja.StawkaVAT = 0
                        End If

                        ' A row with a blank Nr carries only text. Its Beschreibung goes into the
                        ' open line's description, and it is never turned into a line of its own.
                        If _Wiersz.Item("Nr#").ToString.Trim = "" Then
                            _Opis = _Opis & _Wiersz.Item("Beschreibung").ToString.Trim & vbNewLine
                        End If
                    Next
                    ' After the loop, the last open line and document are still pending and have
                    ' to be flushed here.
                    If Czy_jest_pozycja_doc = True Then
                        _pozycja.Opis = _Opis
                        JK_Dokument.DodajPozycje(_pozycja)

                    End If
                    If Czy_jest_dokument = True Then
                        JK_Dokumenty.Add(JK_Dokument)

                    End If

                    ' The count shown is the number of documents in JK_Dokumenty, including any
                    ' documents that were already in the list before this call.
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokumenty.Count
                    Form1.Button_Zapisz.Refresh()
                    Form1.Button_Zapisz.Enabled = True
                    Form1.Button_Porownaj_z_ZD.Enabled = True
                    Form1.Button_ZapiszDokumeny.Enabled = True


                    ' In test mode the result tells whether at least one document was read.
                    _Powrot = JK_Dokumenty.Count > 0
                    ' Outside test mode, success returns True even when no document was read.
                    Return IIf(Czy_Test, _Powrot, True)
                Catch ex As Exception
                    ' Any error while decoding rows ends the import. Documents already added to
                    ' JK_Dokumenty before the error stay in the list.
                    JK_Progres_Ukryj(JK_Progres)
                    If Czy_Test = False Then
                        JK_Komunikat(_Tlo.Standard, _Ikona.Wykrzyknik_1_2, "Błąd dekodowania danych pliku XLS", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                        Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                    End If

                    ' Clearing JK_Dokument drops the partly built document; JK_Dokumenty is left
                    ' as it is.
                    JK_Dokument = Nothing

                    Return False
                End Try
            Else
                ' Reached when the sheet has at most one row, which leaves no data rows after the
                ' skipped row 0.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Standard, _Ikona.Wykrzyknik_1_2, "Błąd dekodowania danych pliku XLS", "Błąd dekodowania danych pliku XLS", "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If

                JK_Dokument = Nothing

                Return False
            End If

        Catch ex As Exception
            ' The outer handler catches failures in reading the sheet itself, such as a missing
            ' sheet, and reports them as a structure error.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Standard, _Ikona.Wykrzyknik_1_2, "Błąd struktury XLS", "Błąd struktury XLS " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            JK_Dokument = Nothing

            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds one document per row of the header sheet. Its lines come from the line sheet, matched
    ''' on the document number. Documents are appended to JK_Dokumenty, which is not emptied here.
    ''' </summary>
    Public Function TEKNOMET_Sprzedaz_xls(ByVal _FileName As String, Optional ByVal Czy_Test As Boolean = False) As Boolean
        TEKNOMET_Sprzedaz_xls = False
        Dim _Powrot As Boolean = False

        Try
            Dim _Dane As DataTable
            _Dane = New DataTable

            ' Only the header read takes the demo-dependent argument, so in demo mode the limit
            ' affects documents, not lines.
            _Dane = JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(_FileName, "Nagłówek faktury sprzedaży", JK_CRC32_Module._Encoding_Enum.Domyslne, True, 3, False, IIf(Module_JK_Licencja._Czy_Wersja_Demo, 5, -1), "", "")


            Dim _Dane_pozycja As DataTable
            _Dane_pozycja = New DataTable

            ' The line sheet is read in full every time. A failure here is handled by the outer
            ' Catch as a structure error.
            _Dane_pozycja = JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(_FileName, "Wiersz faktury sprzedaży", JK_CRC32_Module._Encoding_Enum.Domyslne, True, 3, False, -1, "", "")

            Dim _Dane_pozycja_wiersz As DataTable
            _Dane_pozycja_wiersz = New DataTable

            ' The loop starts at index 0, so a single header row is already enough to proceed.
            If _Dane.Rows.Count >= 1 Then
                Try
                    Dim Czy_jest_liczba As Boolean = False
                    Dim _pozycja As New InvoiceLine

                    Dim _Wiersz As DataRow
                    Dim _Wiersz_sp As DataRow
                    For i As Integer = 0 To _Dane.Rows.Count - 1
                        _Wiersz = _Dane.Rows(i)

                        JK_Dokument = New _Dokument

                        ' JK_Data_Parse results are read through Value; a value that cannot be
                        ' parsed ends the import through the Catch.
                        JK_Dokument.Naglowek.DataWystawienia = JK_Data_Parse(_Wiersz.Item("Data dokumentu"), "").Value
                        JK_Dokument.Naglowek.DataSprzedazy = JK_Data_Parse(_Wiersz.Item("Data sprzedaży"), "").Value

                        JK_Dokument.Naglowek.NumerObcy = _Wiersz.Item("Nr")
                        ' The symbol is the text before the first slash in the document number:
                        ' "FS/12/2020" gives "FS", and a number with no slash gives the whole
                        ' number.
                        JK_Dokument.Naglowek.DDf_Symbol = JK_Dokument.Naglowek.NumerObcy.Split("/")(0)
                        JK_Dokument.Naglowek.RodzajDokumentu = 302000
                        JK_Dokument.Naglowek.TypDokumentu = 302

                        JK_Dokument.Naglowek.Waluta = _Wiersz.Item("Kod waluty")


                        ' The payment due date is optional; a DBNull or blank cell leaves Termin
                        ' unset instead of failing the parse.
                        If IsDBNull(_Wiersz.Item("Termin płatności")) = False AndAlso _Wiersz.Item("Termin płatności").ToString.Trim <> "" Then
                            JK_Dokument.Naglowek.Termin = JK_Data_Parse(_Wiersz.Item("Termin płatności"), "").Value
                        End If

                        JK_Dokument.Naglowek.FormaPlat = _Wiersz.Item("Kod warunków płatności")

                        JK_Dokument.Naglowek.Podmiot.Akronim = _Wiersz.Item("Nr nabywcy (sprzedaż)")
                        ' Both name parts are joined with a space, so a blank second part leaves a
                        ' trailing space.
                        JK_Dokument.Naglowek.Podmiot.Nazwa = _Wiersz.Item("Nazwa odbiorcy faktury") & " " & _Wiersz.Item("Nazwa 2 odbiorcy faktury")
                        JK_Dokument.Naglowek.Podmiot.Miasto = _Wiersz.Item("Miasto odbiorcy faktury")
                        JK_Dokument.Naglowek.Podmiot.Adres = _Wiersz.Item("Adres odbiorcy faktury") & " " & _Wiersz.Item("Adres 2 odbiorcy faktury")
                        JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(_Wiersz.Item("Nip"))

                        JK_Dokument.Naglowek.Odbiorca.Akronim = _Wiersz.Item("Nr odbiorcy faktury")
                        JK_Dokument.Naglowek.Odbiorca.Nazwa = _Wiersz.Item("Nazwa odbiorcy faktury") & " " & _Wiersz.Item("Nazwa 2 odbiorcy dostawy")
                        JK_Dokument.Naglowek.Odbiorca.Miasto = _Wiersz.Item("Miasto odbiorcy dostawy")
                        JK_Dokument.Naglowek.Odbiorca.Adres = _Wiersz.Item("Adres dostawy") & " " & _Wiersz.Item("Adres 2 dostawy")
                        Dim Response As DataRow()
                        ' Single quotes are doubled so the number survives as a DataTable filter
                        ' literal: O'Neil becomes O''Neil.
                        Response = _Dane_pozycja.Select("[Nr dokumentu] = '" & JK_Dokument.Naglowek.NumerObcy.Replace("'", "''") & "' ")
                        ' A header with no matching line rows is never added to JK_Dokumenty.
                        If Response.Length > 0 Then
                            _Dane_pozycja_wiersz = Response.CopyToDataTable()

                            For kk As Integer = 0 To _Dane_pozycja_wiersz.Rows.Count - 1
                                _Wiersz_sp = _Dane_pozycja_wiersz.Rows(kk)
                                _pozycja = New InvoiceLine

                                _pozycja.JM = JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(_Wiersz_sp.Item("Jednostka miary").ToString.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                _pozycja.Ilosc = CDbl(_Wiersz_sp.Item("Ilość").ToString.Trim.Replace(".", ","))
                                _pozycja.Cena = CDbl(_Wiersz_sp.Item("Cena jednostkowa").ToString.Trim.Replace(".", ","))
                                _pozycja.Nazwa = _Wiersz_sp.Item("Opis").ToString.Trim
                                _pozycja.KodTowaru = _Wiersz_sp.Item("Nr").ToString.Trim


                                Dim Stawka_VAT As Double = -1

                                ' The VAT percentage is taken directly from the sheet. Math.Round
                                ' with no mode rounds halves to even, so 22.5 gives 22 and 23.5
                                ' gives 24. A negative value keeps -1, which the flag check then
                                ' handles.
                                If CDbl(_Wiersz_sp.Item("VAT (%)").ToString.Trim.Replace(".", ",")) >= 0 Then
                                    Stawka_VAT = Math.Round(CDbl(_Wiersz_sp.Item("VAT (%)").ToString.Trim.Replace(".", ",")))
                                End If
                                _pozycja.StawkaVAT = Stawka_VAT
                                _pozycja.FlagaVAT = Sprawdz_Flage_VAT(_pozycja.StawkaVAT)

                                If _pozycja.FlagaVAT <> 2 Then _pozycja.StawkaVAT = 0
                                JK_Dokument.DodajPozycje(_pozycja)

                            Next
                            JK_Dokumenty.Add(JK_Dokument)

                        End If
                        ' Lets the UI handle pending messages between header rows during a long
                        ' import.
                        My.Application.DoEvents()
                    Next


                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbNewLine & "liczba pozycji: " & JK_Dokumenty.Count
                    Form1.Button_Zapisz.Refresh()
                    Form1.Button_Zapisz.Enabled = True
                    Form1.Button_Porownaj_z_ZD.Enabled = True
                    Form1.Button_ZapiszDokumeny.Enabled = True

                    _Powrot = JK_Dokumenty.Count > 0
                    ' As in Beck_Heun_xls, outside test mode success returns True even when every
                    ' header lacked lines.
                    Return IIf(Czy_Test, _Powrot, True)

                Catch ex As Exception
                    JK_Progres_Ukryj(JK_Progres)
                    If Czy_Test = False Then
                        JK_Komunikat(_Tlo.Standard, _Ikona.Wykrzyknik_1_2, "Błąd dekodowania danych pliku XLS", ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                        Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                    End If

                    ' The document being built is discarded; documents already added to
                    ' JK_Dokumenty remain there.
                    JK_Dokument = Nothing

                    Return False
                End Try

            Else
                ' Reached when the header sheet has no rows at all.
                JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo.Standard, _Ikona.Wykrzyknik_1_2, "Błąd dekodowania danych pliku XLS", "Błąd dekodowania danych pliku XLS", "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                    Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
                End If

                JK_Dokument = Nothing

                Return False
            End If

        Catch ex As Exception
            ' Catches failures reading either sheet, including a missing line sheet, and reports
            ' them as a structure error.
            JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Standard, _Ikona.Wykrzyknik_1_2, "Błąd struktury XLS", "Błąd struktury XLS " & ex.Message, "", _Button_Ikona.OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            JK_Dokument = Nothing

            Return False
        End Try
    End Function
End Module
