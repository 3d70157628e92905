Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Module_Optima

''' <summary>
''' The Optima stand-in through the library's Optima module, logged in as Form1 logs in (its own
''' company combo) and with objects built as the program builds them: a PZ with two lines, the
''' sample ZD turned into a PZ, a product, contractors found by NIP and created; then the errors
''' those jobs meet. Everything is read back with the library's Tabela_Select. What a test makes
''' has a code starting with BT and is removed again; the sample ZD is set back as it was.
''' </summary>
Public Class OptimaTests

#Region "Pomocnicze"

    ''' <summary>The login of Form1.Button_Zapisz_Click, with Form1's company combo; the company must be the program's database.</summary>
    Private Shared Function Zaloguj() As Boolean
        ' Form1's default instance is used, so the login reads the same company combo the running
        ' window shows. Program.Form1 must already have run on this thread for the combo to be
        ' filled.
        Dim Okno As JK_XML2OPT_PZ.Form1 = JK_XML2OPT_PZ.My.MyProject.Forms.Form1
        ' The selected company's value must equal the database that Module_JK_Tabele reads.
        ' Otherwise the Tabela_Select read-backs would look at a different database than the
        ' session writes to.
        Assert.Equal(Module_JK_Tabele.Connection_Baza.Database, CStr(Okno.ComboBox_Bazy_Wielofirmowosc.SelectedItem.value))
        ' Fills the module's JK_OPT_Login, which each test then uses for CreateSession. A failed
        ' login returns False and leaves the login Nothing, as Bledy_logowania_zapisu_i_pozycji
        ' shows with its own combo.
        Return JK_Bibliotekax_4.JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;HA", Okno.ComboBox_Bazy_Wielofirmowosc, New CDNBase.Application, JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Login, False, Nothing, False)
    End Function

    ''' <summary>Removes a document the test made, with its lines and links.</summary>
    Private Shared Sub Usun_Dokument(TrNID As Integer)
        ' Child rows go first: the document's lines, then its relation rows, then the header.
        ' Deleting the header first would leave lines and relations pointing at a TrNID that no
        ' longer exists.
        BazaTests.Wykonaj_SQL("CDN_Demo", "DELETE FROM CDN.TraElem WHERE TrE_TrNId = @p0", TrNID)
        ' Removes the relation rows whose TrR_FaId is this document, such as the links to the ZD
        ' it was aggregated from.
        BazaTests.Wykonaj_SQL("CDN_Demo", "DELETE FROM CDN.TraRelacje WHERE TrR_FaId = @p0", TrNID)
        BazaTests.Wykonaj_SQL("CDN_Demo", "DELETE FROM CDN.TraNag WHERE TrN_TrNID = @p0", TrNID)
    End Sub

    ''' <summary>
    ''' Formats a database number in the invariant culture with at most two decimals, so 9.80 gives
    ''' "9.8" and 720.00 gives "720". This lets a whole line be compared as one string array.
    ''' </summary>
    Private Shared Function Liczba(Wartosc As Object) As String
        Return CDec(Wartosc).ToString("0.##", Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the product codes of a document's lines, ordered by TrE_Lp so the array order
    ''' matches the entry order.
    ''' </summary>
    Private Shared Function Kody_Pozycji(TrNID As Integer) As String()
        Return Module_JK_Tabele.Tabela_Select("TrE_TwrKod", "CDN.TraElem", "TrE_TrNId = " & TrNID, "TrE_Lp").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray
    End Function

#End Region

    ''' <summary>Form1.Dodaj_PZ, a new document: header, supplier by code, two lines, one in an extra unit.</summary>
    <Fact>
    Public Sub PZ_z_dwoma_pozycjami_zapisany_i_odczytany()
        ' A fresh foreign number per run is the only key used to find the header again, so
        ' leftovers from earlier runs cannot match.
        Dim Numer_Obcy As String = BazaTests.Nowy_Kod("BT-FV/")
        ' While this stays 0 nothing was saved, and the Finally block skips cleanup.
        Dim TrNID As Integer = 0
        ' Shows Form1 and writes the connection settings once, before any login reads them.
        Program.Form1()
        Program.Wykonaj(Sub()
                            ' Okna answers every library message; the final Assert.Empty proves
                            ' the whole job raised none.
                            Using k As New Okna
                                Try
                                    Assert.True(Zaloguj())
                                    JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                                    Dim JK_Dok As CDNHlmn.DokumentHaMag = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").AddNew
                                    ' Single quotes are doubled before the code goes into the
                                    ' filter text, so a quote cannot end the literal early.
                                    Dim Podmiot_BUFOR As CDNHeal.Kontrahent = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod ='" & Replace("HURTPOL", "'", "''") & "'")
                                    JK_Dok.Rodzaj = 307000
                                    JK_Dok.TypDokumentu = 307
                                    JK_Dok.NumerObcy = Numer_Obcy
                                    JK_Dok.MagazynZrodlowyID = 1
                                    JK_Dok.Podmiot = Podmiot_BUFOR
                                    JK_Dok.DataDok = #11/25/2025#
                                    JK_Dok.DataSprzedazy = #11/25/2025#
                                    JK_Dok.DataWys = #11/24/2025#

                                    ' This line is given in an extra unit (OPAK). The read-back
                                    ' below shows 2 OPAK stored as 12 base units, so each OPAK
                                    ' counts as 6.
                                    Dim Kawa As CDNHlmn.ElementHaMag = JK_Dok.Elementy.AddNew
                                    Kawa.IloscJM = 2
                                    Kawa.TowarKod = "KAWA-ARAB-1KG"
                                    Kawa.JM = "OPAK"
                                    Kawa.IloscJM = 2
                                    Kawa.CenaT = 360
                                    ' No unit is set here; the read-back finds SZT, so the
                                    ' product's own unit is used. The VAT rates (23 here, 5 for
                                    ' the tea) likewise come from the products, since no line sets
                                    ' one.
                                    Dim Herbata As CDNHlmn.ElementHaMag = JK_Dok.Elementy.AddNew
                                    Herbata.IloscJM = 10
                                    Herbata.TowarKod = "HERB-CZARNA-100"
                                    Herbata.CenaT = 9.8
                                    JK_OPT_Sesja.Save()
                                    ' The ID is read after Save, so the Finally block can remove
                                    ' the document even if a later assert fails.
                                    TrNID = JK_Dok.ID

                                    ' The N'' literal keeps the foreign number as Unicode. Exactly
                                    ' one header must match it.
                                    Dim Naglowek As DataTable = Module_JK_Tabele.Tabela_Select("TrN_TrNID, TrN_NumerPelny, TrN_TypDokumentu, TrN_Bufor, TrN_PodID, TrN_MagZrdId, TrN_DataDok, TrN_RazemNetto, TrN_RazemBrutto", "CDN.TraNag", "TrN_NumerObcy = N'" & Numer_Obcy & "'")
                                    Assert.Equal(1, Naglowek.Rows.Count)
                                    Dim N As DataRow = Naglowek.Rows(0)
                                    Assert.Equal(TrNID, CInt(N("TrN_TrNID")))
                                    Assert.Equal(JK_Dok.NumerPelny, N("TrN_NumerPelny"))
                                    Assert.Matches("^PZ/\d+/2025$", CStr(N("TrN_NumerPelny")))
                                    Assert.Equal(307, CInt(N("TrN_TypDokumentu")))
                                    ' The new PZ stays in the buffer (TrN_Bufor 1), unlike the
                                    ' sample ZD, which is checked at Bufor 0.
                                    Assert.Equal(1, CInt(N("TrN_Bufor")))
                                    Assert.Equal(2, CInt(N("TrN_PodID")))
                                    Assert.Equal(1, CInt(N("TrN_MagZrdId")))
                                    Assert.Equal(#11/25/2025#, CDate(N("TrN_DataDok")))
                                    ' Net total is 2 × 360 = 720 for the coffee plus 10 × 9.8 = 98
                                    ' for the tea, giving 818.
                                    Assert.Equal(818D, CDec(N("TrN_RazemNetto")))
                                    ' Gross total is 720 × 1.23 = 885.6 plus 98 × 1.05 = 102.9,
                                    ' giving 988.5.
                                    Assert.Equal(988.5D, CDec(N("TrN_RazemBrutto")))

                                    Dim Pozycje As DataTable = Module_JK_Tabele.Tabela_Select("TrE_Lp, TrE_TwrKod, TrE_JM, TrE_IloscJM, TrE_Ilosc, TrE_CenaT, TrE_Stawka, TrE_WartoscNetto", "CDN.TraElem", "TrE_TrNId = " & TrNID, "TrE_Lp")
                                    Assert.Equal(2, Pozycje.Rows.Count)
                                    Dim P1 As DataRow = Pozycje.Rows(0), P2 As DataRow = Pozycje.Rows(1)
                                    Assert.Equal({"KAWA-ARAB-1KG", "OPAK", "2", "12", "360", "23", "720"},
                                                 {CStr(P1("TrE_TwrKod")), CStr(P1("TrE_JM")), Liczba(P1("TrE_IloscJM")), Liczba(P1("TrE_Ilosc")), Liczba(P1("TrE_CenaT")), Liczba(P1("TrE_Stawka")), Liczba(P1("TrE_WartoscNetto"))})
                                    Assert.Equal({"HERB-CZARNA-100", "SZT", "10", "10", "9.8", "5", "98"},
                                                 {CStr(P2("TrE_TwrKod")), CStr(P2("TrE_JM")), Liczba(P2("TrE_IloscJM")), Liczba(P2("TrE_Ilosc")), Liczba(P2("TrE_CenaT")), Liczba(P2("TrE_Stawka")), Liczba(P2("TrE_WartoscNetto"))})
                                    Assert.Empty(k.Komunikaty)
                                Finally
                                    If TrNID <> 0 Then Usun_Dokument(TrNID)
                                End Try
                            End Using
                        End Sub)
    End Sub

    ''' <summary>Form1.Dodaj_PZ with Czy_ZD: the approved sample ZD aggregated into a PZ, found also through the ZD's relations, then saved.</summary>
    <Fact>
    Public Sub AgregujDokumenty2_zamienia_ZD_na_PZ()
        Dim Numer_Obcy As String = BazaTests.Nowy_Kod("BT-ZD/")
        Dim JK_Dokument_PZ_TrnID As Integer = 0
        Dim pom_TrnID As Integer = 0
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using k As New Okna
                                Try
                                    ' Finds the sample ZD by its full number and type 309. Rows(0)
                                    ' throws if the sample data lacks it.
                                    pom_TrnID = CInt(Module_JK_Tabele.Tabela_Select("TrN_TrNID", "CDN.TraNag", "TrN_NumerPelny = 'ZD/1/2025' AND TrN_TypDokumentu = 309").Rows(0)(0))
                                    Assert.True(Zaloguj())
                                    JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                                    Dim JK_DokumentHaMag_ZD As CDNHlmn.DokumentHaMag = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").Item("TrN_TrNID = " & pom_TrnID & " ")
                                    ' Aggregation starts from a ZD that has left the buffer; Bufor
                                    ' must be 0.
                                    Assert.Equal(0, JK_DokumentHaMag_ZD.Bufor)
                                    Dim Agreguj_Wynik1, Agreguj_Wynik2 As Integer
                                    Dim SelectRS As ADODB.Recordset = JK_OPT_Sesja.CreateObject("ADODB.Recordset")
                                    ' The recordset holds one row with one ID column, the list of
                                    ' source documents for AgregujDokumenty2. 3, 4 and 1 are the
                                    ' ADO constants for a static cursor, batch optimistic locking
                                    ' and command text.
                                    SelectRS.Open(" select ID = " & pom_TrnID & " ", JK_OPT_Sesja.Connection, 3, 4, 1)
                                    Dim HaMag As CDNHlmn.SerwisHaMag = New CDNHlmn.SerwisHaMag
                                    ' Aggregates the listed ZD into a new document of type 307.
                                    ' The new document's ID comes back in JK_Dokument_PZ_TrnID,
                                    ' which must not be 0.
                                    HaMag.AgregujDokumenty2(JK_DokumentHaMag_ZD.TypDokumentu, SelectRS, 0, 307, Agreguj_Wynik1, Agreguj_Wynik2, JK_Dokument_PZ_TrnID)
                                    Assert.NotEqual(0, JK_Dokument_PZ_TrnID)

                                    ' The program's way when the ID comes back 0: the last relation of the ZD to a PZ.
                                    Dim RS2 As Object = JK_DokumentHaMag_ZD.Relacje.Recordset
                                    ' Keeps only the ZD's relations to type 307 documents.
                                    ' MoveLast then GetRows returns just the last such relation.
                                    RS2.Filter = " trr_trnid = " & JK_DokumentHaMag_ZD.ID & " and trr_fatyp = " & 307
                                    RS2.MoveLast()
                                    Dim rows As Object = RS2.GetRows
                                    ' GetRows yields a field-by-row array, so (4, 0) is the fifth
                                    ' field of that single row. It must equal the ID the
                                    ' aggregation returned.
                                    Assert.Equal(JK_Dokument_PZ_TrnID, DirectCast(DirectCast(rows, Object(,))(4, 0), Integer))

                                    ' The aggregated PZ is saved before it is reloaded by ID and
                                    ' given its warehouse, foreign number and numbering.
                                    JK_OPT_Sesja.Save()
                                    Dim JK_Dok As CDNHlmn.DokumentHaMag = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").Item("TrN_TrNID=" & JK_Dokument_PZ_TrnID)
                                    JK_Dok.MagazynZrodlowyID = 2
                                    JK_Dok.NumerObcy = Numer_Obcy
                                    Dim JK_NR As OP_KASBOLib.Numerator = JK_Dok.Numerator
                                    ' Numbering uses the active document definition with symbol
                                    ' PZ. Inactive definitions are excluded by DDf_Nieaktywna = 0.
                                    JK_NR.DefinicjaDokumentu = JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and DDf_Symbol='" & Replace("PZ", "'", "''") & "'")
                                    JK_OPT_Sesja.Save()

                                    Dim PZ As DataRow = Module_JK_Tabele.Tabela_Select("TrN_TypDokumentu, TrN_Bufor, TrN_NumerPelny, TrN_PodID, TrN_MagZrdId, TrN_RazemNetto", "CDN.TraNag", "TrN_NumerObcy = N'" & Numer_Obcy & "'").Rows(0)
                                    Assert.Equal(307, CInt(PZ("TrN_TypDokumentu")))
                                    Assert.Equal(1, CInt(PZ("TrN_Bufor")))
                                    Assert.Matches("^PZ/\d+/\d{4}$", CStr(PZ("TrN_NumerPelny")))
                                    Assert.Equal(2, CInt(PZ("TrN_PodID")))
                                    Assert.Equal(2, CInt(PZ("TrN_MagZrdId")))
                                    Assert.Equal(709D, CDec(PZ("TrN_RazemNetto")))
                                    Assert.Equal({"KAWA-ARAB-1KG", "HERB-CZARNA-100", "WODA-NGAZ-15"}, Kody_Pozycji(JK_Dokument_PZ_TrnID))
                                    ' After the conversion the ZD's TrN_ZwroconoCalaIlosc is 1.
                                    ' The Finally block sets it back to 0 so the next run finds
                                    ' the ZD as before.
                                    Assert.Equal(1, CInt(Module_JK_Tabele.Tabela_Select("TrN_ZwroconoCalaIlosc", "CDN.TraNag", "TrN_TrNID = " & pom_TrnID).Rows(0)(0)))
                                    ' The ZD itself is unchanged.
                                    Assert.Equal(3, Kody_Pozycji(pom_TrnID).Length)
                                    Assert.Empty(k.Komunikaty)
                                Finally
                                    If JK_Dokument_PZ_TrnID <> 0 Then Usun_Dokument(JK_Dokument_PZ_TrnID)
                                    ' Runs even when the PZ ID stayed 0, since the ZD flag may
                                    ' already have been changed.
                                    If pom_TrnID <> 0 Then BazaTests.Wykonaj_SQL("CDN_Demo", "UPDATE CDN.TraNag SET TrN_ZwroconoCalaIlosc = 0 WHERE TrN_TrNID = @p0", pom_TrnID)
                                End Try
                            End Using
                        End Sub)
    End Sub

    ''' <summary>Form31.Button_Zapisz_Click: a product filled and saved through CDN.Towary, its EAN in CDN.TwrEan.</summary>
    <Fact>
    Public Sub Towar_zapisany_przez_CDN_Towary_jest_w_Towary_i_TwrEan()
        Dim Kod As String = BazaTests.Nowy_Kod("BT-TWR-")
        ' The EAN is "590" plus ten digits from the clock, zero padded, 13 characters in all.
        ' Ticks ending in 0001234567 give 5900001234567.
        Dim EAN As String = "590" & (DateTime.Now.Ticks Mod 10000000000L).ToString("0000000000")
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using k As New Okna
                                Try
                                    Assert.True(Zaloguj())
                                    JK_OPT_Sesja = JK_OPT_Login.CreateSession
                                    Dim pa_towary As CDNTwrb1.Towary = JK_OPT_Sesja.CreateObject("CDN.Towary")
                                    Dim pa_towar As CDNTwrb1.Towar = pa_towary.AddNew
                                    pa_towar.EAN = EAN
                                    pa_towar.Kod = Kod
                                    pa_towar.Nazwa = "Próbny towar – żółty"
                                    pa_towar.Opis = ""
                                    pa_towar.Produkt = 0
                                    pa_towar.Typ = 1
                                    pa_towar.EdycjaOpisu = 1
                                    pa_towar.EdycjaNazwy = 1
                                    pa_towar.KodDostawcy = Kod & "-D"
                                    pa_towar.NumerKat = Kod & "-K"
                                    pa_towar.JM = "OPAK"
                                    pa_towar.Stawka = 8
                                    pa_towar.StawkaZak = 8
                                    pa_towar.Flaga = 2
                                    pa_towar.FlagaZak = 2
                                    ' Looks up the id of the GTU_01 JPK code. Rows(0) throws if
                                    ' that code is absent from CDN.KodyJPKV7.
                                    Dim _tab_GTU As DataTable = Module_JK_Tabele.Tabela_Select("KV7_KV7ID", "CDN.KodyJPKV7", "KV7_Kod = '" & "GTU_01".Trim.Replace("'", "''") & "'", "", False, 0)
                                    pa_towar.KV7ID = _tab_GTU.Rows(0)("KV7_KV7ID")
                                    pa_towar.TwGGIDNumer = "3"
                                    JK_OPT_Sesja.Save()
                                    ' The read-back below runs after logout and goes through
                                    ' Module_JK_Tabele, so it sees only what Save wrote to the
                                    ' database.
                                    JK_Module_Optima.Wylogowanie(Nothing, False)

                                    Dim Towar As DataTable = Module_JK_Tabele.Tabela_Select("Twr_TwrId, Twr_Nazwa, Twr_EAN, Twr_KodDostawcy, Twr_NumerKat, Twr_JM, Twr_Typ, Twr_Stawka, Twr_FlagaZak, Twr_KV7ID, Twr_TwGGIDNumer", "CDN.Towary", "Twr_Kod = N'" & Kod & "'")
                                    Assert.Equal(1, Towar.Rows.Count)
                                    Dim T As DataRow = Towar.Rows(0)
                                    Assert.Equal("Próbny towar – żółty", T("Twr_Nazwa"))
                                    Assert.Equal(EAN, T("Twr_EAN"))
                                    Assert.Equal(Kod & "-D", T("Twr_KodDostawcy"))
                                    Assert.Equal(Kod & "-K", T("Twr_NumerKat"))
                                    Assert.Equal("OPAK", T("Twr_JM"))
                                    Assert.Equal(1, CInt(T("Twr_Typ")))
                                    Assert.Equal(8D, CDec(T("Twr_Stawka")))
                                    Assert.Equal(2, CInt(T("Twr_FlagaZak")))
                                    Assert.Equal(CInt(_tab_GTU.Rows(0)(0)), CInt(T("Twr_KV7ID")))
                                    Assert.Equal(3, CInt(T("Twr_TwGGIDNumer")))
                                    ' Saving the product also writes one EAN row with the
                                    ' product's unit.
                                    Dim Eany As DataTable = Module_JK_Tabele.Tabela_Select("TwE_EAN, TwE_JM", "CDN.TwrEan", "TwE_TwrId = " & CInt(T("Twr_TwrId")))
                                    Assert.Equal(1, Eany.Rows.Count)
                                    Assert.Equal(EAN, Eany.Rows(0)("TwE_EAN"))
                                    Assert.Equal("OPAK", Eany.Rows(0)("TwE_JM"))
                                    Assert.Empty(k.Komunikaty)
                                Finally
                                    ' EAN rows are removed by product code before the product
                                    ' itself, so cleanup works even when no product ID was read.
                                    BazaTests.Wykonaj_SQL("CDN_Demo", "DELETE FROM CDN.TwrEan WHERE TwE_TwrId IN (SELECT Twr_TwrId FROM CDN.Towary WHERE Twr_Kod = @p0)", Kod)
                                    BazaTests.Wykonaj_SQL("CDN_Demo", "DELETE FROM CDN.Towary WHERE Twr_Kod = @p0", Kod)
                                End Try
                            End Using
                        End Sub)
    End Sub

    ''' <summary>
    ''' JK_OPT_Odszukaj_Kontrahenta as Form1.Dodaj_PZ calls it: a sample contractor found by its
    ''' NIP written in any way (hyphens, a country prefix), none created then; a missing one created
    ''' from the Podmiot with its address, and found by the next call instead of created again.
    ''' </summary>
    <Fact>
    Public Sub Kontrahent_odnaleziony_po_NIP_i_utworzony()
        Dim Kod As String = BazaTests.Nowy_Kod("BT-K-")
        ' Ten digits from the clock form a NIP that the sample data is unlikely to hold.
        Dim Cyfry As String = (DateTime.Now.Ticks Mod 10000000000L).ToString("0000000000")
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using k As New Okna
                                Try
                                    Assert.True(Zaloguj())
                                    JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                                    ' An empty filter counts every contractor; the count shows
                                    ' whether a lookup created one.
                                    Dim Liczba_Kontrahentow As Func(Of Integer) = Function() Module_JK_Tabele.Tabela_Select("Knt_KntId", "CDN.Kontrahenci", "").Rows.Count
                                    Dim Przed As Integer = Liczba_Kontrahentow()
                                    ' The fallback Podmiot has its own code, Kod & "-X". If a
                                    ' lookup wrongly created a contractor from it, the Finally
                                    ' block still deletes it.
                                    Dim Nie_Tworz As New JK_Struktury.Podmiot With {.Kod = Kod & "-X", .Nazwa = "Nie tworzyć"}
                                    ' The NIP is written with hyphens and must still find an
                                    ' existing sample contractor.
                                    Dim Hurtpol As CDNHeal.Kontrahent = JK_OPT_Odszukaj_Kontrahenta(JK_OPT_Login, JK_OPT_Sesja, "527-271-23-49", JK_OPT_Oddaj_Kontrahenta_Szukaj_po_Enum.Po_NIP,
                                                                                                   JK_OPT_Oddaj_Kontrahenta_akcja_jak_nie_ma_Enum.Stworz_Nowego, Nie_Tworz, True)
                                    Assert.Equal("HURTPOL", Hurtpol.Kod)
                                    ' A NIP with a country prefix must also match an existing
                                    ' contractor.
                                    Dim Werkzeug As CDNHeal.Kontrahent = JK_OPT_Odszukaj_Kontrahenta(JK_OPT_Login, JK_OPT_Sesja, "DE123456789", JK_OPT_Oddaj_Kontrahenta_Szukaj_po_Enum.Po_NIP,
                                                                                                    JK_OPT_Oddaj_Kontrahenta_akcja_jak_nie_ma_Enum.Stworz_Nowego, Nie_Tworz, True)
                                    Assert.Equal("WERKZEUG", Werkzeug.Kod)
                                    ' The count is unchanged, so neither lookup created anything,
                                    ' even with Stworz_Nowego set.
                                    Assert.Equal(Przed, Liczba_Kontrahentow())

                                    Dim Nowy_Podmiot_do_Optimy As JK_Struktury.Podmiot = New JK_Struktury.Podmiot
                                    Nowy_Podmiot_do_Optimy.Nazwa_rozbij_na_123("Testowa Firma Handlowa Sp. z o.o.")
                                    Nowy_Podmiot_do_Optimy.NIP_rozbij_na_NIP_i_kraj("PL" & Cyfry)
                                    Nowy_Podmiot_do_Optimy.PodmiotTyp = JK_Struktury.Podmiot._PodmiotTyp.Kontrahent
                                    Nowy_Podmiot_do_Optimy.Adres.Miasto = "Łódź"
                                    Nowy_Podmiot_do_Optimy.Adres.Ulica = "ul. Piotrkowska 1"
                                    Nowy_Podmiot_do_Optimy.Adres.KodPocztowy = "90-001"
                                    Nowy_Podmiot_do_Optimy.Kod = Kod
                                    Dim Nowy As CDNHeal.Kontrahent = JK_OPT_Odszukaj_Kontrahenta(JK_OPT_Login, JK_OPT_Sesja, "PL" & Cyfry, JK_OPT_Oddaj_Kontrahenta_Szukaj_po_Enum.Po_NIP,
                                                                                                JK_OPT_Oddaj_Kontrahenta_akcja_jak_nie_ma_Enum.Stworz_Nowego, Nowy_Podmiot_do_Optimy, True)
                                    Assert.Equal(Kod, Nowy.Kod)
                                    Dim Wiersz As DataRow = Module_JK_Tabele.Tabela_Select("Knt_KntId, Knt_Nazwa1, Knt_Nip, Knt_NipKraj, Knt_Miasto, Knt_Ulica, Knt_KodPocztowy", "CDN.Kontrahenci", "Knt_Kod = N'" & Kod & "'").Rows(0)
                                    Assert.Equal(Nowy.ID, CInt(Wiersz("Knt_KntId")))
                                    Assert.Equal({"Testowa Firma Handlowa Sp. z o.o.", Cyfry, "PL", "Łódź", "ul. Piotrkowska 1", "90-001"},
                                                 {CStr(Wiersz("Knt_Nazwa1")), CStr(Wiersz("Knt_Nip")), CStr(Wiersz("Knt_NipKraj")), CStr(Wiersz("Knt_Miasto")), CStr(Wiersz("Knt_Ulica")), CStr(Wiersz("Knt_KodPocztowy"))})

                                    ' The same NIP is written as "PL " plus 3 digits, a hyphen,
                                    ' then the remaining 7. Cyfry 0123456789 gives "PL
                                    ' 012-3456789". It must find the contractor just created.
                                    Dim Ponownie As CDNHeal.Kontrahent = JK_OPT_Odszukaj_Kontrahenta(JK_OPT_Login, JK_OPT_Sesja, "PL " & Cyfry.Substring(0, 3) & "-" & Cyfry.Substring(3), JK_OPT_Oddaj_Kontrahenta_Szukaj_po_Enum.Po_NIP,
                                                                                                    JK_OPT_Oddaj_Kontrahenta_akcja_jak_nie_ma_Enum.Stworz_Nowego, Nie_Tworz, True)
                                    Assert.Equal(Nowy.ID, Ponownie.ID)
                                    ' Exactly one contractor was added across all four calls.
                                    Assert.Equal(Przed + 1, Liczba_Kontrahentow())
                                    Assert.Empty(k.Komunikaty)
                                Finally
                                    ' Both the created code and the fallback code are deleted.
                                    BazaTests.Wykonaj_SQL("CDN_Demo", "DELETE FROM CDN.Kontrahenci WHERE Knt_Kod IN (@p0, @p1)", Kod, Kod & "-X")
                                End Try
                            End Using
                        End Sub)
    End Sub

    ''' <summary>
    ''' The errors the jobs above meet: a login to a company that does not exist is reported and
    ''' gives False; saving a product under a code that exists fails and writes nothing (Form31
    ''' catches it); a line given an unknown product code fails there (Form1.Dodaj_PZ catches it per line).
    ''' </summary>
    <Fact>
    Public Sub Bledy_logowania_zapisu_i_pozycji()
        Dim Kod As String = BazaTests.Nowy_Kod("BT-DUP-")
        Program.Form1()
        Program.Wykonaj(Sub()
                            Using k As New Okna
                                ' The combo holds a single item whose value names a database that
                                ' does not exist, so the login has to fail.
                                Dim Combo As New ComboBox
                                Combo.Items.Add(New JK_Wielofirmowosc_Module.Baza_Item With {.Akronim = "BRAK", .Value = "CDN_Brak_Takiej_Bazy"})
                                Combo.SelectedIndex = 0
                                Dim Login As Object = Nothing
                                ' A failed login returns False, leaves Login Nothing, and shows
                                ' exactly one library message with the title checked below.
                                Assert.False(JK_CDN_Logowanie_OPT("KB;HA", Combo, New CDNBase.Application, Login, False, Nothing, False))
                                Assert.Null(Login)
                                Assert.Single(k.Komunikaty)
                                Assert.Equal("Błąd logowania do Optimy", k.Tytuly(0))

                                ' A normal login still works after the failed one.
                                Assert.True(Zaloguj())
                                JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                                Dim Towar As CDNTwrb1.Towar = JK_OPT_Sesja.CreateObject("CDN.Towary").AddNew
                                ' This code already exists in the sample data, so Save must throw
                                ' a COMException.
                                Towar.Kod = "CUKIER-1KG"
                                Towar.Nazwa = Kod
                                Towar.EAN = "5909990000001"
                                Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() JK_OPT_Sesja.Save())
                                ' The name is the unique test code, so no row with it means the
                                ' failed Save wrote no product.
                                Assert.Equal(0, Module_JK_Tabele.Tabela_Select("Twr_TwrId", "CDN.Towary", "Twr_Nazwa = N'" & Kod & "'").Rows.Count)
                                ' No EAN row was written either.
                                Assert.Equal(0, Module_JK_Tabele.Tabela_Select("TwE_TwrId", "CDN.TwrEan", "TwE_EAN = '5909990000001'").Rows.Count)

                                Dim Dok As CDNHlmn.DokumentHaMag = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").AddNew
                                Dim Element As CDNHlmn.ElementHaMag = Dok.Elementy.AddNew
                                ' Setting an unknown product code on a line throws at once, before
                                ' any Save.
                                Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() Element.TowarKod = Kod)
                                ' Still only the login message: the COM errors raised no library
                                ' message.
                                Assert.Single(k.Komunikaty)
                            End Using
                        End Sub)
    End Sub

End Class
