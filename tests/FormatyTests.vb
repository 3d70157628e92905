Imports System.IO
Imports System.Reflection
Imports System.Text
Imports JK_Bibliotekax_4
Imports JK_XML2OPT_PZ
Imports JK_XML2OPT_PZ.JK_Module_XML2OPT_PZ

''' <summary>
''' Every supplier format reads its sample file (tests/data/formaty) the way Wczytaj_PLIK
''' reads it: the text in the encoding of the format, with "&amp;amp;" turned into a
''' space, a fresh document whose symbol, kind and type come from the settings, and the parser
''' called with Czy_Test False on the forms' thread. One test per parser; formats that share a
''' parser share its test. The Excel formats get the file's path, as there.
''' </summary>
Public Class FormatyTests

    ''' <summary>
    ''' Checks every supplier-format parser of JK_Module_XML2OPT_PZ against a sample file from the
    ''' data folder beside the test binaries, and checks that the format lists and dispatchers of
    ''' Form1 and Form4 agree with one another. Text formats go through Wczytaj, which decodes the
    ''' sample with Kodowanie, replaces the module's shared JK_Dokumenty and JK_Dokument, seeds the
    ''' header from stored settings and calls the parser. Spreadsheet formats go through
    ''' Wczytaj_XLS, which passes the path instead. Both run inside Na_Watku_Form on the forms'
    ''' thread and fail on any message window. Naglowek and Pozycja then compare fields with fixed
    ''' decimal tolerances, and tests that change stored settings put the old values back in
    ''' Finally.
    ''' </summary>
    Private Shared ReadOnly Folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "formaty")

    ''' <summary>The file's encoding for the format, as the first Select of Wczytaj_PLIK gives it.</summary>
    Private Shared Function Kodowanie(Format As String) As Encoding
        ' Any name not listed falls to UTF-8. A new format whose samples use another code page
        ' must be added here, or its accented letters decode wrongly and the text assertions fail.
        ' "Unicode" is the .NET name for UTF-16 little endian. Only Wczytaj and one EPP test call
        ' this. Form4's file test reads every file as UTF-8 regardless, which the last test of the
        ' file relies on.
        Select Case Format
            Case "Kamsoft_KT0", "Eurocash_TXT", "Komputronik S.A. (np. FV-321000_2017_10_10100.txt)", "'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22 (np. np. FV-321000_2017_10_10100.txt)", "CDC (np. FV.txt)",
                 "Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)", "ZIBI (np. zibi.csv)", "TOPTEL", "ZIBI_nowy", "SEWERA (np. SEWERA 071819130709.csv)", "wFirma (np. zamowienie30271-2024.csv)", "DIFOX (np. 74994405.csv)",
                 "Subiekt EPP", "Press Glass sp. z o.o.", "BERTUS", "SBS Sp. z o.o.", "TelForceOne"
                Return Encoding.GetEncoding("Windows-1250")
            Case "Rejs Sp. z o.o. (csv)"
                Return Encoding.GetEncoding("Unicode")
            Case Else
                Return Encoding.UTF8
        End Select
    End Function

    ''' <summary>
    ''' Runs Czytaj on the forms' thread after Form1 is up, closing any message window the parser
    ''' opens (a parser reports its errors in one) and failing with its text.
    ''' </summary>
    Private Shared Sub Na_Watku_Form(Czytaj As Func(Of Boolean))
        ' Called before Wykonaj here and in every test that uses the forms' thread, so the form is
        ' available whichever test runs first.
        Program.Form1()
        Dim Wynik As Boolean
        Dim Komunikaty As List(Of String) = Nothing
        ' The Okna scope encloses only the parser call. Its Komunikaty are copied out before
        ' Dispose. The parser's Boolean goes into Wynik because the delegate passed to Wykonaj
        ' returns nothing.
        Program.Wykonaj(Sub()
                            Using o As New Okna
                                Wynik = Czytaj()
                                Komunikaty = o.Komunikaty
                            End Using
                        End Sub)
        ' Messages are checked before the result. A parser that shows an error and returns False
        ' therefore fails with the message text joined by " / ", not with a bare False.
        Assert.True(Komunikaty.Count = 0, "Komunikat parsera: " & String.Join(" / ", Komunikaty))
        Assert.True(Wynik)
    End Sub

    ''' <summary>Reads a text format's sample as Wczytaj_PLIK does and returns the documents read.</summary>
    Private Shared Function Wczytaj(Format As String, Plik As String, Parser As Func(Of String, Boolean)) As List(Of _Dokument)
        Na_Watku_Form(Function()
                          Dim Zawartosc As String
                          ' StreamReader still honours a byte order mark. A sample that starts
                          ' with a BOM is decoded by that mark rather than by the encoding
                          ' Kodowanie gives.
                          Using Strumien As New StreamReader(Path.Combine(Folder, Plik), Kodowanie(Format))
                              Zawartosc = Strumien.ReadToEnd
                          End Using
                          ' Every escaped ampersand becomes one space before parsing. Any text in
                          ' a sample that holds an escaped '&' therefore reaches the assertions
                          ' with a space in its place.
                          Zawartosc = Zawartosc.Replace("&amp;", " ")
                          ' The module-level list and current document are replaced on every call,
                          ' so documents from an earlier test, or from an earlier read in the same
                          ' test, never reach the assertions. The parser adds to JK_Dokumenty and
                          ' starts from the seeded JK_Dokument.
                          JK_Dokumenty = New List(Of _Dokument)
                          JK_Dokument = New _Dokument
                          ' The header is seeded from three stored settings. CInt throws if the
                          ' kind or type setting is not numeric text. The multi-invoice XML test
                          ' relies on this seeded symbol reaching every document the parser
                          ' creates.
                          JK_Dokument.Naglowek.DDf_Symbol = JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString
                          JK_Dokument.Naglowek.RodzajDokumentu = CInt(JK_Rejestry.Rejestr_Odczytaj("Rodzaj dokumentu", False).ToString)
                          JK_Dokument.Naglowek.TypDokumentu = CInt(JK_Rejestry.Rejestr_Odczytaj("Typ dokumentu", False).ToString)
                          Return Parser(Zawartosc)
                      End Function)
        ' Read after Na_Watku_Form returns, so it holds whatever the parser added. An empty list
        ' passes through here and fails later in Jeden.
        Return JK_Dokumenty
    End Function

    ''' <summary>Reads an Excel format's sample as the Excel branch of Wczytaj_PLIK does.</summary>
    Private Shared Function Wczytaj_XLS(Format As String, Plik As String, Parser As Func(Of String, Boolean)) As List(Of _Dokument)
        Na_Watku_Form(Function()
                          JK_Dokumenty = New List(Of _Dokument)
                          ' Only this one spreadsheet format gets a seeded document. For the sale
                          ' and purchase spreadsheets, the tests assert a symbol, kind and type
                          ' that the parser sets itself.
                          If Format = "Beck+Heun" Then
                              JK_Dokument = New _Dokument
                              JK_Dokument.Naglowek.DDf_Symbol = JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu", False).ToString
                              JK_Dokument.Naglowek.RodzajDokumentu = CInt(JK_Rejestry.Rejestr_Odczytaj("Rodzaj dokumentu", False).ToString)
                              JK_Dokument.Naglowek.TypDokumentu = CInt(JK_Rejestry.Rejestr_Odczytaj("Typ dokumentu", False).ToString)
                          End If
                          ' The parser receives the path, not the text. Neither Kodowanie nor the
                          ' ampersand replacement applies to spreadsheet formats.
                          Return Parser(Path.Combine(Folder, Plik))
                      End Function)
        Return JK_Dokumenty
    End Function

    Private Shared Function Jeden(Dokumenty As List(Of _Dokument)) As _Dokument
        ' Assert.Single fails unless the list has exactly one element. A parser that splits one
        ' sample into two documents, or yields none, fails here before any field is compared.
        Assert.Single(Dokumenty)
        Return Dokumenty(0)
    End Function

    ''' <summary>Supplier name and NIP, the supplier's number, issue and sale date and the totals.</summary>
    Private Shared Sub Naglowek(d As _Dokument, Nazwa As String, Nip As String, Numer As String, Wystawienia As Date, Sprzedazy As Date, Netto As Double, VAT As Double, Brutto As Double)
        Assert.Equal(Nazwa, d.Naglowek.Podmiot.Nazwa)
        Assert.Equal(Nip, d.Naglowek.Podmiot.Nip)
        Assert.Equal(Numer, d.Naglowek.NumerObcy)
        ' Only the date part is compared, so a parser may also set a time of day.
        Assert.Equal(Wystawienia, d.Naglowek.DataWystawienia.Date)
        Assert.Equal(Sprzedazy, d.Naglowek.DataSprzedazy.Date)
        ' xUnit's precision argument rounds both values to two decimals before comparing. A
        ' computed 599.634 matches 599.63, while 599.64 would not.
        Assert.Equal(Netto, d.Naglowek.RazemNetto, 2)
        Assert.Equal(VAT, d.Naglowek.RazemVAT, 2)
        Assert.Equal(Brutto, d.Naglowek.RazemBrutto, 2)
    End Sub

    ''' <summary>Code, EAN, name, quantity, net price and VAT rate of one line.</summary>
    Private Shared Sub Pozycja(p As InvoiceLine, Kod As String, EAN As String, Nazwa As String, Ilosc As Double, Cena As Double, Stawka As String)
        ' Nothing and "" are different values to Assert.Equal on strings. Each test states which
        ' one its parser leaves in an absent code or EAN, for example Nothing for lines without an
        ' EAN element and "" where the parser writes an empty value.
        Assert.Equal(Kod, p.KodTowaru)
        Assert.Equal(EAN, p.EAN)
        Assert.Equal(Nazwa, p.Nazwa)
        ' Quantities and prices are compared at four decimals. Some parsers derive the price by
        ' dividing a line's net value by its quantity, which can leave binary fractions below the
        ' cent.
        Assert.Equal(Ilosc, p.Ilosc, 4)
        Assert.Equal(Cena, p.Cena, 4)
        ' The rate is text, so "23" and "23.00" differ. The tests that feed "23.00" or "8.00"
        ' check that the parser normalises a rate to its bare integer form.
        Assert.Equal(Stawka, p.StawkaVAT)
    End Sub

#Region "EDI XML (Invoice-Header, Invoice-Parties, Invoice-Lines, Invoice-Summary)"

    <Fact>
    Public Sub PATIO_DYSTRYBUCJA_SP_ZOO_czyta_probke()
        ' Shared by PATIO DYSTRYBUCJA, MILAN Polska, Rystor, W.P.C., CDC (xml), Biurfol and Sarantis.
        Dim d = Jeden(Wczytaj("PATIO DYSTRYBUCJA SP. Z O.O. (np. FA_5975_L_17.xml)", "patio_dystrybucja.xml", Function(t) PATIO_DYSTRYBUCJA_SP_ZOO(t, False)))
        ' Net 782.4 is 2 x 189 + 6 x 54.5 + 6 x 12.9 = 378 + 327 + 77.4. VAT 179.95 is 23 % of
        ' that, rounded, and gross 962.35 is their sum.
        Naglowek(d, "PATIO DYSTRYBUCJA SP. Z O.O.", "6762281331", "FA/5975/L/24", New Date(2024, 3, 5), New Date(2024, 3, 4), 782.4, 179.95, 962.35)
        Assert.Equal(New Date(2024, 4, 4), d.Naglowek.Termin)
        Assert.Equal(3, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "PAR-300-BEZ", "5901234999014", "Parasol ogrodowy 300 cm beżowy", 2, 189, "23")
        Pozycja(d.Pozycje(1), "KRZ-SKL-GRF", "5900883012341", "Krzesło składane ogrodowe grafitowe", 6, 54.5, "23")
        Pozycja(d.Pozycje(2), "POD-KRZ-04", "5902770001001", "Poduszka na krzesło 40x40 zielona", 6, 12.9, "23")
        ' In this layout the supplier's own code and the product code are the same value. The
        ' SBS-layout test below expects them to differ.
        Assert.Equal("PAR-300-BEZ", d.Pozycje(0).Kod_u_Dostawcy)
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("PATIO DYSTRYBUCJA SP. Z O.O. (np. FA_5975_L_17.xml)", "patio_dystrybucja.xml", Function(t) PATIO_DYSTRYBUCJA_SP_ZOO(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        ' The injected text follows every '>' that directly precedes a line feed, so each element
        ' on its own line gains a comment sibling. A parser that counted child nodes instead of
        ' elements would report more lines than 3. The same check is repeated for most EDI layouts
        ' below.
        Assert.Equal(3, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub DAN_MARK_Joanna_Danys_czyta_probke_LIS_POL()
        ' The seller's tags end in "_1" and the code is the buyer's part number.
        Dim d = Jeden(Wczytaj("LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)", "lis_pol.xml", Function(t) DAN_MARK_Joanna_Danys(t, False)))
        ' Net 177.6 is 24 x 4.15 + 10 x 7.8 = 99.6 + 78. VAT 40.85 is 23 % of it, rounded from
        ' 40.848.
        Naglowek(d, "LIS-POL Ewa Nowicka", "8942953112", "D/FA/24/0811", New Date(2024, 2, 20), New Date(2024, 2, 19), 177.6, 40.85, 218.45)
        Assert.Equal("ul. Rzemieślnicza 7", d.Naglowek.Podmiot.Adres)
        Assert.Equal("Biała Podlaska", d.Naglowek.Podmiot.Miasto)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "RK-NIT-09", "5905456002101", "Rękawice robocze nitrylowe rozm. 9", 24, 4.15, "23")
        Pozycja(d.Pozycje(1), "OK-OCH-01", "5900123000459", "Okulary ochronne bezbarwne", 10, 7.8, "23")
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)", "lis_pol.xml", Function(t) DAN_MARK_Joanna_Danys(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub Incom_Group_S_A_czyta_probke()
        Dim d = Jeden(Wczytaj("Incom Group S.A. (np. IGSP_166400.xml)", "incom_group.xml", Function(t) Incom_Group_S_A(t, False)))
        ' Net 901.9 is 3 x 239 + 10 x 18.49 = 717 + 184.9. Issue and sale date coincide in this
        ' sample, so it cannot tell the two date fields apart.
        Naglowek(d, "Incom Group S.A.", "7251902330", "IGSP/166400/24", New Date(2024, 1, 17), New Date(2024, 1, 17), 901.9, 207.44, 1109.34)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "SSD-1TB-NV2", "5904441033779", "Dysk SSD 1 TB M.2 NVMe", 3, 239, "23")
        Pozycja(d.Pozycje(1), "USB-64-DT", "5903678112240", "Pamięć USB 64 GB USB 3.2", 10, 18.49, "23")
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("Incom Group S.A. (np. IGSP_166400.xml)", "incom_group.xml", Function(t) Incom_Group_S_A(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub CENTRUM_OGRODNICZE_OSTASZEWO_SP_ZOO_czyta_probke()
        Dim d = Jeden(Wczytaj("CENTRUM OGRODNICZE OSTASZEWO SP.Z.O.O (np. GJT_F.000876.18_20180122_1.xml)", "centrum_ostaszewo.xml", Function(t) CENTRUM_OGRODNICZE_OSTASZEWO_SP_ZOO(t, False)))
        Naglowek(d, "CENTRUM OGRODNICZE OSTASZEWO SP. Z O.O.", "8721004653", "F/000876/24", New Date(2024, 1, 22), New Date(2024, 1, 22), 554, 127.42, 681.42)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "ZIE-UNI-50", "5901045332192", "Ziemia uniwersalna 50 l", 20, 11.9, "23")
        Pozycja(d.Pozycje(1), "NAS-TRW-5", "5908705004819", "Nasiona trawy sportowej 5 kg", 4, 79, "23")
        ' This parser copies the unit as written.
        Assert.Equal("PCE", d.Pozycje(0).JM)
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("CENTRUM OGRODNICZE OSTASZEWO SP.Z.O.O (np. GJT_F.000876.18_20180122_1.xml)", "centrum_ostaszewo.xml", Function(t) CENTRUM_OGRODNICZE_OSTASZEWO_SP_ZOO(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub VILMORIN_GARDEN_SP_ZOO_czyta_probke()
        Dim d = Jeden(Wczytaj("VILMORIN GARDEN Sp. z o.o. (np. 01526A18.xml)", "vilmorin_garden.xml", Function(t) VILMORIN_GARDEN_SP_ZOO(t, False)))
        Naglowek(d, "VILMORIN GARDEN Sp. z o.o.", "5213011728", "01526A/24", New Date(2024, 2, 2), New Date(2024, 2, 1), 279.5, 64.29, 343.79)
        Assert.Equal(3, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "VG-POM-MO", "5902169117702", "Pomidor Malinowy Ożarowski nasiona 0,5 g", 50, 2.35, "23")
        Pozycja(d.Pozycje(1), "VG-OGR-WI", "5903334001222", "Ogórek Wisconsin nasiona 2 g", 40, 2.1, "23")
        Pozycja(d.Pozycje(2), "VG-MAR-NA", "5907622003141", "Marchew Nantejska nasiona 5 g", 40, 1.95, "23")
        ' This one maps the unit: PCE is SZT.
        Assert.Equal("SZT", d.Pozycje(0).JM)
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("VILMORIN GARDEN Sp. z o.o. (np. 01526A18.xml)", "vilmorin_garden.xml", Function(t) VILMORIN_GARDEN_SP_ZOO(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(3, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub Pentel_czyta_probke()
        Dim d = Jeden(Wczytaj("Pentel (np. 20190124_122006_5900001442302_INVOIC_FV11809608.xml)", "pentel.xml", Function(t) Pentel(t, False)))
        ' Net 476.28 is 144 x 1.62 + 60 x 4.05 = 233.28 + 243. VAT 109.54 is 23 % of it, rounded.
        Naglowek(d, "Pentel Polska Sp. z o.o.", "9512034484", "FV11809608", New Date(2024, 1, 24), New Date(2024, 1, 24), 476.28, 109.54, 585.82)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "S520-A", "5905123450013", "Cienkopis Pentel S520 czarny", 144, 1.62, "23")
        Pozycja(d.Pozycje(1), "BL77-C", "5905123450020", "Pióro kulkowe żelowe BL77 niebieskie", 60, 4.05, "23")
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("Pentel (np. 20190124_122006_5900001442302_INVOIC_FV11809608.xml)", "pentel.xml", Function(t) Pentel(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub Herlitz_czyta_probke()
        Dim d = Jeden(Wczytaj("Herlitz", "herlitz.xml", Function(t) Herlitz(t, False)))
        ' Net 744 is 100 x 1.49 + 5 x 119 = 149 + 595. This parser is not given the
        ' comment-injection check that the other EDI layouts get.
        Naglowek(d, "Herlitz Spółka z o.o.", "7792374517", "HZ/2024/004518", New Date(2024, 3, 18), New Date(2024, 3, 15), 744, 171.12, 915.12)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "HZ-ZES-A5-60", "5905123450037", "Zeszyt A5 60 kartek kratka", 100, 1.49, "23")
        Pozycja(d.Pozycje(1), "HZ-PLE-BAS", "5905123450044", "Plecak szkolny Be.Bag granatowy", 5, 119, "23")
    End Sub

    <Fact>
    Public Sub Emerson_czyta_probke()
        Dim d = Jeden(Wczytaj("Emerson", "emerson.xml", Function(t) Emerson(t, False)))
        ' Net 4151 is 2 x 1450 + 4 x 312.75 = 2900 + 1251. Gross 5105.73 is net plus VAT.
        Naglowek(d, "Emerson Automation Solutions Sp. z o.o.", "5270103391", "EM/PL/24/00731", New Date(2024, 3, 20), New Date(2024, 3, 19), 4151, 954.73, 5105.73)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "EM-CZ-3051", "5901234000178", "Czujnik ciśnienia 0-10 bar", 2, 1450, "23")
        Pozycja(d.Pozycje(1), "EM-ZAW-25", "5901234000246", "Zawór kulowy DN25 PN40", 4, 312.75, "23")
    End Sub

    <Fact>
    Public Sub Vaupe_czyta_probke()
        Dim d = Jeden(Wczytaj("Vaupe", "vaupe.xml", Function(t) Vaupe(t, False)))
        Naglowek(d, "Vaupe Sp. z o.o.", "7781423560", "VP/FS/24/02126", New Date(2024, 2, 26), New Date(2024, 2, 26), 247, 56.81, 303.81)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "VP-6112", "5901234000314", "Brelok odblaskowy kot", 50, 3.2, "23")
        Pozycja(d.Pozycje(1), "VP-7780", "5901234000482", "Taśma odblaskowa na rękę 30 cm", 30, 2.9, "23")
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("Vaupe", "vaupe.xml", Function(t) Vaupe(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub KLEKS_czyta_dostawce_z_Delivery()
        Dim d = Jeden(Wczytaj("KLEKS (np. WZ-16.xml)", "kleks.xml", Function(t) KLEKS(t, False)))
        Naglowek(d, "KLEKS Hurtownia Papiernicza", "1132456789", "WZ-16/03/2024", New Date(2024, 3, 16), New Date(2024, 3, 16), 255.5, 58.77, 314.27)
        Assert.Equal("33-100", d.Naglowek.Podmiot.KodPocztowy)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "KL-BLOK-A4", "5901234000550", "Blok rysunkowy A4 20 kartek", 40, 2.45, "23")
        Pozycja(d.Pozycje(1), "KL-KRED-12", "5901234000628", "Kredki ołówkowe 12 kolorów", 25, 6.3, "23")
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("KLEKS (np. WZ-16.xml)", "kleks.xml", Function(t) KLEKS(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub SBS_Sp_z_oo_czyta_probke_w_Windows_1250()
        ' Totals come from the Tax-Summary line.
        Dim d = Jeden(Wczytaj("SBS Sp. z o.o.", "sbs.xml", Function(t) SBS_Sp_z_oo(t, False)))
        ' Net 787.2 is 6 x 96.5 + 12 x 17.35 = 579 + 208.2. The line number LP starts at 1 and the
        ' supplier's code is kept apart from the product code.
        Naglowek(d, "SBS Sp. z o.o.", "6340127754", "FVS/2024/03/1172", New Date(2024, 3, 8), New Date(2024, 3, 7), 787.2, 181.06, 968.26)
        Assert.Equal("ul. Łódzka 159", d.Naglowek.Podmiot.Adres)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "SBS-OLJ-5W40", "5901234000796", "Olej silnikowy 5W40 syntetyczny 4 l", 6, 96.5, "23")
        Pozycja(d.Pozycje(1), "SBS-FIL-OP", "5901234000864", "Filtr oleju OP 520", 12, 17.35, "23")
        Assert.Equal(1, d.Pozycje(0).LP)
        Assert.Equal("ZD-0101", d.Pozycje(0).Kod_u_Dostawcy)
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("SBS Sp. z o.o.", "sbs.xml", Function(t) SBS_Sp_z_oo(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub SBS_Sp_z_oo_sumuje_linie_podsumowania_VAT()
        ' A second Tax-Summary-Line (8 %) adds to the totals.
        Dim d = Jeden(Wczytaj("SBS Sp. z o.o.", "sbs.xml", Function(t) SBS_Sp_z_oo(t.Replace("</Tax-Summary>", "<Tax-Summary-Line><TaxAmount>8.00</TaxAmount><TaxableAmount>100.00</TaxableAmount><GrossAmount>108.00</GrossAmount></Tax-Summary-Line></Tax-Summary>"), False)))
        ' Only the summary block is changed: one more line with net 100, VAT 8 and gross 108.
        ' Totals built from summary lines therefore grow by exactly those amounts: 787.2 + 100 =
        ' 887.2, 181.06 + 8 = 189.06 and 968.26 + 108 = 1076.26.
        Naglowek(d, "SBS Sp. z o.o.", "6340127754", "FVS/2024/03/1172", New Date(2024, 3, 8), New Date(2024, 3, 7), 887.2, 189.06, 1076.26)
    End Sub

    <Fact>
    Public Sub BERTUS_czyta_probke_w_Windows_1250()
        Dim d = Jeden(Wczytaj("BERTUS", "bertus.xml", Function(t) BERTUS(t, False)))
        ' Net 485 is 15 x 22.4 + 10 x 14.9 = 336 + 149. The address checks that the Windows-1250
        ' decoding in Kodowanie keeps the Polish letters.
        Naglowek(d, "BERTUS Sp. z o.o.", "5842138753", "BRT/FV/0345/24", New Date(2024, 3, 11), New Date(2024, 3, 11), 485, 111.55, 596.55)
        Assert.Equal("ul. Żelazna 28", d.Naglowek.Podmiot.Adres)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "BRT-WKR-M8", "5901234000932", "Wkręt do drewna 8x80 ocynk op. 100 szt.", 15, 22.4, "23")
        Pozycja(d.Pozycje(1), "BRT-KOL-6", "5901234001090", "Kołek rozporowy 6x40 op. 200 szt.", 10, 14.9, "23")
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("BERTUS", "bertus.xml", Function(t) BERTUS(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub TRYUMF_czyta_probke()
        ' The price is read from NetAmount, the line's net value; the sample's lines hold 1 piece each.
        Dim d = Jeden(Wczytaj("TRYUMF sp. z o. o.", "tryumf.xml", Function(t) TRYUMF(t, False)))
        ' Both lines hold one piece, so each price equals its line's net value. Net 54.4 is 34.9 +
        ' 19.5.
        Naglowek(d, "TRYUMF sp. z o. o.", "7251902330", "TR/FV/24/01893", New Date(2024, 3, 21), New Date(2024, 3, 21), 54.4, 12.52, 66.92)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "TR-PUZ-1000", "5901234001168", "Puzzle 1000 elementów Kraków nocą", 1, 34.9, "23")
        Pozycja(d.Pozycje(1), "TR-GRA-CHI", "5901234001236", "Gra planszowa Chińczyk", 1, 19.5, "23")
        ' Comments between the elements are skipped.
        d = Jeden(Wczytaj("TRYUMF sp. z o. o.", "tryumf.xml", Function(t) TRYUMF(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub ImportXmlFormat2_bierze_NIP_dostawcy_z_ustawien()
        Const Klucz As String = "Domyślny NIP kontrahenta dla formatu: 'XML 2 (np. 35660302.xml)'"
        ' The setting is read before it is overwritten and written back in Finally. It returns to
        ' its previous value even when an assertion fails, so later tests and other readers of the
        ' setting see what was there before.
        Dim Poprzedni As String = JK_Rejestry.Rejestr_Odczytaj(Klucz, False)
        JK_Rejestry.Rejestr_Zapisz(Klucz, "676-228-13-31", False)
        Try
            Dim d = Jeden(Wczytaj("XML 2 (np. 35660302.xml)", "xml2.xml", Function(t) ImportXmlFormat2(t, False)))
            ' The setting is written with hyphens and the tax number is expected without them. The
            ' supplier name is expected empty, so only the number comes from the setting.
            Naglowek(d, "", "6762281331", "35660302", New Date(2024, 3, 2), New Date(2024, 3, 1), 248.35, 57.12, 305.47)
            Assert.Equal(2, d.Pozycje.Length)
            Pozycja(d.Pozycje(0), "X2-KAB-HDMI", "5901234001304", "Kabel HDMI 2.0 1,5 m", 8, 12.3, "23")
            Pozycja(d.Pozycje(1), "X2-LAD-USB", "5901234001472", "Ładowarka sieciowa USB-C 20 W", 5, 29.99, "23")
            ' Comments between the elements are skipped.
            d = Jeden(Wczytaj("XML 2 (np. 35660302.xml)", "xml2.xml", Function(t) ImportXmlFormat2(t.Replace(">" & vbLf, "><!-- -->" & vbLf), False)))
            Assert.Equal(2, d.Pozycje.Length)
        Finally
            JK_Rejestry.Rejestr_Zapisz(Klucz, Poprzedni, False)
        End Try
    End Sub

#End Region

#Region "Other XML layouts"

    <Fact>
    Public Sub ABC_DATA_SA_czyta_probke()
        ' The rate is a fraction (0.23) and gross is net plus VAT.
        Dim d = Jeden(Wczytaj("ABC DATA S.A. (np. INVOICE_RF91000.xml)", "abc_data.xml", Function(t) ABC_DATA_SA(t, False)))
        ' Net 487.5 is 5 x 45.9 + 2 x 129 = 229.5 + 258. 487.5 x 0.23 = 112.125, matched as
        ' 112.13, and gross 599.63 is their sum. Lines carry no EAN element here, so EAN stays
        ' Nothing.
        Naglowek(d, "ABC Data S.A.", "5242659372", "RF91000/03/2024", New Date(2024, 3, 12), New Date(2024, 3, 11), 487.5, 112.13, 599.63)
        Assert.Equal("K-004512", d.Naglowek.Podmiot.Akronim)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "LOG-M185-GR", Nothing, "Mysz bezprzewodowa M185 szara", 5, 45.9, "23")
        Pozycja(d.Pozycje(1), "TP-AC1200", Nothing, "Router Wi-Fi AC1200 dwupasmowy", 2, 129, "23")
        Assert.Equal("Gwarancja 24 mies.", d.Pozycje(0).Opis)
        Assert.Equal("SZT", d.Pozycje(0).JM)
    End Sub

    <Fact>
    Public Sub Also_czyta_probke()
        Dim d = Jeden(Wczytaj("Also", "also.xml", Function(t) Also(t, False)))
        Naglowek(d, "ALSO Polska Sp. z o.o.", "1132456789", "AL/24/0331/5521", New Date(2024, 3, 27), New Date(2024, 3, 26), 835.95, 192.27, 1028.22)
        Assert.Equal("AL-77810", d.Naglowek.Podmiot.Akronim)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "AL-TON-85A", Nothing, "Toner czarny 85A 1600 stron", 6, 61.2, "23")
        Pozycja(d.Pozycje(1), "AL-PAP-A4", Nothing, "Papier ksero A4 80 g ryza 500 ark.", 25, 18.75, "23")
        Assert.Equal("SZT", d.Pozycje(0).JM)
    End Sub

    <Fact>
    Public Sub Max_Computers_czyta_probke()
        Dim d = Jeden(Wczytaj("Max Computers Sp. z o.o. (np. eMV_171012_0017.xml)", "max_computers.xml", Function(t) Max_Computers(t, False)))
        ' Net 995.8 is 4 x 139 + 2 x 219.9 = 556 + 439.8. The payment form is read as its plain
        ' text.
        Naglowek(d, "Max Computers Sp. z o.o.", "1132456789", "eMV/171012/0017", New Date(2024, 3, 12), New Date(2024, 3, 11), 995.8, 229.03, 1224.83)
        Assert.Equal("przelew", d.Naglowek.FormaPlat)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "MX-RAM-16D4", Nothing, "Pamięć RAM 16 GB DDR4 3200 MHz", 4, 139, "23")
        Pozycja(d.Pozycje(1), "MX-ZAS-650", Nothing, "Zasilacz ATX 650 W 80 Plus Bronze", 2, 219.9, "23")
    End Sub

    <Fact>
    Public Sub AB_SPOLKA_AKCYJNA_czyta_probke()
        ' One date serves as issue and sale date; VAT is gross minus net.
        Dim d = Jeden(Wczytaj("AB SPÓŁKA AKCYJNA (np. I1720841.xml)", "ab.xml", Function(t) AB_SPOLKA_AKCYJNA(t, False)))
        ' Net 1287 is 2 x 449 + 10 x 38.9 = 898 + 389. VAT 296.01 is gross 1583.01 minus that net.
        Naglowek(d, "AB S.A.", "8942953112", "I1720841", New Date(2024, 3, 6), New Date(2024, 3, 6), 1287, 296.01, 1583.01)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "AB-90NX0401", "5901234001540", "Monitor 24 cale IPS Full HD", 2, 449, "23")
        Pozycja(d.Pozycje(1), "AB-KB-PL105", "5901234001618", "Klawiatura przewodowa USB układ PL", 10, 38.9, "23")
        ' A rate written with a decimal point, as the other numbers.
        d = Jeden(Wczytaj("AB SPÓŁKA AKCYJNA (np. I1720841.xml)", "ab.xml", Function(t) AB_SPOLKA_AKCYJNA(t.Replace("<vat>23<", "<vat>23.00<"), False)))
        ' The replacement changes every line's rate tag. It is checked only on the first line,
        ' where "23.00" must come back as "23".
        Assert.Equal("23", d.Pozycje(0).StawkaVAT)
    End Sub

    <Fact>
    Public Sub ImportXmlFormat1_czyta_probke()
        Dim d = Jeden(Wczytaj("XML 1 (np. HAGER_invoice_DEMO.XML)", "xml1.xml", Function(t) ImportXmlFormat1(t, False)))
        ' Net 631.6 is 24 x 11.85 + 3 x 96.4 + 1 x 58 = 284.4 + 289.2 + 58.
        Naglowek(d, "HAGER Polo Sp. z o.o.", "6340127754", "HG/24/104455", New Date(2024, 3, 13), New Date(2024, 3, 13), 631.6, 145.27, 776.87)
        Assert.Equal(3, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "MBN116", "5901234001786", "Wyłącznik nadprądowy B16 1P 6 kA", 24, 11.85, "23")
        Pozycja(d.Pozycje(1), "CDA240", "5901234001854", "Wyłącznik różnicowoprądowy 40A 30mA 2P", 3, 96.4, "23")
        Pozycja(d.Pozycje(2), "GD110", "5901234001922", "Rozdzielnica natynkowa 12 modułów", 1, 58, "23")
    End Sub

    <Fact>
    Public Sub AGCO_Parts_Division_czyta_probke()
        ' Dates are yyyyMMdd; AddressLine3 holds the postal code and the city; the EAN is not taken.
        Dim d = Jeden(Wczytaj("AGCO Parts Division (np. T0134836.xml)", "agco.xml", Function(t) AGCO_Parts_Division(t, False)))
        ' Net 654.3 is 4 x 86.2 + 2 x 154.75 = 344.8 + 309.5. The EAN is asserted as "", not
        ' Nothing, because this parser writes an empty value.
        Naglowek(d, "AGCO Parts Division", "9512034484", "T0134836", New Date(2024, 3, 14), New Date(2024, 3, 14), 654.3, 150.49, 804.79)
        Assert.Equal("62-080", d.Naglowek.Podmiot.KodPocztowy)
        Assert.Equal("Tarnowo Podgórne", d.Naglowek.Podmiot.Miasto)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "V836865574", "", "Filtr oleju silnika", 4, 86.2, "23")
        Pozycja(d.Pozycje(1), "ACP0296390", "", "Pasek klinowy wentylatora", 2, 154.75, "23")
    End Sub

    <Fact>
    Public Sub RAYAN_czyta_raport_wraz_z_ostatnia_pozycja()
        ' A line is built until the next "z1Lpf1"; the last one has none after it. The code is the
        ' first word of the description.
        Dim d = Jeden(Wczytaj("RAYAN (np. FS_671_03_2019.xml)", "rayan.xml", Function(t) RAYAN(t, False)))
        ' Net 433.2 is 10 x 24.6 + 6 x 31.2 = 246 + 187.2. If a line were closed only when the
        ' next marker appears, the last line would be lost and the count would be 1.
        Naglowek(d, "RAYAN Sp. z o.o.", "5213011728", "FS 671/03/2024", New Date(2024, 3, 29), New Date(2024, 3, 28), 433.2, 99.64, 532.84)
        Assert.Equal(New Date(2024, 4, 12), d.Naglowek.Termin)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "RX-2210", Nothing, "RX-2210 Przedłużacz 5 m 3 gniazda", 10, 24.6, "23")
        Pozycja(d.Pozycje(1), "RX-3105", Nothing, "RX-3105 Listwa zasilająca z wyłącznikiem 1,5 m", 6, 31.2, "23")
        ' Each list wrapped in an object without a FieldName: its items are read once.
        d = Jeden(Wczytaj("RAYAN (np. FS_671_03_2019.xml)", "rayan.xml", Function(t) RAYAN(t.Replace("<FormattedReportObjects>", "<FormattedReportObject><FormattedReportObjects>").Replace("</FormattedReportObjects>", "</FormattedReportObjects></FormattedReportObject>"), False)))
        ' Every list, nested ones included, gets a nameless wrapper object. A reader that
        ' descended both into the wrapper and into the list inside it would count each item twice
        ' and report 4.
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub Intercars_czyta_probke()
        ' The supplier is fixed; the file gives the net total only.
        Dim d = Jeden(Wczytaj("Intercars (np.Order_2966 - 1.xml)", "intercars.xml", Function(t) Intercars(t, False)))
        ' Net 161.24 is 2 x 21.37 + 118.5 = 42.74 + 118.5. VAT and gross stay 0 and the supplier
        ' name stays Nothing, since only the short name is set.
        Naglowek(d, Nothing, "1181452946", "FV/24/AB/0029661", New Date(2024, 3, 19), New Date(2024, 3, 19), 161.24, 0, 0)
        Assert.Equal("InterCars", d.Naglowek.Podmiot.Akronim)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "OC 90", Nothing, "Filtr oleju Mahle OC 90", 2, 21.37, "23")
        Pozycja(d.Pozycje(1), "BP-1234", Nothing, "Klocki hamulcowe przód komplet", 1, 118.5, "23")
        Assert.Equal("MAH-OC90", d.Pozycje(0).NrKatalogowy)
    End Sub

    <Fact>
    Public Sub Colop_czyta_probke_Colop_i_PGP()
        ' PGP (xml) uses this parser too.
        Dim d = Jeden(Wczytaj("Colop", "colop.xml", Function(t) Colop(t, False)))
        ' Net 501.6 is 12 x 27.8 + 30 x 5.6 = 333.6 + 168. Two list entries share this parser and
        ' sample, so both depend on this test.
        Naglowek(d, "Colop Polska Sp. z o.o.", "7251902330", "FS/1420/24", New Date(2024, 3, 7), New Date(2024, 3, 6), 501.6, 115.37, 616.97)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "COL-P20", "5901234002226", "Pieczątka Printer 20 czarna", 12, 27.8, "23")
        Pozycja(d.Pozycje(1), "COL-E20", "5901234002394", "Wkład E/20 czarny", 30, 5.6, "23")
    End Sub

    <Fact>
    Public Sub Optima_czyta_probke()
        Dim d = Jeden(Wczytaj("Optima (xml)", "optima.xml", Function(t) Optima(t, False)))
        ' Net 709.5 is 100 x 3.86 + 20 x 14.2 + 50 x 0.79 = 386 + 284 + 39.5. Three lines check
        ' that line order is kept.
        Naglowek(d, "Hurtownia Elektryczna Volt Sp. z o.o.", "8721004653", "FA/331/2024", New Date(2024, 3, 22), New Date(2024, 3, 21), 709.5, 163.19, 872.69)
        Assert.Equal(3, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "YDY-3X25", "5901234002462", "Przewód YDY 3x2,5 mm2 450/750 V", 100, 3.86, "23")
        Pozycja(d.Pozycje(1), "GN-2X-BI", "5901234002530", "Gniazdo podwójne z uziemieniem białe", 20, 14.2, "23")
        Pozycja(d.Pozycje(2), "PUSZ-60", "5901234002608", "Puszka instalacyjna podtynkowa fi 60", 50, 0.79, "23")
    End Sub

    <Fact>
    Public Sub Kamsoft_XML_laczy_pozycje_z_towarami_i_dostawca()
        Dim d = Jeden(Wczytaj("Kamsoft_XML", "kamsoft.xml", Function(t) Kamsoft_XML(t, False)))
        ' Net 137 is 20 x 3.15 + 10 x 7.4 = 63 + 74. At 8 % that gives VAT 10.96 and gross 147.96.
        ' The supplier's address is joined from the supplier part of the file.
        Naglowek(d, "Hurtownia Farmaceutyczna Medicus Sp. z o.o.", "5270103391", "FV/HF/24/03/1187", New Date(2024, 3, 25), New Date(2024, 3, 25), 137, 10.96, 147.96)
        Assert.Equal("ul. Lekarska 4", d.Naglowek.Podmiot.Adres)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "77145", "5909999000129", "Paracetamol 500 mg 24 tabl.", 20, 3.15, "8")
        Pozycja(d.Pozycje(1), "80512", "5909999000297", "Witamina C 200 mg 60 tabl.", 10, 7.4, "8")
    End Sub

    <Fact>
    Public Sub Kamsoft_XML_daje_kazdej_fakturze_osobny_dokument()
        ' The invoice repeated under another number: each one keeps its own two lines and the seeded symbol.
        Dim Dokumenty = Wczytaj("Kamsoft_XML", "kamsoft.xml", Function(t) Kamsoft_XML(t.Replace("</faktury>", t.Substring(t.IndexOf("<faktura>"), t.IndexOf("</faktury>") - t.IndexOf("<faktura>")).Replace("1187", "1190") & "</faktury>"), False))
        Assert.Equal(2, Dokumenty.Count)
        Assert.Equal("FV/HF/24/03/1190", Dokumenty(1).Naglowek.NumerObcy)
        Assert.Equal(2, Dokumenty(1).Pozycje.Length)
        Assert.Equal(Dokumenty(0).Naglowek.DDf_Symbol, Dokumenty(1).Naglowek.DDf_Symbol)
    End Sub

    <Fact>
    Public Sub Kamsoft_XML_czyta_stawke_VAT_z_kropka()
        Dim d = Jeden(Wczytaj("Kamsoft_XML", "kamsoft.xml", Function(t) Kamsoft_XML(t.Replace("<stawka-vat>8<", "<stawka-vat>8.00<"), False)))
        ' Only the tags that hold exactly "8" are widened to "8.00". The parser must strip the
        ' zero decimals back to "8".
        Assert.Equal("8", d.Pozycje(0).StawkaVAT)
    End Sub

    <Fact>
    Public Sub Kamsoft_XML_bierze_dostawce_z_biezacego_pliku()
        ' A later file whose supplier has the same id as in an earlier one.
        Wczytaj("Kamsoft_XML", "kamsoft.xml", Function(t) Kamsoft_XML(t, False))
        ' The first read's documents are thrown away. It only leaves behind whatever supplier
        ' state the parser keeps between calls. The second read changes the supplier's name but
        ' not its id and must report the new name, so data from an earlier file may not override
        ' the current one.
        Dim d = Jeden(Wczytaj("Kamsoft_XML", "kamsoft.xml", Function(t) Kamsoft_XML(t.Replace("Medicus", "Galen"), False)))
        Assert.Equal("Hurtownia Farmaceutyczna Galen Sp. z o.o.", d.Naglowek.Podmiot.Nazwa)
    End Sub

    <Fact>
    Public Sub Polcan_czyta_probke()
        Dim d = Jeden(Wczytaj("Polcan (xml)", "polcan.xml", Function(t) Polcan(t, False)))
        ' Net 460.6 is 8 x 32.9 + 12 x 16.45 = 263.2 + 197.4.
        Naglowek(d, "Polcan Sp. z o.o.", "6340127754", "PC/FV/2024/00871", New Date(2024, 3, 4), New Date(2024, 3, 4), 460.6, 105.94, 566.54)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "PC-KLEJ-25", "5901234002776", "Klej do płytek elastyczny 25 kg", 8, 32.9, "23")
        Pozycja(d.Pozycje(1), "PC-FUG-5", "5901234002844", "Fuga cementowa szara 5 kg", 12, 16.45, "23")
    End Sub

    <Fact>
    Public Sub ZIAJA_XML_czyta_probke()
        ' One document date serves as issue and sale date; the file gives the net total only and no codes.
        Dim d = Jeden(Wczytaj("ZIAJA (xml)", "ziaja.xml", Function(t) ZIAJA_XML(t, False)))
        ' Net 347.4 is 36 x 4.85 + 24 x 7.2 = 174.6 + 172.8. VAT and gross are expected 0. The
        ' codes are Nothing and the EAN identifies the lines.
        Naglowek(d, "ZIAJA", "5842138753", "FV/ZJ/24/02241", New Date(2024, 3, 1), New Date(2024, 3, 1), 347.4, 0, 0)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), Nothing, "5900116023458", "Krem do rąk z oliwą 100 ml", 36, 4.85, "23")
        Pozycja(d.Pozycje(1), Nothing, "5900116023526", "Żel pod prysznic kozie mleko 500 ml", 24, 7.2, "23")
    End Sub

    <Fact>
    Public Sub E_Smart_Digital_Media_czyta_probke()
        ' NAZWACD continues NAZWA; VAT is gross minus net.
        Dim d = Jeden(Wczytaj("E-Smart Digital Media S.A.", "esmart.xml", Function(t) E_Smart_Digital_Media(t, False)))
        ' Net 434 is 10 x 22.5 + 5 x 41.8 = 225 + 209. VAT 99.82 is gross 533.82 minus net. The
        ' first line's name is the two name fields joined.
        Naglowek(d, "E-Smart Digital Media S.A.", "6762281331", "FS/2024/03/0912", New Date(2024, 3, 26), New Date(2024, 3, 26), 434, 99.82, 533.82)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "ES-HDMI-2M", "5901234002912", "Kabel HDMI 2.1 8K 2 m w oplocie nylonowym", 10, 22.5, "23")
        Pozycja(d.Pozycje(1), "ES-ADP-USBC", "5901234003070", "Adapter USB-C na HDMI 4K", 5, 41.8, "23")
    End Sub

    <Fact>
    Public Sub Press_Glass_czyta_probke_w_Windows_1250()
        ' The name joins Opis and Opis1 and the code is its CRC32; a price may have a decimal point.
        Dim d = Jeden(Wczytaj("Press Glass sp. z o.o.", "press_glass.xml", Function(t) Press_Glass(t, False)))
        ' Net 6953 is 4 x 1245 + 2 x 986.5 = 4980 + 1973.
        Naglowek(d, "PRESS GLASS SA", "7792374517", "FS/PG/24/017734", New Date(2024, 3, 28), New Date(2024, 3, 27), 6953, 1599.19, 8552.19)
        Assert.Equal("ul. Kościuszki 10", d.Naglowek.Podmiot.Adres)
        Assert.Equal(2, d.Pozycje.Length)
        ' The expected code is produced by the same CRC32 helper over the UTF-8 name, with each
        ' '-' of its text form turned into '#'. The test does not fix the value itself, so both
        ' sides follow any change in the helper.
        Pozycja(d.Pozycje(0), JK_CRC32_Oddaj("Pakiet szybowy 4/16/4 1200x1400", JK_CRC32_Module._Encoding_Enum.UTF8).ToString.Replace("-", "#"), "", "Pakiet szybowy 4/16/4 1200x1400", 4, 1245, "23")
        Pozycja(d.Pozycje(1), JK_CRC32_Oddaj("Pakiet szybowy 4/16/4/16/4 800x1200", JK_CRC32_Module._Encoding_Enum.UTF8).ToString.Replace("-", "#"), "", "Pakiet szybowy 4/16/4/16/4 800x1200", 2, 986.5, "23")
        ' Distinct names must give distinct codes, or the two lines would share one product code.
        Assert.NotEqual(d.Pozycje(0).KodTowaru, d.Pozycje(1).KodTowaru)
    End Sub

    <Fact>
    Public Sub Yawal_czyta_probke()
        ' A line is an order: its number is the name and its net amount (written 4380.00) the price.
        Dim d = Jeden(Wczytaj("Yawal S.A.", "yawal.xml", Function(t) Yawal(t, False)))
        ' Each line is one order with quantity 1, so net 5506.4 is 4380 + 1126.4. The code is the
        ' CRC32 text of the order number, built as in the previous test.
        Naglowek(d, "YAWAL S.A.", "8942953112", "FVS/24/04518", New Date(2024, 3, 15), New Date(2024, 3, 15), 5506.4, 1266.47, 6772.87)
        Assert.Equal("21-500", d.Naglowek.Podmiot.KodPocztowy)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), JK_CRC32_Oddaj("ZAM/2024/00871", JK_CRC32_Module._Encoding_Enum.UTF8).ToString.Replace("-", "#"), "", "ZAM/2024/00871", 1, 4380, "23")
        Pozycja(d.Pozycje(1), JK_CRC32_Oddaj("ZAM/2024/00902", JK_CRC32_Module._Encoding_Enum.UTF8).ToString.Replace("-", "#"), "", "ZAM/2024/00902", 1, 1126.4, "23")
    End Sub

    <Fact>
    Public Sub Peppol_eu_czyta_probke()
        ' The seller's item identification is taken as the EAN; the price is the line's net amount over its quantity.
        Dim d = Jeden(Wczytaj("Peppol_eu", "peppol.xml", Function(t) Peppol_eu(t, False)))
        ' The second price comes from a line net of 39.9 over quantity 3, giving 13.3. Net 328.9
        ' is 289 + 39.9. The code stays Nothing because the seller's identifier goes to EAN.
        Naglowek(d, "Nordic Tools AB Sp. z o.o.", "7251902330", "INV-2024-000731", New Date(2024, 3, 18), New Date(2024, 3, 18), 328.9, 75.65, 404.55)
        Assert.Equal("ul. Portowa 14", d.Naglowek.Podmiot.Adres)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), Nothing, "5901234003148", "Szlifierka kątowa 125 mm 900 W", 1, 289, "23")
        Pozycja(d.Pozycje(1), Nothing, "5901234003216", "Tarcza do cięcia stali 125x1,0 mm op. 10", 3, 13.3, "23")
    End Sub

    <Fact>
    Public Sub Decco_S_A__czyta_probke()
        ' The price is the line's net value over its quantity; gross is the file's Kwota.
        Dim d = Jeden(Wczytaj("Decco S.A.", "decco.xml", Function(t) Decco_S_A_(t, False)))
        ' Net 368.4 is 12 x 18.4 + 24 x 6.15 = 220.8 + 147.6.
        Naglowek(d, "DECCO S.A.", "5213011728", "FV/DC/24/00614", New Date(2024, 3, 9), New Date(2024, 3, 9), 368.4, 84.73, 453.13)
        Assert.Equal("przelew", d.Naglowek.FormaPlat)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "DC-DON-30", Nothing, "Doniczka ceramiczna 30 cm antracyt", 12, 18.4, "23")
        Pozycja(d.Pozycje(1), "DC-OSL-15", Nothing, "Osłonka na doniczkę 15 cm biała", 24, 6.15, "23")
    End Sub

    <Fact>
    Public Sub Decco_S_A__indeksacja_konczy_na_netto_faktury()
        ' The rounded shares (16.7 + 16.7 + 66.7 %) of the surcharge IDX overshoot the net by 0.10.
        Dim Klucze = {"Czy indeksować ceny", "Kody towarów którymi indeksujemy ceny"}
        ' Both settings are saved before the change and restored in Finally, in the same order.
        ' Index pricing and its code list return to their previous values for other tests.
        Dim Poprzednie = Klucze.Select(Function(k) JK_Rejestry.Rejestr_Odczytaj(k, False)).ToArray
        JK_Rejestry.Rejestr_Zapisz(Klucze(0), "TAK", False)
        JK_Rejestry.Rejestr_Zapisz(Klucze(1), "IDX", False)
        Try
            Dim Xml = "<FAKTURA><POZYCJE>" & String.Concat({"A", "B", "C", "IDX"}.Zip({10, 10, 40, 100}, Function(k, n) "<POZYCJA><Kod>" & k & "</Kod><ILOSC>1</ILOSC><Netto>" & n & "</Netto></POZYCJA>")) & "</POZYCJE></FAKTURA>"
            ' The lambda ignores the sample text and parses the built XML instead. Four one-piece
            ' lines have nets 10, 10, 40 and 100. The surcharge is spread over the other three by
            ' shares 10/60, 10/60 and 40/60, rounded to 16.7, 16.7 and 66.7 %, which sum to 100.1
            ' %. The priced lines must still total exactly 160, the invoice net.
            Dim d = Jeden(Wczytaj("Decco S.A.", "decco.xml", Function(t) Decco_S_A_(Xml, False)))
            Assert.Equal(160, d.Pozycje.Sum(Function(p) p.Cena * p.Ilosc), 4)
        Finally
            JK_Rejestry.Rejestr_Zapisz(Klucze(0), Poprzednie(0), False)
            JK_Rejestry.Rejestr_Zapisz(Klucze(1), Poprzednie(1), False)
        End Try
    End Sub

    <Fact>
    Public Sub Faktura_XML_AR_czyta_probke()
        Dim d = Jeden(Wczytaj("Faktura_XML_AR (np. ARInvoices1000.xml)", "ar_invoices.xml", Function(t) Faktura_XML_AR(t, False)))
        ' Net 1916 is 1850 + 12 x 5.5 = 1850 + 66. Issue and sale dates differ here, so the two
        ' are not swapped.
        Naglowek(d, "Kuehne Logistics Polska Sp. z o.o.", "9512034484", "ARI-1000/2024", New Date(2024, 3, 31), New Date(2024, 3, 29), 1916, 440.68, 2356.68)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "FRT", Nothing, "Fracht drogowy Stryków - Poznań", 1, 1850, "23")
        Pozycja(d.Pozycje(1), "PAL", Nothing, "Wymiana palet EUR", 12, 5.5, "23")
        ' No unit element: the quantity gives no unit, so the product keeps its own.
        Assert.Null(d.Pozycje(1).JM)
        ' The flag value is compared exactly, so any change to how this parser sets it shows here.
        Assert.Equal(2, d.Pozycje(0).FlagaVAT)
    End Sub

    <Fact>
    Public Sub JPK_FA_v4_czyta_dwie_faktury_z_plikiem_dwoch_dokumentow()
        ' Rows are joined to their invoice by number; the net total is summed from the rows.
        Dim Dokumenty = Wczytaj("JPK_FA_v4", "jpk_fa.xml", Function(t) JPK_FA_v4(t, False))
        ' Net totals are summed per invoice from the rows joined to it: 20 x 6.9 + 10 x 8.45 = 138
        ' + 84.5 = 222.5, and 50 x 17.9 + 100 x 1.35 = 895 + 135 = 1030. VAT and gross are
        ' expected 0.
        Assert.Equal(2, Dokumenty.Count)
        Dim d = Dokumenty(0)
        Naglowek(d, "Hurtownia Zielona Dolina Sp. z o.o.", "7792374517", "FV 101/03/2024", New Date(2024, 3, 14), New Date(2024, 3, 13), 222.5, 0, 0)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), Nothing, Nothing, "Segregator A4 75 mm niebieski", 20, 6.9, "23")
        Pozycja(d.Pozycje(1), Nothing, Nothing, "Koszulki groszkowe A4 op. 100 szt.", 10, 8.45, "23")
        d = Dokumenty(1)
        Naglowek(d, "Hurtownia Zielona Dolina Sp. z o.o.", "7792374517", "FV 102/03/2024", New Date(2024, 3, 15), New Date(2024, 3, 15), 1030, 0, 0)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), Nothing, Nothing, "Papier ksero A4 80 g ryza 500 ark.", 50, 17.9, "23")
        Pozycja(d.Pozycje(1), Nothing, Nothing, "Długopis automatyczny niebieski", 100, 1.35, "23")
    End Sub

    <Fact>
    Public Sub TelForceOne_czyta_atrybuty_w_Windows_1250()
        Dim d = Jeden(Wczytaj("TelForceOne", "telforceone.xml", Function(t) TelForceOne(t, False)))
        ' Net 285 is 15 x 12.4 + 20 x 4.95 = 186 + 99, and VAT 65.55 is 23 % of it. The currency
        ' is read from an attribute like the other fields.
        Naglowek(d, "TelForceOne S.A.", "5270103391", "FVS/2024/03/04412", New Date(2024, 3, 23), New Date(2024, 3, 22), 285, 65.55, 350.55)
        Assert.Equal("PLN", d.Naglowek.Waluta)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "TF1-ETUI-A54", "5901234003384", "Etui książkowe do Galaxy A54 czarne", 15, 12.4, "23")
        Pozycja(d.Pozycje(1), "TF1-SZK-A54", "5901234003452", "Szkło hartowane 9H do Galaxy A54", 20, 4.95, "23")
    End Sub

#End Region

#Region "CSV, TXT, KT0 and EPP"

    <Fact>
    Public Sub Action_czyta_probke()
        ' The module's Action is qualified in full because the bare name would otherwise refer to
        ' System.Action. Net 339 is 4 x 42.5 + 10 x 16.9 = 170 + 169, and VAT 77.97 is 23 % of it.
        Dim d = Jeden(Wczytaj("Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)", "action.csv", Function(t) JK_Module_XML2OPT_PZ.Action(t, False)))
        Naglowek(d, "Action S.A.", "", "FA/ZA-24/00324263", New Date(2024, 3, 14), New Date(2024, 3, 14), 339, 77.97, 416.97)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "TON-HP-85A", "5901234003520", "Toner zamiennik HP 85A czarny", 4, 42.5, "23")
        Pozycja(d.Pozycje(1), "PAP-A4-500", "5901234003698", "Papier ksero A4 80 g 500 ark.", 10, 16.9, "23")
    End Sub

    <Fact>
    Public Sub ZIBI_czyta_probke()
        ' No number, no dates and no names in the file; every line is 23 %.
        Dim d = Jeden(Wczytaj("ZIBI (np. zibi.csv)", "zibi.csv", Function(t) ZIBI(t, False)))
        ' Both dates default to today. Net 118.2 is 12 x 3.45 + 6 x 12.8 = 41.4 + 76.8. VAT 27.186
        ' is 118.2 x 0.23 and gross 145.386 is their sum, each compared at two decimals.
        Naglowek(d, "ZIBI", "", "", Date.Today, Date.Today, 118.2, 27.186, 145.386)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "ZB-1001", "5901234003766", "", 12, 3.45, "23")
        Pozycja(d.Pozycje(1), "ZB-1002", "5901234003834", "", 6, 12.8, "23")
    End Sub

    <Fact>
    Public Sub ZIBI_nowy_czyta_probke()
        Dim d = Jeden(Wczytaj("ZIBI_nowy", "zibi_nowy.csv", Function(t) ZIBI_nowy(t, False)))
        ' Net 146.75 is 42 + 81 + 23.75. VAT 33.7525 is 146.75 x 0.23 and gross 180.5025 is their
        ' sum.
        Naglowek(d, "ZIBI", "", "", Date.Today, Date.Today, 146.75, 33.7525, 180.5025)
        Assert.Equal(3, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "ZN-2001", "5901234003902", "", 10, 4.2, "23")
        Pozycja(d.Pozycje(1), "ZN-2002", "5901234004060", "", 3, 27, "23")
        Pozycja(d.Pozycje(2), "ZN-2003", "5901234004138", "", 25, 0.95, "23")
    End Sub

    <Fact>
    Public Sub SEWERA_czyta_probke()
        Dim d = Jeden(Wczytaj("SEWERA (np. SEWERA 071819130709.csv)", "sewera.csv", Function(t) SEWERA(t, False)))
        Naglowek(d, "SEWERA", "9512034484", "FS/0719/2024", New Date(2024, 3, 13), New Date(2024, 3, 13), 450, 103.5, 553.5)
        Assert.Equal(New Date(2024, 4, 12), d.Naglowek.Termin)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "SW-PIA-750", "5901234004206", "Pianka montażowa 750 ml", 12, 18.2, "23")
        Pozycja(d.Pozycje(1), "SW-SIL-280", "5901234004374", "Silikon sanitarny biały 280 ml", 24, 9.65, "23")
        ' VAT follows the lines' rate, here 8 %.
        d = Jeden(Wczytaj("SEWERA (np. SEWERA 071819130709.csv)", "sewera.csv", Function(t) SEWERA(t.Replace(";23" & vbCr, ";8" & vbCr), False)))
        ' The replacement touches only rates that end a row before a carriage return, so every
        ' line becomes 8 %. Net stays 450 (218.4 + 231.6), VAT becomes 450 x 0.08 = 36 and gross
        ' 486.
        Assert.Equal(36, d.Naglowek.RazemVAT, 2)
        Assert.Equal(486, d.Naglowek.RazemBrutto, 2)
    End Sub

    <Fact>
    Public Sub TOPTEL_czyta_probke()
        Dim d = Jeden(Wczytaj("TOPTEL", "toptel.csv", Function(t) TOPTEL(t, False)))
        ' Net 276.8 is 10 x 14.9 + 6 x 21.3 = 149 + 127.8. VAT 63.664 is 23 % of it. The code is
        ' "" and the number is empty.
        Naglowek(d, "TOPTEL", "9451981163", "", Date.Today, Date.Today, 276.8, 63.664, 340.464)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "", "5901234004442", "Słuchawki douszne przewodowe USB-C", 10, 14.9, "23")
        Pozycja(d.Pozycje(1), "", "5901234004510", "Uchwyt samochodowy magnetyczny", 6, 21.3, "23")
        ' Without the closing line break the last line is still read.
        Assert.Equal(2, Jeden(Wczytaj("TOPTEL", "toptel.csv", Function(t) TOPTEL(t.TrimEnd, False))).Pozycje.Length)
    End Sub

    <Fact>
    Public Sub wFirma_csv_czyta_probke()
        Dim d = Jeden(Wczytaj("wFirma (np. zamowienie30271-2024.csv)", "wfirma.csv", Function(t) wFirma_csv(t, False)))
        ' Net 404.5 is 8 x 29 + 5 x 34.5 = 232 + 172.5. VAT 93.035 is 404.5 x 0.23. The code is
        ' Nothing, not "".
        Naglowek(d, "wFirma", "", "", Date.Today, Date.Today, 404.5, 93.035, 497.535)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), Nothing, "5901234004688", "Kubek termiczny 450 ml stalowy", 8, 29, "23")
        Pozycja(d.Pozycje(1), Nothing, "5901234004756", "Butelka filtrująca 600 ml", 5, 34.5, "23")
    End Sub

    <Fact>
    Public Sub wFirma_csv_czyta_ostatni_wiersz_bez_konca_linii()
        ' TrimEnd removes the final line break, so the last row must be accepted at the end of the
        ' text as well as before a line break.
        Dim d = Jeden(Wczytaj("wFirma (np. zamowienie30271-2024.csv)", "wfirma.csv", Function(t) wFirma_csv(t.TrimEnd(), False)))
        Assert.Equal(2, d.Pozycje.Length)
    End Sub

    <Fact>
    Public Sub DIFOX_csv_czyta_ostatni_wiersz_bez_konca_linii()
        Dim d = Jeden(Wczytaj("DIFOX (np. 74994405.csv)", "difox.csv", Function(t) DIFOX_csv(t.TrimEnd(), False)))
        Assert.Equal(3, d.Pozycje.Length)
        ' The net 920 shows that every line, the last unterminated one included, still counts:
        ' shipping 35 + 10 x 48.6 + 20 x 19.95 = 35 + 486 + 399.
        Assert.Equal(920, d.Naglowek.RazemNetto, 2)
    End Sub

    <Fact>
    Public Sub DIFOX_csv_dodaje_koszt_dostawy_i_pozycje()
        ' The first line is the order's header; its shipping cost becomes the first position.
        Dim d = Jeden(Wczytaj("DIFOX (np. 74994405.csv)", "difox.csv", Function(t) DIFOX_csv(t, False)))
        ' Gross equals net because every line, the shipping cost included, carries rate "0". The
        ' tax number is kept apart from its two-letter country prefix.
        Naglowek(d, "DIFOX Vertriebs GmbH", "134155048", "74994405", New Date(2024, 3, 11), New Date(2024, 3, 11), 920, 0, 920)
        Assert.Equal("DE", d.Naglowek.Podmiot.NipKraj)
        Assert.Equal("EUR", d.Naglowek.Waluta)
        Assert.Equal(3, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "Dostawa", "", "Koszt dostawy", 1, 35, "0")
        Pozycja(d.Pozycje(1), "DX-204511", "5901234004824", "Powerbank 10000 mAh USB-C PD 20W", 10, 48.6, "0")
        Pozycja(d.Pozycje(2), "DX-204733", "5901234004992", "Kabel USB-C - Lightning 1 m MFi", 20, 19.95, "0")
    End Sub

    <Fact>
    Public Sub Eurocash_TXT_bierze_numer_z_nazwy_pliku()
        ' The file name is passed alongside the text. The expected number is that name without its
        ' extension, while the dates fall back to today.
        Dim d = Jeden(Wczytaj("Eurocash_TXT", "FE24031500125.txt", Function(t) Eurocash_TXT(t, "FE24031500125.txt", False)))
        Naglowek(d, "Eurocash S.A.", "7791906082", "FE24031500125", Date.Today, Date.Today, 77.16, 3.72, 80.88)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "", "5901234005050", "Woda źródlana niegazowana 1,5 l", 24, 1.29, "5")
        Pozycja(d.Pozycje(1), "", "5901234005128", "Sok jabłkowy 100% 1 l", 12, 3.85, "5")
    End Sub

    <Fact>
    Public Sub Rejs_Sp_zoo_CSV_czyta_UTF_16_i_numer_z_nazwy_pliku()
        ' The sample is decoded as UTF-16 through Kodowanie. The number is the file name without
        ' '.csv'.
        Dim d = Jeden(Wczytaj("Rejs Sp. z o.o. (csv)", "FS_2024_03_0457.csv", Function(t) Rejs_Sp_zoo_CSV(t, "FS_2024_03_0457.csv", False)))
        Naglowek(d, "Rejs Spółka z o.o.", "8921404630", "FS_2024_03_0457", Date.Today, Date.Today, 628, 144.42, 772.42)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "REJ-4410", "", "Lina cumownicza 12 mm 15 m", 2, 185, "23")
        Pozycja(d.Pozycje(1), "REJ-5120", "", "Odbijacz burtowy 15x58 cm", 4, 64.5, "23")
    End Sub

    <Fact>
    Public Sub MATRIX_PL_SA_HANDEL_2001_HANDEL_v3_22_czyta_probke_Komputronik_i_MATRIX()
        ' Shared by Komputronik S.A. and 'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22.
        Dim d = Jeden(Wczytaj("Komputronik S.A. (np. FV-321000_2017_10_10100.txt)", "matrix_handel.txt", Function(t) MATRIX_PL_SA_HANDEL_2001_HANDEL_v3_22(t, False)))
        Naglowek(d, "Komputronik S.A.", "9720901948", "FV-321000/2024/03/10100", New Date(2024, 3, 10), New Date(2024, 3, 9), 476.7, 109.64, 586.34)
        Assert.Equal("Wołczyńska 37 / 2", d.Naglowek.Podmiot.Adres)
        Assert.Equal("przelew 14 dni", d.Naglowek.FormaPlat)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "KMP-MYSZ-G305", Nothing, "Mysz bezprzewodowa G305 czarna", 3, 119, "23")
        Pozycja(d.Pozycje(1), "KMP-PODK-XL", Nothing, "Podkładka pod mysz XL 900x400", 3, 39.9, "23")
    End Sub

    <Fact>
    Public Sub CDC_TXT_czyta_probke()
        ' Tab-separated print: the header by field position, the names of the lines are not taken.
        Dim d = Jeden(Wczytaj("CDC (np. FV.txt)", "cdc_fv.txt", Function(t) CDC_TXT(t, False)))
        ' Net 327.4 is 6 x 24.9 + 2 x 89 = 149.4 + 178. The names are "", consistent with the line
        ' names not being taken.
        Naglowek(d, "CDC Sp. z o.o.", "5840233111", "FV/2024/03/00123", New Date(2024, 3, 15), New Date(2024, 3, 15), 327.4, 75.3, 402.7)
        Assert.Equal(New Date(2024, 3, 29), d.Naglowek.Termin)
        Assert.Equal("przelew", d.Naglowek.FormaPlat)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "CDC-TUSZ-302", Nothing, "", 6, 24.9, "23")
        Pozycja(d.Pozycje(1), "CDC-BEB-2", Nothing, "", 2, 89, "23")
        ' A file without the item column header: the file test answers False instead of throwing.
        Program.Wykonaj(Sub() Assert.False(CDC_TXT(File.ReadAllText(Path.Combine(Folder, "lis_pol.xml")), True)))
    End Sub

    <Fact>
    Public Sub Kamsoft_KT0_czyta_stale_kolumny()
        Dim d = Jeden(Wczytaj("Kamsoft_KT0", "kamsoft.kt0", Function(t) Kamsoft_KT0(t, False)))
        ' Net 220.8 is 30 x 4.62 + 12 x 6.85 = 138.6 + 82.2. The tax number is empty because this
        ' layout gives none.
        Naglowek(d, "Hurtownia Farmaceutyczna Medicus Sp. z o.o.", "", "FV/HF/24/03/1188", New Date(2024, 3, 25), New Date(2024, 3, 25), 220.8, 17.7, 238.5)
        Assert.Equal(New Date(2024, 4, 24), d.Naglowek.Termin)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "7714503", "5909999000365", "Ibuprofen 200 mg 20 tabl. powlekanych", 30, 4.62, "8")
        Pozycja(d.Pozycje(1), "8051207", "5909999000433", "Syrop prawoślazowy 125 ml", 12, 6.85, "8")
    End Sub

    <Fact>
    Public Sub Kamsoft_KT0_odrzuca_plik_bez_tabeli_pozycji()
        ' Another layout lacks the "-KSBLOZ" table: the file test answers False instead of throwing.
        Dim Wynik As Boolean = True
        Program.Form1()
        ' Wynik starts True, so if the delegate never ran the test would fail instead of passing
        ' by default.
        Program.Wykonaj(Sub() Wynik = Kamsoft_KT0(File.ReadAllText(Path.Combine(Folder, "lis_pol.xml")), True))
        Assert.False(Wynik)
    End Sub

    <Fact>
    Public Sub Subiekt_EPP_bierze_towary_z_sekcji_TOWARY()
        ' The lines take name, EAN and rate from the TOWARY section; the totals come from the lines.
        Dim d = Jeden(Wczytaj("Subiekt EPP", "subiekt.epp", Function(t) Subiekt_EPP(t, False)))
        ' Net 372.6 is 24 x 4.35 + 8 x 21.9 + 30 x 3.1 = 104.4 + 175.2 + 93. The city's Polish
        ' letters check the Windows-1250 decoding.
        Naglowek(d, "Hurtownia Chemii Gospodarczej HURTEX Sp. z o.o.", "7251902330", "FS 123/2024", New Date(2024, 3, 15), New Date(2024, 3, 15), 372.6, 85.62, 458.22)
        Assert.Equal("Łódź", d.Naglowek.Podmiot.Miasto)
        Assert.Equal(New Date(2024, 3, 29), d.Naglowek.Termin)
        Assert.Equal(3, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "HX-PLYN-1L", "5901234005296", "Płyn do naczyń cytrynowy 1 l", 24, 4.35, "23")
        Pozycja(d.Pozycje(1), "HX-PROSZ-3", "5901234005364", "Proszek do prania kolor 3 kg", 8, 21.9, "23")
        Pozycja(d.Pozycje(2), "HX-WOR-60", "5901234005432", "Worki na śmieci 60 l op. 50 szt.", 30, 3.1, "23")
    End Sub

    <Fact>
    Public Sub Subiekt_EPP_daje_kazdemu_dokumentowi_osobny()
        ' The document section repeated: the second document has its own three lines and totals.
        Dim Dokumenty = Wczytaj("Subiekt EPP", "subiekt.epp", Function(t)
                                                                 ' Od marks the document section and Koniec the
                                                                 ' contractors' dictionary that follows it. Copying
                                                                 ' Od..Koniec and inserting it at Koniec places the
                                                                 ' whole document section twice in a row. Both
                                                                 ' IndexOf calls assume the sample's CRLF line
                                                                 ' breaks; otherwise Substring throws.
                                                                 Dim Od = t.IndexOf("[NAGLOWEK]" & vbCrLf & """FS""")
                                                                 Dim Koniec = t.IndexOf("[NAGLOWEK]" & vbCrLf & """KONTRAHENCI""")
                                                                 Return Subiekt_EPP(t.Insert(Koniec, t.Substring(Od, Koniec - Od)), False)
                                                             End Function)
        Assert.Equal(2, Dokumenty.Count)
        Assert.Equal(3, Dokumenty(1).Pozycje.Length)
        Assert.Equal(372.6, Dokumenty(1).Naglowek.RazemNetto, 2)
    End Sub

    <Fact>
    Public Sub Subiekt_EPP_czyta_odmiany_probki()
        ' Only documents, no dictionary section: the lines keep the file's values.
        Dim d = Jeden(Wczytaj("Subiekt EPP", "subiekt.epp", Function(t) Subiekt_EPP(t.Remove(t.IndexOf(EPP_Sekcja("KONTRAHENCI"))), False)))
        ' With every dictionary section cut off, a line keeps its code as its name and gets "" as
        ' its EAN.
        Pozycja(d.Pozycje(0), "HX-PLYN-1L", "", "HX-PLYN-1L", 24, 4.35, "23")
        ' A comma inside the issuer's address in [INFO] moves no later field.
        d = Jeden(Wczytaj("Subiekt EPP", "subiekt.epp", Function(t) Subiekt_EPP(t.Replace("Piotrkowska 120", "Piotrkowska 120, lok. 5"), False)))
        ' The comma added inside the address must not shift the fields after it, so the tax number
        ' stays where it was.
        Assert.Equal("ul. Piotrkowska 120, lok. 5", d.Naglowek.Podmiot.Adres)
        Assert.Equal("7251902330", d.Naglowek.Podmiot.Nip)
        ' TOWARY as the last section still names the lines.
        d = Jeden(Wczytaj("Subiekt EPP", "subiekt.epp", Function(t) Subiekt_EPP(t.Remove(t.IndexOf(EPP_Sekcja("CENNIK"))), False)))
        ' Everything from the price list onward is cut off, so products end the file. The reader
        ' must still close the section at the end of the text.
        Assert.Equal("Płyn do naczyń cytrynowy 1 l", d.Pozycje(0).Nazwa)
        ' Version 1.05.1 names the lines from TOWARY too.
        d = Jeden(Wczytaj("Subiekt EPP", "subiekt.epp", Function(t) Subiekt_EPP(t.Replace("""1.11"",3,1250,""Subiekt GT""", """1.05.1"",3,1250,""IdoSell Shop"""), False)))
        ' Only the version and exporter fields of the info line change. The product names must
        ' still be found.
        Assert.Equal("Płyn do naczyń cytrynowy 1 l", d.Pozycje(0).Nazwa)
    End Sub

    <Fact>
    Public Sub Subiekt_EPP_sekcja_konczy_sie_na_najblizszym_naglowku()
        Dim Probka = File.ReadAllText(Path.Combine(Folder, "subiekt.epp"), Kodowanie("Subiekt EPP"))
        ' A dictionary header is appended after the last section, so TOWARY and the price list are
        ' followed by an unrelated section.
        Dim Grupy = Probka & EPP_Sekcja("GRUPYKONTRAHENTOW") & vbCrLf
        ' KONTRAHENCI as the last section; a section listed earlier placed after TOWARY.
        For Each t In {Probka.Remove(Probka.IndexOf(EPP_Sekcja("TOWARY"))), Grupy}
            ' Both texts must yield exactly one contractor code, in order. A reader that runs past
            ' the next header, or fails at the end of the text, would return more or none.
            Assert.Equal({"ZIELDOL"}, Czytaj_EPP(Of Podmioty_Class)("EPP_Kontrahenci_Rozpoznaj", t).Podmioty.Select(Function(p) p.Kod))
        Next
        ' The CENNIK rows after TOWARY are no products.
        Assert.Equal(3, Czytaj_EPP(Of Towary_Class)("EPP_Towary_Rozpoznaj", Grupy).Towary.Count)
        ' Without TOWARY, or from an exporter of unknown layout, no product is read.
        Dim i = Probka.IndexOf(EPP_Sekcja("TOWARY"))
        ' The text from the products header up to the price list header is removed. No entry may
        ' then carry a product code.
        Assert.DoesNotContain(Czytaj_EPP(Of Towary_Class)("EPP_Towary_Rozpoznaj", Probka.Remove(i, Probka.IndexOf(EPP_Sekcja("CENNIK")) - i)).Towary, Function(x) x.KodTowaru IsNot Nothing)
        ' Renaming the exporter in the info line must leave the product list empty.
        Assert.Empty(Czytaj_EPP(Of Towary_Class)("EPP_Towary_Rozpoznaj", Probka.Replace("Subiekt GT", "Inny program")).Towary)
    End Sub

    ''' <summary>The header of an EPP dictionary section.</summary>
    Private Shared Function EPP_Sekcja(Nazwa As String) As String
        ' Builds the exact header text, CRLF included. It must match the sample's line endings, or
        ' IndexOf returns -1 and the callers' Remove or Substring throws.
        Return "[NAGLOWEK]" & vbCrLf & """" & Nazwa & """"
    End Function

    ''' <summary>Runs the module's private EPP section reader on the text, on the forms' thread.</summary>
    Private Shared Function Czytaj_EPP(Of T)(Funkcja As String, Tekst As String) As T
        Dim Wynik As T = Nothing
        ' The reader is private, so it is looked up by name as a static non-public method. A
        ' renamed method makes GetMethod return Nothing and this line throw. The result is
        ' converted to T on assignment.
        Program.Wykonaj(Sub() Wynik = GetType(JK_Module_XML2OPT_PZ).GetMethod(Funkcja, BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, {Tekst}))
        Return Wynik
    End Function

#End Region

#Region "Excel"

    <Fact>
    Public Sub Beck_Heun_xls_dzieli_wiersze_na_zamowienia()
        ' Rows of one Belegnr. make one document; a row without Nr. continues the line's description.
        Dim Dokumenty = Wczytaj_XLS("Beck+Heun", "beck_heun.xlsx", Function(p) Beck_Heun_xls(p, False))
        ' Rows are grouped by their order number, giving two documents. The issue date is today
        ' and the sale date comes from the rows, compared in full, not only by day.
        Assert.Equal(2, Dokumenty.Count)
        Dim d = Dokumenty(0)
        Assert.Equal("AU-240311", d.Naglowek.NumerObcy)
        Assert.Equal("D10452", d.Naglowek.Podmiot.Akronim)
        Assert.Equal("EUR", d.Naglowek.Waluta)
        Assert.Equal(Date.Today, d.Naglowek.DataWystawienia.Date)
        Assert.Equal(New Date(2024, 3, 18), d.Naglowek.DataSprzedazy)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "46812", Nothing, "Rollladenkasten RG 20 1200 mm", 6, 48.5, "0")
        Pozycja(d.Pozycje(1), "46830", Nothing, "Führungsschiene Alu 65 mm 1500 mm", 12, 9.8, "0")
        ' Each continuation row's text is appended with a trailing line break, so the expected
        ' description ends with vbNewLine.
        Assert.Equal("KPos.:10000" & vbNewLine & "Farbe: anthrazit RAL 7016" & vbNewLine, d.Pozycje(0).Opis)
        d = Dokumenty(1)
        Assert.Equal("AU-240315", d.Naglowek.NumerObcy)
        Assert.Equal(New Date(2024, 3, 20), d.Naglowek.DataSprzedazy)
        Assert.Single(d.Pozycje)
        Pozycja(d.Pozycje(0), "47105", Nothing, "Revisionsdeckel RK 300", 4, 15.25, "0")
    End Sub

    <Fact>
    Public Sub Beck_Heun_xls_wiersz_bez_Belegnr_i_Nr_dopisuje_opis()
        ' The continuation row has a blank Belegnr. as well as a blank Nr.
        Dim d = Jeden(Wczytaj_XLS("Beck+Heun", "beck_heun_ciag.xlsx", Function(p) Beck_Heun_xls(p, False)))
        Assert.Single(d.Pozycje)
        ' The continuation row has no order number either. It must still attach to the open line
        ' and not start a new document.
        Assert.Equal("KPos.:10000" & vbNewLine & "Farbe: anthrazit RAL 7016" & vbNewLine, d.Pozycje(0).Opis)
    End Sub

    <Fact>
    Public Sub Beck_Heun_xls_czyta_zamowienie_z_jednym_wierszem()
        ' Under the column names: the field-number row and a single order row.
        Dim d = Jeden(Wczytaj_XLS("Beck+Heun", "jeden_wiersz.xlsx", Function(p) Beck_Heun_xls(p, False)))
        ' With only one order row under the column names and field numbers, the row must not be
        ' taken for a header.
        Pozycja(d.Pozycje(0), "46812", Nothing, "Rollladenkasten RG 20 1200 mm", 6, 48.5, "0")
    End Sub

    <Theory>
    <InlineData("teknomet_sprzedaz.xlsx")>
    <InlineData("teknomet_sprzedaz.xls")>
    Public Sub TEKNOMET_Sprzedaz_xls_laczy_naglowek_z_wierszami(Plik As String)
        ' The same workbook saved as Excel 2007 and as Excel 97-2003: the library reads both kinds.
        Dim d = Jeden(Wczytaj_XLS("TEKNOMET_Sprzedaz_xls", Plik, Function(p) TEKNOMET_Sprzedaz_xls(p, False)))
        ' The same assertions run for both workbook kinds. Totals are expected 0, so this parser
        ' leaves them unset. Symbol, kind and type are asserted below because Wczytaj_XLS does not
        ' seed them for this format.
        Naglowek(d, "Zakład Mechaniczny Bolmet Sp. z o.o.", "5213011728", "FS/24/00318", New Date(2024, 3, 19), New Date(2024, 3, 18), 0, 0, 0)
        Assert.Equal("FS", d.Naglowek.DDf_Symbol)
        Assert.Equal(302000, d.Naglowek.RodzajDokumentu)
        Assert.Equal(302, d.Naglowek.TypDokumentu)
        Assert.Equal(New Date(2024, 4, 18), d.Naglowek.Termin)
        Assert.Equal("K00412", d.Naglowek.Podmiot.Akronim)
        Assert.Equal("Kalisz", d.Naglowek.Podmiot.Miasto)
        Assert.Equal(3, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "PR-40X40X3", Nothing, "Profil stalowy zamknięty 40x40x3 mm", 120, 18.4, "23")
        Pozycja(d.Pozycje(1), "BL-2-1250", Nothing, "Blacha stalowa czarna 2 mm 1250x2500", 6, 312, "23")
        Pozycja(d.Pozycje(2), "US-CIEC", Nothing, "Usługa cięcia na wymiar", 1, 150, "23")
    End Sub

    <Fact>
    Public Sub TEKNOMET_Zakup_xls_czyta_dwa_dokumenty()
        ' The row under the column names (field numbers) is skipped. The line's code is taken from
        ' the "Typ" column and its name from "Nr".
        Dim Dokumenty = Wczytaj_XLS("TEKNOMET_Zakup_xls", "teknomet_zakup.xlsx", Function(p) TEKNOMET_Zakup_xls(p, False))
        ' Two purchase invoices come from one workbook. The internal document number is kept apart
        ' from the supplier's number.
        Assert.Equal(2, Dokumenty.Count)
        Dim d = Dokumenty(0)
        Naglowek(d, "Stalprofil Hurtownia Stali Sp. z o.o.", "6340127754", "FV/2024/03/771", New Date(2024, 3, 12), New Date(2024, 3, 12), 0, 0, 0)
        Assert.Equal("FZ/24/0031", d.Naglowek.NrDokumentu)
        Assert.Equal("FZ", d.Naglowek.DDf_Symbol)
        Assert.Equal(301000, d.Naglowek.RodzajDokumentu)
        Assert.Equal(301, d.Naglowek.TypDokumentu)
        Assert.Equal("D00077", d.Naglowek.Podmiot.Akronim)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "Towar", Nothing, "PR-40X40X3", 240, 14.2, "23")
        Pozycja(d.Pozycje(1), "Towar", Nothing, "PL-60X5", 90, 9.75, "23")
        d = Dokumenty(1)
        Assert.Equal("FV/2024/03/802", d.Naglowek.NumerObcy)
        Assert.Equal(2, d.Pozycje.Length)
        Pozycja(d.Pozycje(0), "Towar", Nothing, "BL-2-1250", 10, 251, "23")
        Pozycja(d.Pozycje(1), "Towar", Nothing, "RU-21-3", 60, 11.4, "23")
    End Sub

    <Fact>
    Public Sub TEKNOMET_Zakup_xls_czyta_jedna_fakture()
        ' The header sheet holds the field-number row and a single invoice.
        Dim d = Jeden(Wczytaj_XLS("TEKNOMET_Zakup_xls", "jeden_wiersz.xlsx", Function(p) TEKNOMET_Zakup_xls(p, False)))
        Assert.Equal("FV/2024/03/771", d.Naglowek.NumerObcy)
        ' Assert.Single also returns the only line, which is then checked in full.
        Pozycja(Assert.Single(d.Pozycje), "Towar", Nothing, "PR-40X40X3", 240, 14.2, "23")
    End Sub

    <Fact>
    Public Sub Dokument_SetValue_zmienia_pole_dokumentu()
        Dim d As New _Dokument
        ' The field is named by its text, so the setter must find it and convert the Boolean.
        d.SetValue(True, "Byl_juz_importowany")
        Assert.True(d.Byl_juz_importowany)
    End Sub

#End Region

#Region "Dispatchers: Form4 list and test mode, format numbers"

    ''' <summary>Each format of the list with its sample file.</summary>
    Private Shared ReadOnly Probki As New Dictionary(Of String, String) From {
        {"ABC DATA S.A. (np. INVOICE_RF91000.xml)", "abc_data.xml"},
        {"Max Computers Sp. z o.o. (np. eMV_171012_0017.xml)", "max_computers.xml"},
        {"Komputronik S.A. (np. FV-321000_2017_10_10100.txt)", "matrix_handel.txt"},
        {"'MATRIX.PL SA HANDEL © 2001' HANDEL v3.22 (np. np. FV-321000_2017_10_10100.txt)", "matrix_handel.txt"},
        {"AB SPÓŁKA AKCYJNA (np. I1720841.xml)", "ab.xml"},
        {"Incom Group S.A. (np. IGSP_166400.xml)", "incom_group.xml"},
        {"LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)", "lis_pol.xml"},
        {"PATIO DYSTRYBUCJA SP. Z O.O. (np. FA_5975_L_17.xml)", "patio_dystrybucja.xml"},
        {"MILAN Polska Sp. z o.o. (np. FA_5975_L_17.xml)", "patio_dystrybucja.xml"},
        {"Action S.A. (np. Faktura_FA_ZA-17_00324263_2017-11-21.csv)", "action.csv"},
        {"XML 1 (np. HAGER_invoice_DEMO.XML)", "xml1.xml"},
        {"VILMORIN GARDEN Sp. z o.o. (np. 01526A18.xml)", "vilmorin_garden.xml"},
        {"CENTRUM OGRODNICZE OSTASZEWO SP.Z.O.O (np. GJT_F.000876.18_20180122_1.xml)", "centrum_ostaszewo.xml"},
        {"XML 2 (np. 35660302.xml)", "xml2.xml"},
        {"AGCO Parts Division (np. T0134836.xml)", "agco.xml"},
        {"Pentel (np. 20190124_122006_5900001442302_INVOIC_FV11809608.xml)", "pentel.xml"},
        {"CDC (np. FV.txt)", "cdc_fv.txt"},
        {"ZIBI (np. zibi.csv)", "zibi.csv"},
        {"RAYAN (np. FS_671_03_2019.xml)", "rayan.xml"},
        {"Rystor (np. FA_5975_L_17.xml)", "patio_dystrybucja.xml"},
        {"W.P.C. (np. FA_5975_L_17.xml)", "patio_dystrybucja.xml"},
        {"CDC (np. FV1904-00123.xml)", "patio_dystrybucja.xml"},
        {"Biurfol (np. Faktura_FS2019_2_H2_5.xml)", "patio_dystrybucja.xml"},
        {"Sarantis (np. fk_2310751961.xml)", "patio_dystrybucja.xml"},
        {"KLEKS (np. WZ-16.xml)", "kleks.xml"},
        {"SEWERA (np. SEWERA 071819130709.csv)", "sewera.csv"},
        {"Intercars (np.Order_2966 - 1.xml)", "intercars.xml"},
        {"Vaupe", "vaupe.xml"},
        {"Herlitz", "herlitz.xml"},
        {"Emerson", "emerson.xml"},
        {"Also", "also.xml"},
        {"ZIBI_nowy", "zibi_nowy.csv"},
        {"Colop", "colop.xml"},
        {"Kamsoft_XML", "kamsoft.xml"},
        {"Kamsoft_KT0", "kamsoft.kt0"},
        {"Eurocash_TXT", "FE24031500125.txt"},
        {"Polcan (xml)", "polcan.xml"},
        {"PGP (xml)", "colop.xml"},
        {"Optima (xml)", "optima.xml"},
        {"Rejs Sp. z o.o. (csv)", "FS_2024_03_0457.csv"},
        {"ZIAJA (xml)", "ziaja.xml"},
        {"Subiekt EPP", "subiekt.epp"},
        {"TOPTEL", "toptel.csv"},
        {"E-Smart Digital Media S.A.", "esmart.xml"},
        {"Press Glass sp. z o.o.", "press_glass.xml"},
        {"Yawal S.A.", "yawal.xml"},
        {"TRYUMF sp. z o. o.", "tryumf.xml"},
        {"BERTUS", "bertus.xml"},
        {"Peppol_eu", "peppol.xml"},
        {"SBS Sp. z o.o.", "sbs.xml"},
        {"Decco S.A.", "decco.xml"},
        {"Faktura_XML_AR (np. ARInvoices1000.xml)", "ar_invoices.xml"},
        {"JPK_FA_v4", "jpk_fa.xml"},
        {"TelForceOne", "telforceone.xml"},
        {"wFirma (np. zamowienie30271-2024.csv)", "wfirma.csv"},
        {"DIFOX (np. 74994405.csv)", "difox.csv"},
        {"Beck+Heun", "beck_heun.xlsx"},
        {"TEKNOMET_Sprzedaz_xls", "teknomet_sprzedaz.xlsx"},
        {"TEKNOMET_Zakup_xls", "teknomet_zakup.xlsx"}}

    ''' <summary>The format names of Form4's list, in its order.</summary>
    Private Shared Function Lista_Form4() As List(Of String)
        ' Opens Form4 on the forms' thread and returns its name column in grid order. The form is
        ' disposed when its list has been read.
        Dim Nazwy As New List(Of String)
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using f As New Form4
                                f.Wczytaj_Dane()
                                For Each r As DataGridViewRow In f.DGV.Rows
                                    Nazwy.Add(CStr(r.Cells("DGV_Formaty_Nazwa").Value))
                                Next
                            End Using
                        End Sub)
        Return Nazwy
    End Function

    <Fact>
    Public Sub Lista_Form4_i_lista_formatow_Form1_maja_te_same_nazwy()
        Dim Form4_Nazwy = Lista_Form4()
        ' The comparison is ordered. Probki must list the formats in exactly Form4's order, and
        ' every Form4 name must have a sample.
        Assert.Equal(Probki.Keys.ToList, Form4_Nazwy)
        Dim Combo As New List(Of String)
        Dim Okno = Program.Form1()
        Program.Wykonaj(Sub()
                            For Each o As Object In Okno.ComboBox_TypPliku.Items
                                Combo.Add(CStr(o))
                            Next
                        End Sub)
        ' An empty combo would make the next comparison pass trivially, since filtering by an
        ' empty list also gives an empty list.
        Assert.NotEmpty(Combo)
        ' The combo holds the formats switched on, in the same order and with the same names.
        Assert.Equal(Combo, Form4_Nazwy.Where(Function(n) Combo.Contains(n)).ToList)
    End Sub

    <Fact>
    Public Sub Oddaj_Numer_Formatu_daje_kazdemu_formatowi_inny_numer()
        ' The method is a private instance method of Form1, found by name and invoked on the
        ' running form.
        Dim Metoda = GetType(Form1).GetMethod("Oddaj_Numer_Formatu", BindingFlags.Instance Or BindingFlags.NonPublic)
        Dim Numery As New Dictionary(Of String, Integer)
        Dim f = Program.Form1()
        Program.Wykonaj(Sub()
                            For Each Nazwa In Probki.Keys
                                Numery(Nazwa) = CInt(Metoda.Invoke(f, {Nazwa}))
                            Next
                        End Sub)
        ' The numbers are stored with the mappings: the old ones stay, ZIBI_nowy gets the next free one.
        Assert.Equal(Enumerable.Range(0, 59).ToList, Numery.Values.OrderBy(Function(n) n).ToList)
        ' The 59 names get the numbers 0 to 58, each once. The format listed at position 31 is
        ' given 58, so every later entry sits one below its position: 31 instead of 32, and 56 and
        ' 57 for the last two.
        Assert.Equal(0, Numery("ABC DATA S.A. (np. INVOICE_RF91000.xml)"))
        Assert.Equal(6, Numery("LIS-POL Ewa Nowicka (np. D_FA_17_0811.xml)"))
        Assert.Equal(30, Numery("Also"))
        Assert.Equal(58, Numery("ZIBI_nowy"))
        Assert.Equal(31, Numery("Colop"))
        Assert.Equal(56, Numery("TEKNOMET_Sprzedaz_xls"))
        Assert.Equal(57, Numery("TEKNOMET_Zakup_xls"))
    End Sub

    <Fact>
    Public Sub Kazdy_format_wybrany_w_Form1_pokazuje_pozycje_probki_w_siatce()
        ' As a user: choose the format, click Wczytaj and pick the sample in the file dialog. The grid
        ' then shows the lines of the first document read.
        Dim Okno = Program.Form1()
        Dim Bledy As New List(Of String)
        Dim Poprzedni As Integer
        ' The current selection is saved so that Finally can select it again after the loop.
        Program.Wykonaj(Sub() Poprzedni = Okno.ComboBox_TypPliku.SelectedIndex)
        Try
            ' One format per action on the forms' thread: each file dialog is answered a second after it shows.
            For Each Nazwa In Probki.Keys
                Program.Wykonaj(Sub()
                                    ' Formats switched off are not in the combo and are skipped
                                    ' without counting as errors.
                                    If Not Okno.ComboBox_TypPliku.Items.Contains(Nazwa) Then Exit Sub
                                    Okno.ComboBox_TypPliku.SelectedItem = Nazwa
                                    Dim Komunikaty As List(Of String)
                                    ' The Okna given a path answers the file dialog with that
                                    ' sample. Its messages are taken before it is disposed.
                                    Using o As New Okna(Path.Combine(Folder, Probki(Nazwa)))
                                        Okno.Button_Wczytaj.PerformClick()
                                        Komunikaty = o.Komunikaty
                                    End Using
                                    ' Two known informational messages are ignored. Any other
                                    ' message counts as an error for that format.
                                    Dim Inne = Komunikaty.Where(Function(k) Not k.Contains("Pamiętaj, że 2 x klik") AndAlso Not k.Contains("Ilość wczytanych dokumentów")).ToList
                                    Dim Pozycje = If(JK_Dokumenty.Count > 0, JK_Dokumenty(0).Pozycje, Nothing)
                                    ' A format fails if it showed another message, read no
                                    ' document, or the grid row count differs from the first
                                    ' document's line count. Failures are collected so every
                                    ' format runs and all of them are reported together.
                                    If Inne.Count > 0 OrElse Pozycje Is Nothing OrElse Okno.DGV_Pozycje.Rows.Count <> Pozycje.Length Then
                                        Bledy.Add(Nazwa & ": " & Okno.DGV_Pozycje.Rows.Count & " w siatce " & String.Join(" / ", Inne))
                                    End If
                                End Sub)
            Next
        Finally
            ' Choosing a format again drops the loaded documents.
            Program.Wykonaj(Sub() Okno.ComboBox_TypPliku.SelectedIndex = Poprzedni)
        End Try
        ' The failures are joined with " | " so one run names every broken format.
        Assert.True(Bledy.Count = 0, String.Join(" | ", Bledy))
    End Sub

    <Fact>
    Public Sub Test_pliku_w_Form4_przyjmuje_probke_kazdego_formatu()
        ' Form4 reads the chosen file as UTF-8 and runs the row's parser with Czy_Test True; the
        ' Excel parsers get the file's path.
        Dim Testuj = GetType(Form4).GetMethod("Testuj_Plik", BindingFlags.Instance Or BindingFlags.NonPublic)
        ' Formats whose own sample is refused go to the first list. Formats that accept a sample
        ' of another layout go to the second.
        Dim Odrzucone As New List(Of String)
        Dim Przyjete_Cudze As New List(Of String)
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using f As New Form4
                                f.Wczytaj_Dane()
                                For Each r As DataGridViewRow In f.DGV.Rows
                                    Dim Nazwa = CStr(r.Cells("DGV_Formaty_Nazwa").Value)
                                    Dim Plik = Path.Combine(Folder, Probki(Nazwa))
                                    ' Every file is read as UTF-8, as Form4 reads it, whatever
                                    ' encoding the sample really uses.
                                    Dim Tekst = File.ReadAllText(Plik, Encoding.UTF8)
                                    ' The arguments are the text, the full path, the file name and
                                    ' the format name. The result is converted with CBool because
                                    ' Invoke returns Object.
                                    If Not CBool(Testuj.Invoke(f, {Tekst, Plik, Probki(Nazwa), Nazwa})) Then Odrzucone.Add(Nazwa)
                                Next
                                ' A sample of another layout is refused.
                                Dim Obcy = Path.Combine(Folder, "lis_pol.xml")
                                ' These four formats are given an XML sample of another layout and
                                ' must all refuse it.
                                For Each Nazwa In {"Beck+Heun", "TEKNOMET_Zakup_xls", "Optima (xml)", "Subiekt EPP"}
                                    If CBool(Testuj.Invoke(f, {File.ReadAllText(Obcy), Obcy, "lis_pol.xml", Nazwa})) Then Przyjete_Cudze.Add(Nazwa)
                                Next
                            End Using
                        End Sub)
        ' Every file is decoded as UTF-8, so the Windows-1250 CDC text loses its "Wartość netto" marker.
        Assert.Equal({"CDC (np. FV.txt)"}, Odrzucone)
        ' Only the one text format that loses its marker under UTF-8 decoding is expected among
        ' the refused formats. Any accepted foreign sample is listed in the failure text.
        Assert.True(Przyjete_Cudze.Count = 0, "Przyjęte cudze: " & String.Join(" | ", Przyjete_Cudze))
    End Sub

#End Region

End Class
