' Reads a supplier document given as text, either an XML invoice or one of two semicolon-separated
' CSV layouts, into the shared JK_Dokument: header, supplier, item lines added through
' DodajPozycje, and net, VAT and gross totals. Each function writes into the existing JK_Dokument
' instead of creating one, and adds to totals with +=, so they build on whatever values it already
' holds. On success the document is appended to JK_Dokumenty, and Form1's import buttons show the
' item count and become enabled. An exception inside a function's Try hides the progress display,
' sets JK_Dokument to Nothing and returns False, with a message only outside test mode.
Option Explicit On
Imports JK_Bibliotekax_4
Partial Module JK_Module_XML2OPT_PZ


    ''' <summary>
    ''' Walks the XML tree by element names compared case-insensitively, since both sides are
    ''' upper-cased. Under the root, NAGLOWEK fills the header, POZYCJE the item lines and
    ''' PODSUMOWANIA_VAT the totals; other names are ignored. Outside test mode it returns True
    ''' whenever parsing completes, even with no items.
    ''' </summary>
    Public Function TelForceOne(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim Czy_Ok = False
        ' The outer Try covers LoadXml, so text that is not well-formed XML is reported as a
        ' structure error; errors while reading the loaded data land in the inner Catch instead.
        Try
            Dim doc As New Xml.XmlDocument

            doc.LoadXml(dok)

            Try
                ' Enumerating the document yields its top-level nodes, such as a declaration,
                ' comments and the root, and only the element is processed, so JK_Dokumenty.Add
                ' runs once. Deeper loops cast every child to XmlElement, so a comment or text
                ' node directly under the root or a section throws into the inner Catch.
                For Each nod In doc
                    If TypeOf nod Is Xml.XmlElement Then
                        For Each nod4 As Xml.XmlElement In nod
                            If nod4.Name.ToUpper = "NAGLOWEK".ToUpper Then
                                For Each nod1 As Xml.XmlElement In nod4
                                    Select Case nod1.Name.ToUpper
                                        Case "DATA_WYSTAWIENIA".ToUpper
                                            JK_Dokument.Naglowek.DataWystawienia = nod1.InnerText.Trim
                                        Case "DATA".ToUpper
                                            JK_Dokument.Naglowek.DataSprzedazy = nod1.InnerText.Trim
                                        Case "NUMER_DOKUMENTU".ToUpper
                                            JK_Dokument.Naglowek.NumerObcy = nod1.InnerText.Trim
                                        Case "PLATNOSC_TERMIN".ToUpper
                                            JK_Dokument.Naglowek.Termin = nod1.InnerText.Trim
                                        Case "DOK_INFORMACJE_DODATKOWE".ToUpper
                                            ' Name and value are declared outside the loop over
                                            ' child elements, so a child lacking NAZWA or WARTOSC
                                            ' reuses the previous child's value. Only the entry
                                            ' named SYM_WAL is used, and it sets the currency.
                                            Dim NazwaInfoDok As String = ""
                                            Dim WartoscInfoDok As String = ""
                                            For Each nod2 As Xml.XmlElement In nod1
                                                For Each nod_Attrib As Xml.XmlAttribute In nod2.Attributes
                                                    If nod_Attrib.Name.ToUpper = "NAZWA".ToUpper Then NazwaInfoDok = nod_Attrib.InnerText
                                                    If nod_Attrib.Name.ToUpper = "WARTOSC".ToUpper Then WartoscInfoDok = nod_Attrib.InnerText
                                                Next

                                                Select Case NazwaInfoDok.ToUpper
                                                    Case "SYM_WAL".ToUpper
                                                        JK_Dokument.Naglowek.Waluta = WartoscInfoDok.Trim
                                                End Select
                                            Next

                                    End Select
                                    ' NADAWCA has no Case in the Select above, so it is handled
                                    ' here from its attributes. NIP has spaces and hyphens removed
                                    ' before Ustaw_NIP: "123-456 78 90" becomes "1234567890".
                                    If nod1.Name.ToUpper = "NADAWCA".ToUpper Then
                                        For Each N_Attr As Xml.XmlAttribute In nod1.Attributes
                                            Select Case N_Attr.Name.ToUpper
                                                Case "NAZWA".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Nazwa = N_Attr.InnerText.Trim
                                                Case "ADRES".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Adres = N_Attr.InnerText.Trim
                                                Case "NIP".ToUpper
                                                    JK_Dokument.Naglowek.Podmiot.Ustaw_NIP(N_Attr.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                Case Else
                                                    Module_JK_Funkcje.oo()
                                            End Select

                                        Next
                                    End If

                                Next

                            End If


                            If nod4.Name.ToUpper = "POZYCJE".ToUpper Then
                                For Each nod2 As Xml.XmlElement In nod4
                                    If nod2.Name.ToUpper = "POZYCJA".ToUpper Then


                                        ' Each POZYCJA starts from a blank InvoiceLine and is
                                        ' added even when it carries none of the known attributes;
                                        ' unknown attributes are ignored. Czy_Ok turns True with
                                        ' the first item, which is what test mode reports.
                                        Dim Pozycja As InvoiceLine
                                        Pozycja = Nothing
                                        For Each Atrybut As Xml.XmlAttribute In nod2.Attributes
                                            Select Case Atrybut.Name.ToUpper
                                                Case "SYMBOL".ToUpper
                                                    Pozycja.KodTowaru = Atrybut.InnerText

                                                Case "NAZWA_TOWARU".ToUpper
                                                    Pozycja.Nazwa = Atrybut.InnerText.Trim

                                                Case "KOD_KRESKOWY".ToUpper
                                                    Pozycja.EAN = Atrybut.InnerText.Trim

                                                Case "J_EW".ToUpper
                                                    Pozycja.JM = JK_Bibliotekax_4.JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(Atrybut.InnerText.Trim, DefaultUnit, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR")

                                                Case "STAWKA_VAT".ToUpper
                                                    ' The dot becomes a comma because CDbl follows the
                                                    ' current culture; under a comma-decimal culture
                                                    ' "23.00" becomes "23,00" and parses as 23. The VAT
                                                    ' flag is then derived from that number, so a
                                                    ' non-numeric rate throws into the inner Catch.
                                                    Pozycja.StawkaVAT = CDbl(Atrybut.InnerText.Trim.Replace(".", ","))
                                                    Pozycja.FlagaVAT = Sprawdz_Flage_VAT(Pozycja.StawkaVAT)
                                                Case "ILOSC".ToUpper
                                                    ' Quantity and price get the same dot-to-comma
                                                    ' change but are assigned without CDbl.
                                                    Pozycja.Ilosc = Atrybut.InnerText.Trim.Replace(".", ",")
                                                Case "CENA_PO_UPUSCIE".ToUpper
                                                    Pozycja.Cena = Atrybut.InnerText.Trim.Replace(".", ",")
                                            End Select

                                        Next
                                        JK_Dokument.DodajPozycje(Pozycja)
                                        Czy_Ok = True
                                    End If

                                Next
                            End If


                            ' Each SUMA_VAT adds to the totals rather than replacing them, so
                            ' per-rate summaries are summed: NETTO 100.00 and 50.00 give
                            ' RazemNetto 150.
                            If nod4.Name.ToUpper = "PODSUMOWANIA_VAT".ToUpper Then

                                For Each nod2 As Xml.XmlElement In nod4
                                    If nod2.Name.ToUpper = "SUMA_VAT".ToUpper Then
                                        For Each Atrybut As Xml.XmlAttribute In nod2.Attributes
                                            Select Case Atrybut.Name.ToUpper
                                                Case "NETTO".ToUpper
                                                    JK_Dokument.Naglowek.RazemNetto += Atrybut.InnerText.Trim.Replace(".", ",")
                                                Case "VAT".ToUpper
                                                    JK_Dokument.Naglowek.RazemVAT += Atrybut.InnerText.Trim.Replace(".", ",")
                                                Case "BRUTTO".ToUpper
                                                    JK_Dokument.Naglowek.RazemBrutto += Atrybut.InnerText.Trim.Replace(".", ",")
                                            End Select

                                        Next
                                    End If

                                Next
                            End If

                        Next
                        JK_Dokumenty.Add(JK_Dokument)
                    End If

                Next

                ' The caption joins the document symbol, read by Rejestr_Odczytaj under "Symbol
                ' dokumentu", with the number of lines now in JK_Dokument; the refresh redraws it
                ' before the buttons are enabled.
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim + vbCrLf +
                    "liczba pozycji: " &
                    JK_Dokument.Pozycje.Length

                My.Forms.Form1.Button_Zapisz.Refresh()
                My.Forms.Form1.Button_Zapisz.Enabled = True
                My.Forms.Form1.Button_Porownaj_z_ZD.Enabled = True
                My.Forms.Form1.Button_ZapiszDokumeny.Enabled = True
                ' IIf returns Object, converted back to Boolean: Czy_Ok in test mode, otherwise
                ' True.
                Return IIf(Czy_Test, Czy_Ok, True)
            Catch ex As Exception
                ' In test mode the message box and caption reset are skipped, but the progress
                ' display is still hidden and the document cleared.
                module_jk_progres.JK_Progres_Ukryj(JK_Progres)
                If Czy_Test = False Then
                    Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Niebieski, JK_Funkcje_Graficzne._Ikona.Informacja, "Błąd dekodowania danych pliku XML",
                                              ex.Message,, JK_Funkcje_Graficzne._Button_Ikona.Ikona_Bledna)

                    My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim

                End If
                JK_Dokument = Nothing
                Return False
            End Try
        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Niebieski, JK_Funkcje_Graficzne._Ikona.Informacja, "Błąd struktury XML",
                                          "Błąd struktury XML " + ex.Message,, JK_Funkcje_Graficzne._Button_Ikona.Ikona_Bledna)

                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim

            End If
            JK_Dokument = Nothing
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads a semicolon-separated export with a column header in the first line and one item per
    ''' following line. No header-level data is read from the file: the supplier is set to wFirma
    ''' with blank address and NIP, and both dates to today in yyyy-MM-dd form.
    ''' </summary>
    Public Function wFirma_csv(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim Czy_Ok = False
        ' The split runs before the Try, so a failure here reaches the caller. An empty dok splits
        ' into one empty element, giving a loop bound of -1: no line is read and Czy_Ok stays
        ' False.
        Dim Linie() As String = dok.Split(vbLf)
        Try
            JK_Dokument.Naglowek.Podmiot.Nazwa = "wFirma"
            JK_Dokument.Naglowek.Podmiot.Adres = ""
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = ""
            JK_Dokument.Naglowek.Podmiot.Miasto = ""
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("")
            JK_Dokument.Naglowek.DataWystawienia = Format(Now, "yyyy-MM-dd")
            JK_Dokument.Naglowek.DataSprzedazy = Format(Now, "yyyy-MM-dd")
            JK_Dokument.Naglowek.NumerObcy = ""

            Dim Pozycja As InvoiceLine
            Pozycja = Nothing
            Dim IlePoz As Integer = 1
            ' Skips the column header at index 0 and a blank last element. For "hdr\nA\nB\n" the
            ' parts are hdr, A, B and an empty one, so A and B are read; without the final newline
            ' B is the last element and is read as well.
            For i = 1 To Linie.Length - If(Linie(Linie.Length - 1).Trim = "", 2, 1)
                ' Columns used are 1 name, 2 EAN, 3 quantity and 5 price, with quotes stripped. A
                ' row with fewer than six fields throws IndexOutOfRangeException and ends the
                ' import in the Catch.
                Dim Linia() As String = Linie(i).Split(";")

                Pozycja = Nothing


                Pozycja.Ilosc = Linia(3).Replace(".", ",").Replace("""", "")
                Pozycja.JM = "szt"
                Pozycja.EAN = Linia(2).Replace("""", "").Trim
                Pozycja.Nazwa = Linia(1).Replace("""", "").Trim
                Pozycja.Cena = Linia(5).Trim.Replace("""", "").Replace(".", ",")
                ' Every line gets rate 23 and FlagaVAT 2; no rate is read from the file.
                Pozycja.StawkaVAT = 23
                Pozycja.FlagaVAT = 2

                ' Totals come from quantity times price, with the comma-decimal text converted for
                ' the multiplication, plus 23% VAT: quantity 2 at price 10,50 adds 21 net, 4.83
                ' VAT and 25.83 gross.
                JK_Dokument.Naglowek.RazemNetto += Pozycja.Ilosc * Pozycja.Cena
                JK_Dokument.Naglowek.RazemVAT += Pozycja.Ilosc * Pozycja.Cena * 0.23
                JK_Dokument.Naglowek.RazemBrutto += (Pozycja.Ilosc * Pozycja.Cena) + (Pozycja.Ilosc * Pozycja.Cena * 0.23)

                JK_Dokument.DodajPozycje(Pozycja)
                Czy_Ok = True
                IlePoz += 1

            Next

            My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim + vbCrLf +
                "liczba pozycji: " &
                JK_Dokument.Pozycje.Length
            My.Forms.Form1.Button_Zapisz.Refresh()
            My.Forms.Form1.Button_Zapisz.Enabled = True
            My.Forms.Form1.Button_Porownaj_z_ZD.Enabled = True
            My.Forms.Form1.Button_ZapiszDokumeny.Enabled = True
            ' The document is added only after the button updates succeed; an exception before
            ' this point leaves it out of JK_Dokumenty.
            JK_Dokumenty.Add(JK_Dokument)

            Return IIf(Czy_Test, Czy_Ok, True)
        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Niebieski, JK_Funkcje_Graficzne._Ikona.Informacja, "Błąd struktury pliku",
                                          ex.Message,, JK_Funkcje_Graficzne._Button_Ikona.Ikona_Bledna)
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Reads a semicolon-separated export whose first line supplies the header and whose following
    ''' lines supply items. Only the supplier name comes from the file; its address, postal code,
    ''' city and tax number are fixed. Every line has VAT rate 0, and gross equals net.
    ''' </summary>
    Public Function DIFOX_csv(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim Czy_Ok = False
        Dim Linie() As String = dok.Split(vbLf)

        ' Double quotes are removed from every line before any column is read, so the later quote
        ' replacements have nothing left to remove.
        For i = 0 To Linie.Length - 1
            Linie(i) = Linie(i).Replace("""", "")
        Next


        Try
            ' The first line needs at least 35 fields, because column 34 gives the currency; fewer
            ' throws into the Catch. Column 5 is the supplier name and column 0 the document
            ' number.
            Dim Linia() As String = Linie(0).Split(";")
            JK_Dokument.Naglowek.Podmiot.Nazwa = Linia(5)
            JK_Dokument.Naglowek.Podmiot.Adres = "Alfred-Nobel_str.6"
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = "97080"
            JK_Dokument.Naglowek.Podmiot.Miasto = "Wuerzburg"
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("DE134155048")

            ' Column 4 holds the date as eight digits YYYYMMDD, rewritten as YYYY-MM-DD for both
            ' dates. Mid returns what is there on shorter text instead of throwing, so a malformed
            ' value passes through with its hyphens.
            JK_Dokument.Naglowek.DataWystawienia = Mid(Linia(4), 1, 4) & "-" & Mid(Linia(4), 5, 2) & "-" & Mid(Linia(4), 7, 2)
            JK_Dokument.Naglowek.DataSprzedazy = Mid(Linia(4), 1, 4) & "-" & Mid(Linia(4), 5, 2) & "-" & Mid(Linia(4), 7, 2)
            JK_Dokument.Naglowek.NumerObcy = Linia(0)
            JK_Dokument.Naglowek.Waluta = Linia(34)


            Dim Pozycja As InvoiceLine
            Pozycja = Nothing
            ' Column 19 of the first line, when non-blank and non-zero, becomes a delivery-cost
            ' line with quantity 1 and that amount as price. It does not set Czy_Ok, so in test
            ' mode a file with only this line reports False.
            If Linia(19).Trim <> "" Then
                If CDbl(Linia(19).Trim.Replace("""", "").Replace(".", ",")) <> 0 Then

                    Pozycja = Nothing


                    Pozycja.Ilosc = 1
                    Pozycja.JM = "szt"
                    Pozycja.KodTowaru = "Dostawa"
                    Pozycja.EAN = ""
                    Pozycja.Nazwa = "Koszt dostawy"
                    Pozycja.Cena = Linia(19).Trim.Replace("""", "").Replace(".", ",")
                    Pozycja.StawkaVAT = 0
                    Pozycja.FlagaVAT = 2

                    ' Net accumulates, VAT is forced to 0 and gross is copied from net after each
                    ' line, so gross always ends equal to net: lines of 10 and 5 leave both at 15
                    ' more than before.
                    JK_Dokument.Naglowek.RazemNetto += Pozycja.Ilosc * Pozycja.Cena
                    JK_Dokument.Naglowek.RazemVAT = 0
                    JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemNetto

                    JK_Dokument.DodajPozycje(Pozycja)
                End If
            End If


            Dim IlePoz As Integer = 1
            ' The first line supplies header data and is not imported as an item. A blank last
            ' element, left by a final newline, is not read.
            For i = 1 To Linie.Length - If(Linie(Linie.Length - 1).Trim = "", 2, 1)

                Linia = Linie(i).Split(";")
                ' Rows with an empty product code in column 2 are skipped. A used row needs at
                ' least 15 fields: 6 is quantity, 12 EAN, 14 price. The name joins columns 3 and 4
                ' with a space, then trims, so an empty column 4 leaves no trailing space.
                If Linia(2).Trim <> "" Then
                    Pozycja = Nothing


                    Pozycja.Ilosc = Linia(6).Replace(".", ",").Replace("""", "")
                    Pozycja.JM = "szt"
                    Pozycja.KodTowaru = Linia(2).Replace("""", "")
                    Pozycja.EAN = Linia(12).Replace("""", "").Trim
                    Pozycja.Nazwa = (Linia(3).Replace("""", "").Trim + " " + Linia(4).Replace("""", "").Trim).Trim
                    Pozycja.Cena = Linia(14).Trim.Replace("""", "").Replace(".", ",")
                    Pozycja.StawkaVAT = 0
                    Pozycja.FlagaVAT = 2

                    JK_Dokument.Naglowek.RazemNetto += Pozycja.Ilosc * Pozycja.Cena
                    JK_Dokument.Naglowek.RazemVAT = 0
                    JK_Dokument.Naglowek.RazemBrutto = JK_Dokument.Naglowek.RazemNetto

                    JK_Dokument.DodajPozycje(Pozycja)
                    Czy_Ok = True
                    IlePoz += 1
                End If

            Next

            My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim + vbCrLf +
                "liczba pozycji: " &
                JK_Dokument.Pozycje.Length

            My.Forms.Form1.Button_Zapisz.Refresh()
            My.Forms.Form1.Button_Zapisz.Enabled = True
            My.Forms.Form1.Button_Porownaj_z_ZD.Enabled = True
            My.Forms.Form1.Button_ZapiszDokumeny.Enabled = True
            JK_Dokumenty.Add(JK_Dokument)

            Return IIf(Czy_Test, Czy_Ok, True)
        Catch ex As Exception
            ' A short row, non-numeric amount or short first line ends here; JK_Dokument is
            ' cleared even if lines were already added to it.
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)
            If Czy_Test = False Then
                Module_Komunikat.JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Niebieski, JK_Funkcje_Graficzne._Ikona.Informacja, "Błąd struktury pliku",
                                          ex.Message,, JK_Funkcje_Graficzne._Button_Ikona.Ikona_Bledna)
                My.Forms.Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " + JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu").ToString.Trim
            End If
            JK_Dokument = Nothing
            Return False
        End Try

    End Function


End Module
