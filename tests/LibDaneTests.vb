Imports System.IO
Imports JK_Bibliotekax_4
Imports Microsoft.Win32

''' <summary>
''' The library's settings, mapping rules, text helpers, Excel reader and company list.
''' Settings written here use keys of their own and are removed again.
''' </summary>
Public Class LibDaneTests

    Private Const Klucz_Testu As String = "LibDaneTests próba <ustawienie>"
    Private Const Klucz_Mapy As String = "LibDaneTests mapa <PCE^SZT#L^LITR>"

    ''' <summary>
    ''' Removes the setting under every product's key: the library's key is named by Application.ProductName as the
    ''' library sees it, which in the test runner is not the tests' own.
    ''' </summary>
    Private Shared Sub Usun_Ustawienie(Klucz As String)
        Using root As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\JK_Bibliotekax_4")
            For Each nazwa As String In root.GetSubKeyNames
                Using k As RegistryKey = root.OpenSubKey(nazwa, True)
                    k.DeleteValue(Klucz, False)
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub Ustawienie_daje_domyslna_zarejestrowanego_potem_zapisana_wartosc()
        ' Clears any value left by an earlier run, so the first read below can only come from the
        ' registered default.
        Usun_Ustawienie(Klucz_Testu)
        ' Registers the name as a switch with default Tak and choices Tak and Nie; while nothing
        ' is stored under a registered name, reads return this default.
        JK_Module1.MyApp_Par_Dodatkowe.AddNew(Klucz_Testu, "Tak", "Testy", JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        Try
            ' With nothing stored, the registered default Tak is returned.
            Assert.Equal("Tak", JK_Rejestry.Rejestr_Odczytaj(Klucz_Testu, False))
            ' A name that was never registered and never stored reads as an empty string.
            Assert.Equal("", JK_Rejestry.Rejestr_Odczytaj(Klucz_Testu & " niezarejestrowane"))
            ' The stored Nie now takes precedence over the registered default for every read that
            ' follows.
            JK_Rejestry.Rejestr_Zapisz(Klucz_Testu, "Nie", False)
            Assert.Equal("Nie", JK_Rejestry.Rejestr_Odczytaj(Klucz_Testu))
            ' A value is already stored, so the default passed here (Tak) does not replace it and
            ' Nie comes back.
            Assert.Equal("Nie", JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa(Klucz_Testu, "Tak"))
            ' Removes the stored value again while the name stays registered, to set up the case
            ' below.
            Usun_Ustawienie(Klucz_Testu)
            ' A missing value is written with the default given, even for a registered name.
            Assert.Equal("0", JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa(Klucz_Testu, "0"))
            ' The plain read now returns the written 0 rather than the registered Tak, which shows
            ' the default was stored.
            Assert.Equal("0", JK_Rejestry.Rejestr_Odczytaj(Klucz_Testu))
        Finally
            ' Unregisters the name from the shared parameter list so tests that follow see the
            ' list as it was; every entry with this name is removed.
            JK_Module1.MyApp_Par_Dodatkowe.Parametry.RemoveAll(Function(p) p.Nazwa = Klucz_Testu)
            Usun_Ustawienie(Klucz_Testu)
        End Try
    End Sub

    <Fact>
    Public Sub Mapowanie_JM_z_trafieniem_i_bez_trafienia()
        ' No stored map yet, so the first lookup has to use the default map passed in.
        Usun_Ustawienie(Klucz_Mapy)
        Try
            ' The setting is written with its default map on first use; the match ignores case and spaces.
            Assert.Equal("LITR", JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM(" l ", "SZT", Klucz_Mapy, "PCE^SZT#L^LITR", False))
            ' Read back directly: the first lookup stored the default map string unchanged.
            Assert.Equal("PCE^SZT#L^LITR", JK_Rejestry.Rejestr_Odczytaj(Klucz_Mapy))
            ' No entry and an empty unit fall back to the default unit.
            Assert.Equal("SZT", JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM("KG", "SZT", Klucz_Mapy, "PCE^SZT#L^LITR"))
            Assert.Equal("SZT", JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM("", "SZT", Klucz_Mapy, "PCE^SZT#L^LITR", False))
            ' The stored setting, not the default map, decides once it exists.
            JK_Rejestry.Rejestr_Zapisz(Klucz_Mapy, "PCE^SZT#KG^KG", False)
            ' kg finds the KG entry of the stored map although the case differs.
            Assert.Equal("KG", JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM("kg", "SZT", Klucz_Mapy, "PCE^SZT#L^LITR", False))
            ' L is in the default map but not in the stored one, so it now falls back to SZT.
            Assert.Equal("SZT", JK_Form_Mapowanie_Module.Oddaj_Mapowanie_JM("L", "SZT", Klucz_Mapy, "PCE^SZT#L^LITR", False))
            ' The payment-method lookup reads the same value name; Karta has no entry in the
            ' stored map, so the fallback przelew is returned.
            Assert.Equal("przelew", JK_Form_Mapowanie_Module.Oddaj_Mapowanie_Formy_Platnosci("Karta", "przelew", Klucz_Mapy, "", False))
        Finally
            ' Removes the map value whether the assertions passed or not.
            Usun_Ustawienie(Klucz_Mapy)
        End Try
    End Sub

    ''' <summary>
    ''' Each case pairs a date text with its expected value in yyyy-MM-dd HH:mm; the +01:00 case
    ''' expects the written clock time 10:15 to be kept as it stands.
    ''' </summary>
    <Theory>
    <InlineData("2024-02-26", "2024-02-26 00:00")>
    <InlineData("2024-02-26T10:15:00", "2024-02-26 10:15")>
    <InlineData("2024-02-26T10:15:00+01:00", "2024-02-26 10:15")>
    <InlineData("26.02.2024", "2024-02-26 00:00")>
    <InlineData("26.02.2024 10:15:00", "2024-02-26 10:15")>
    <InlineData("26-02-2024", "2024-02-26 00:00")>
    <InlineData("20240226", "2024-02-26 00:00")>
    Public Sub Data_Parse_czyta_formy_dat_z_plikow(Tekst As String, Oczekiwana As String)
        ' The expected results show ISO, dotted day-first, dashed day-first and compact yyyyMMdd
        ' texts all parse to the same day.
        Dim d As Date? = Module_JK_Funkcje.JK_Data_Parse(Tekst, "")
        Assert.True(d.HasValue)
        ' Invariant culture keeps the compared text independent of the machine's date settings.
        Assert.Equal(Oczekiwana, d.Value.ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture))
    End Sub

    <Fact>
    Public Sub Data_Parse_bez_daty_nie_daje_wartosci()
        ' Empty text, text without a date and DBNull give no value, while a Date passed to the
        ' one-argument form comes back unchanged.
        Assert.False(Module_JK_Funkcje.JK_Data_Parse("", "").HasValue)
        Assert.False(Module_JK_Funkcje.JK_Data_Parse("brak", "").HasValue)
        Assert.False(Module_JK_Funkcje.JK_Data_Parse(DBNull.Value).HasValue)
        Assert.Equal(#2/26/2024#, Module_JK_Funkcje.JK_Data_Parse(#2/26/2024#).Value)
    End Sub

    <Fact>
    Public Sub NIP_prefiks_kraju()
        ' The results show the country as the first two letters: ATU12345678 gives AT without the
        ' U, and digits only or empty text give an empty string.
        Assert.Equal("DE", JK_NIP.JK_NIP_oddaj_Kraj("DE123456789"))
        Assert.Equal("AT", JK_NIP.JK_NIP_oddaj_Kraj("ATU12345678"))
        Assert.Equal("PL", JK_NIP.JK_NIP_oddaj_Kraj("PL5260250274"))
        Assert.Equal("", JK_NIP.JK_NIP_oddaj_Kraj("5260250274"))
        Assert.Equal("", JK_NIP.JK_NIP_oddaj_Kraj(""))
        Dim p As New JK_Struktury.Podmiot
        ' A prefixed number with spaces and dashes is split into the country in Nip_Kraj and only
        ' the digits in Nip.
        p.NIP_rozbij_na_NIP_i_kraj("DE 123-456-789")
        Assert.Equal("DE", p.Nip_Kraj)
        Assert.Equal("123456789", p.Nip)
    End Sub

    <Fact>
    Public Sub Teksty_pomocnicze()
        ' The separator is appended only when the text does not already end with it: 1,1 gains a
        ' comma, 1,1, stays as it is.
        Assert.Equal("1,1,", Module_JK_Funkcje.JK_LastChar("1,1", ","))
        Assert.Equal("1,1,", Module_JK_Funkcje.JK_LastChar("1,1,", ","))
        ' Expected value is the standard CRC-32 check value 0xCBF43926 for the input 123456789,
        ' read as a signed Int32.
        Assert.Equal(-873187034, JK_CRC32_Module.JK_CRC32_Oddaj("123456789", JK_CRC32_Module._Encoding_Enum.UTF8))
        ' The separator ,, is two characters long; with None, a,,b,, splits into a, b and one
        ' trailing empty piece, three items in all.
        Assert.Equal({"a", "b", ""}, Module_JK_Funkcje.JK_Split("a,,b,,", ",,", StringSplitOptions.None))
    End Sub

    <Theory>
    <InlineData("arkusz.xlsx")>
    <InlineData("arkusz.xls")>
    Public Sub Arkusz_Excel_z_wierszem_naglowka_i_limitem(Plik As String)
        ' The workbooks are read from data\lib beside the test binaries; both formats must give
        ' the same table.
        Dim sciezka As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "lib", Plik)
        ' Rows 1-2 hold the table caption; row 3 the column names; one data row is empty.
        Dim t As DataTable = JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(sciezka, "Wiersz zakupu", JK_CRC32_Module._Encoding_Enum.UTF_16LE, True, 3, False, -1, "", "")
        ' Column names come from the header row as written, including the # in Nr#.
        Assert.Equal({"Nr dokumentu", "Nr#", "Ilość", "Data dokumentu"}, t.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray)
        Assert.Equal(6, t.Rows.Count)
        Assert.Equal("A-1", t.Rows(0)("Nr#"))
        ' The quantity arrives as text formatted by the current culture, hence CStr(2.5) rather
        ' than a fixed string.
        Assert.Equal(CStr(2.5), t.Rows(0)("Ilość"))
        ' The date column holds a Date value, not its text.
        Assert.Equal(#2/26/2024#, t.Rows(0)("Data dokumentu"))
        ' DataTable.Select needs the brackets because the column name contains a space; two rows
        ' share document FZ/2.
        Assert.Equal(2, t.Select("[Nr dokumentu] = 'FZ/2'").Length)
        ' The demo limit.
        Assert.Equal(5, JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(sciezka, "Wiersz zakupu", JK_CRC32_Module._Encoding_Enum.Domyslne, True, 3, False, 5).Rows.Count)
        ' A sheet name that is not in the workbook raises ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() JK_Funkcje_Plikow.JK_Plik_XLS_to_DataTable(sciezka, "Brak", JK_CRC32_Module._Encoding_Enum.Domyslne, True, 3, False, -1))
    End Sub

    <Fact>
    Public Sub Licencja_demo_nie_licencjonuje_bazy()
        ' The tests run under the DEMO licence, so the database check must fail.
        Assert.Equal("DEMO", Module_JK_Licencja._Licencja_Wersja)
        Assert.False(Module_JK_Licencja.Sprawdz_Licencje_Bazy("CDN_Demo", True))
    End Sub

    <Fact>
    Public Sub Lista_firm_z_wartoscia_bazy_i_akronimem()
        Program.Wykonaj(Sub()
                            ' Connects only when no open shared connection exists, so this test
                            ' also works after others have already connected.
                            If Module_JK_Tabele.Connection_Baza Is Nothing OrElse Module_JK_Tabele.Connection_Baza.State <> ConnectionState.Open Then
                                Program.Ustaw_Polaczenie()
                                Module_JK_Tabele.Ustal_Connection(New Form, False, "", False)
                            End If
                            Using f As New Form
                                ' Only the form is passed to JK_OPT_Wielofirmowosc, so this name
                                ' is what links the call to the combo; it sits inside a panel, and
                                ' the filled items show nested controls are reached.
                                Dim combo As New ComboBox With {.Name = "ComboBox_Bazy_Wielofirmowosc"}
                                Dim panel As New Panel
                                panel.Controls.Add(combo)
                                f.Controls.Add(panel)
                                JK_Wielofirmowosc_Module.JK_OPT_Wielofirmowosc(f, False)
                                Assert.NotEmpty(combo.Items)
                                ' Items are read late-bound: value is the database name and
                                ' Akronim the acronym; the display text must end with ;database
                                ' and must not start with ;, so text comes before the separator.
                                For Each item As Object In combo.Items
                                    Dim baza As String = CStr(item.value)
                                    Assert.NotEqual("", baza)
                                    Assert.EndsWith(";" & baza, combo.GetItemText(item))
                                    Assert.NotEqual(";", combo.GetItemText(item).Substring(0, 1))
                                Next
                                ' The database of the current connection is the one selected.
                                Assert.Equal(Module_JK_Tabele.Connection_Baza.Database, CStr(combo.SelectedItem.value))
                                ' The combo text has the same acronym;database form as each item's
                                ' display text.
                                Assert.Equal(CStr(combo.SelectedItem.Akronim) & ";" & CStr(combo.SelectedItem.value), combo.Text)
                            End Using
                        End Sub)
    End Sub

End Class
