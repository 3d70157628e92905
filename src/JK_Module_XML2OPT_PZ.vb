' Imports delivery files into the shared JK_Dokument, one parser per supplier text layout, plus
' module-wide settings used elsewhere in the import. Each parser splits the file on line feeds and
' fills the seller name and dates. For every data line it builds an InvoiceLine, adds it through
' DodajPozycje and adds to the header net, VAT and gross totals. It then updates Form1's buttons
' and appends the document to JK_Dokumenty. On any exception it hides the progress window, shows
' an error unless in test mode, sets JK_Dokument to Nothing and returns False.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne

Partial Public Module JK_Module_XML2OPT_PZ

    Public JK_Progres As New JK_Progress
    Public DefaultUnit As String
    Public Czy_umozliwic_mapowania_towarow As Boolean

    Public Wlacz_generowanie_dokumentu_sprzedazy As Boolean
    Public Rodzaj_dokumentu_sprzedazy As Integer
    Public Typ_dokumentu_sprzedazy As Integer
    Public Symbol_dokumentu_sprzedazy As String

    Public co_zakladac_Towary_Uslugi As String = "Towary"

    Public Dokumenty_dodatkowe_Rodzaje As String
    Public Dokumenty_dodatkowe_Typy As String
    Public Dokumenty_dodatkowe_Symbole As String
    Public Dokumenty_dodatkowe_Nazwy As String

    Public JK_Dokument As _Dokument
    Public JK_Dokumenty As New List(Of _Dokument)
    Public local_Towary As JK_Struktury.Towary_Class
    Public JK_Kontrahenci As _Kontrahenci

    Private pom_pozycja_RAYAN As Object = Nothing

    ''' <summary>
    ''' Trims and upper-cases the rate and turns dots into commas, then returns 4 for "NP", 1 for
    ''' "ZW" and 2 for anything else, numeric rates included. For example, " zw " becomes "ZW" and
    ''' gives 1, while "23" or "8" give 2.
    ''' </summary>
    Function Sprawdz_Flage_VAT(stawka As String) As Integer
        stawka = stawka.Trim.ToUpper.Replace(".", ",")
        If stawka = "NP" Or stawka = "NP." Or stawka = "NP," Then Return 4 Else If stawka = "ZW" Or stawka = "ZW." Or stawka = "ZW," Then Return 1 Else Return 2
    End Function


    ''' <summary>
    ''' JK_Dokument must already exist on entry, because its header is written to without being
    ''' created here. The totals are added to rather than reset, so they should start at zero.
    ''' </summary>
    Function Action(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim test As Boolean = False
        Dim tablica() As String = dok.Split(vbLf)

        Try
            JK_Dokument.Naglowek.Podmiot.Nazwa = "Action S.A."
            JK_Dokument.Naglowek.Podmiot.Adres = ""
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = ""
            JK_Dokument.Naglowek.Podmiot.Miasto = ""
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("")

            ' Line index 2 supplies the header as well as the first position: field 0 is the
            ' foreign document number and field 1 is the date, with quotes stripped.
            Dim tmp_data() As String = tablica(2).Split(",")

            JK_Dokument.Naglowek.DataWystawienia = tmp_data(1).Replace(Chr(34), "")
            JK_Dokument.Naglowek.DataSprzedazy = tmp_data(1).Replace(Chr(34), "")
            JK_Dokument.Naglowek.NumerObcy = tmp_data(0).Replace(Chr(34), "")

            Dim _Pozycja As New InvoiceLine

            ' Starts at the same line index 2 as the header. Stopping at Length - 2 skips the last
            ' element of the split, which is empty when the file ends with a line feed.
            For i As Integer = 2 To tablica.Length - 2

                ' Only the "," that sits between two quotes is turned into ";" before splitting,
                ' so commas inside quoted values do not shift the column indexes.
                Dim tmp() As String = tablica(i).Replace(Chr(34) & "," & Chr(34), Chr(34) & ";" & Chr(34)).Split(";")
                _Pozycja = New InvoiceLine

                _Pozycja.KodTowaru = tmp(3).Replace(Chr(34), "")
                _Pozycja.EAN = tmp(11).Replace(Chr(34), "")
                _Pozycja.Nazwa = tmp(4).Replace(Chr(34), "")
                _Pozycja.Ilosc = tmp(6).Replace(Chr(34), "")
                ' Dots become commas so that later numeric conversions read the value under a
                ' culture whose decimal separator is a comma.
                _Pozycja.Cena = tmp(5).Trim.Replace(Chr(34), "").Replace(".", ",")

                ' Column 17 is the line gross and column 16 its VAT, so net is their difference.
                ' For example, gross "123.00" and VAT "23.00" add 100 to RazemNetto, 23 to
                ' RazemVAT and 123 to RazemBrutto.
                JK_Dokument.Naglowek.RazemNetto += (CDbl(tmp(17).Trim.Replace(Chr(34), "").Replace(".", ",")) - CDbl(tmp(16).Trim.Replace(Chr(34), "").Replace(".", ",")))
                JK_Dokument.Naglowek.RazemVAT += CDbl(tmp(16).Trim.Replace(Chr(34), "").Replace(".", ","))
                JK_Dokument.Naglowek.RazemBrutto += CDbl(tmp(17).Trim.Replace(Chr(34), "").Replace(".", ","))

                ' The flag is derived from the supplier's rate text, so a "ZW" or "NP" rate is
                ' carried as its own flag rather than as a number.
                _Pozycja.StawkaVAT = tmp(15).Replace(Chr(34), "")
                _Pozycja.FlagaVAT = Sprawdz_Flage_VAT(_Pozycja.StawkaVAT)

                JK_Dokument.DodajPozycje(_Pozycja)

                test = True
            Next

            ' The button caption shows the document symbol read from the register and the number
            ' of positions added so far. The save and compare buttons are enabled only on this
            ' successful path.
            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
            Form1.Button_Zapisz.Refresh()
            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True

            JK_Dokumenty.Add(JK_Dokument)

            ' Outside test mode the result is always True. In test mode it is True only if at
            ' least one line reached the end of the loop body.
            Return IIf(Czy_Test, test, True)
        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)

            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Bledna_struktura_pliku, "Błąd struktury pliku", ex.Message, "", _Button_Ikona.Ok, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            ' Clearing the shared document means it must be set up again before another parser
            ' runs.
            JK_Dokument = Nothing
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This layout has no document number or date in the file, so the issue and sale dates are
    ''' today's date in yyyy-MM-dd form and NumerObcy stays empty.
    ''' </summary>
    Function ZIBI(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim test As Boolean = False
        Dim tablica() As String = dok.Split(vbLf)

        Try
            JK_Dokument.Naglowek.Podmiot.Nazwa = "ZIBI"
            JK_Dokument.Naglowek.Podmiot.Adres = ""
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = ""
            JK_Dokument.Naglowek.Podmiot.Miasto = ""
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("")

            JK_Dokument.Naglowek.DataWystawienia = Format(Now, "yyyy-MM-dd")
            JK_Dokument.Naglowek.DataSprzedazy = Format(Now, "yyyy-MM-dd")
            JK_Dokument.Naglowek.NumerObcy = ""

            Dim _Pozycja As New InvoiceLine

            ' Index 0 is skipped as a heading line, and the final element after the trailing line
            ' feed is skipped too.
            For i As Integer = 1 To tablica.Length - 2

                ' This is a plain comma split, so a comma inside any field moves every later
                ' column. The columns used are 0 code, 1 quantity, 2 price and 4 EAN.
                Dim tmp() As String = tablica(i).Split(",")
                _Pozycja = New InvoiceLine

                _Pozycja.KodTowaru = tmp(0).Replace(Chr(34), "")
                _Pozycja.EAN = tmp(4).Replace(Chr(34), "").Trim
                _Pozycja.Nazwa = ""
                _Pozycja.Ilosc = tmp(1).Replace(".", ",").Replace(Chr(34), "")
                _Pozycja.Cena = tmp(2).Trim.Replace(Chr(34), "").Replace(".", ",")

                ' Every position gets a fixed 23 rate with flag 2, whatever the file says.
                _Pozycja.StawkaVAT = 23
                _Pozycja.FlagaVAT = 2

                ' The totals are recomputed from quantity times price at 23 percent. For example,
                ' quantity 2 at price 10,50 adds 21 net, 4,83 VAT and 25,83 gross.
                JK_Dokument.Naglowek.RazemNetto += _Pozycja.Ilosc * _Pozycja.Cena
                JK_Dokument.Naglowek.RazemVAT += _Pozycja.Ilosc * _Pozycja.Cena * 0.23
                JK_Dokument.Naglowek.RazemBrutto += (_Pozycja.Ilosc * _Pozycja.Cena) + (_Pozycja.Ilosc * _Pozycja.Cena * 0.23)

                JK_Dokument.DodajPozycje(_Pozycja)

                test = True
            Next

            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
            Form1.Button_Zapisz.Refresh()
            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True

            JK_Dokumenty.Add(JK_Dokument)

            Return IIf(Czy_Test, test, True)
        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)

            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Bledna_struktura_pliku, "Błąd struktury pliku", ex.Message, "", _Button_Ikona.Ok, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            JK_Dokument = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Identical flow to ZIBI, but on a different column layout: 1 code, 2 quantity, 4 price and 6
    ''' EAN. A file in one layout fails or misreads under the other.
    ''' </summary>
    Function ZIBI_nowy(dok As String, Optional Czy_Test As Boolean = False) As Boolean
        Dim test As Boolean = False
        Dim tablica() As String = dok.Split(vbLf)

        Try
            JK_Dokument.Naglowek.Podmiot.Nazwa = "ZIBI"
            JK_Dokument.Naglowek.Podmiot.Adres = ""
            JK_Dokument.Naglowek.Podmiot.KodPocztowy = ""
            JK_Dokument.Naglowek.Podmiot.Miasto = ""
            JK_Dokument.Naglowek.Podmiot.Ustaw_NIP("")

            JK_Dokument.Naglowek.DataWystawienia = Format(Now, "yyyy-MM-dd")
            JK_Dokument.Naglowek.DataSprzedazy = Format(Now, "yyyy-MM-dd")
            JK_Dokument.Naglowek.NumerObcy = ""

            Dim _Pozycja As New InvoiceLine

            For i As Integer = 1 To tablica.Length - 2

                Dim tmp() As String = tablica(i).Split(",")
                _Pozycja = New InvoiceLine

                _Pozycja.Ilosc = tmp(2).Replace(".", ",").Replace(Chr(34), "")
                _Pozycja.KodTowaru = tmp(1).Replace(Chr(34), "")
                _Pozycja.EAN = tmp(6).Replace(Chr(34), "").Trim
                _Pozycja.Nazwa = ""
                _Pozycja.Cena = tmp(4).Trim.Replace(Chr(34), "").Replace(".", ",")

                _Pozycja.StawkaVAT = 23
                _Pozycja.FlagaVAT = 2

                ' The net, VAT and gross totals use the same fixed 23 percent formula as ZIBI,
                ' applied to this layout's quantity and price.
                JK_Dokument.Naglowek.RazemNetto += _Pozycja.Ilosc * _Pozycja.Cena
                JK_Dokument.Naglowek.RazemVAT += _Pozycja.Ilosc * _Pozycja.Cena * 0.23
                JK_Dokument.Naglowek.RazemBrutto += (_Pozycja.Ilosc * _Pozycja.Cena) + (_Pozycja.Ilosc * _Pozycja.Cena * 0.23)

                JK_Dokument.DodajPozycje(_Pozycja)

                test = True
            Next

            Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim & vbCrLf & "liczba pozycji: " & JK_Dokument.Pozycje.Length
            Form1.Button_Zapisz.Refresh()
            Form1.Button_Zapisz.Enabled = True
            Form1.Button_Porownaj_z_ZD.Enabled = True
            Form1.Button_ZapiszDokumeny.Enabled = True

            JK_Dokumenty.Add(JK_Dokument)

            ' In test mode this returns False when there are no data lines, without raising an
            ' error. Outside test mode it returns True.
            Return IIf(Czy_Test, test, True)
        Catch ex As Exception
            module_jk_progres.JK_Progres_Ukryj(JK_Progres)

            If Czy_Test = False Then
                JK_Komunikat(_Tlo.Czerwone, _Ikona.Bledna_struktura_pliku, "Błąd struktury pliku", ex.Message, "", _Button_Ikona.Ok, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)

                Form1.Button_Zapisz.Text = "Rozpocznij import dokumentu " & JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString.Trim
            End If

            JK_Dokument = Nothing
            Return False
        End Try
    End Function

End Module
