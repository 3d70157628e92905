' Sets up the main form when it is created. It first registers every configurable extra parameter
' with its label, default value and, for most, a settings group, and gives switch parameters a
' fixed list of choices. It then sets shared library flags, adds a configuration button to the
' bottom status strip and builds a stacked icon for the multi-add button. Last, it runs the
' library's connection step, stops the application if the form's Tag then equals False, and
' otherwise continues with the table check and message call.
Imports JK_Bibliotekax_4.JK_Module1

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    Public Sub New()
        InitializeComponent()
        ' Each AddNew call takes the label first and the default value second. The optional third
        ' argument names the group the parameter belongs to. Calls with five arguments also pass
        ' the Przelacznik element type and an array of allowed values, and each such default is
        ' one of those values.
        MyApp_Par_Dodatkowe.AddNew("Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>", "KB;HA")
        MyApp_Par_Dodatkowe.AddNew("Rodzaj dokumentu", "307000", "Przyjęcie")
        MyApp_Par_Dodatkowe.AddNew("Typ dokumentu", "307", "Przyjęcie")
        MyApp_Par_Dodatkowe.AddNew("Symbol dokumentu", "PZ", "Przyjęcie")
        MyApp_Par_Dodatkowe.AddNew("Przepisuj nazwę towaru z pliku do pozycji", "Tak", "Przyjęcie", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Domyślny NIP kontrahenta dla formatu: 'XML 2 (np. 35660302.xml)'", "111-11-11-111")
        ' The label repeats the default value inside angle brackets as a sample of the expected
        ' format, so both should be changed together.
        MyApp_Par_Dodatkowe.AddNew("Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", "Przyjęcie")
        MyApp_Par_Dodatkowe.AddNew("Domyślna JM dla nowych towarów", "SZT", "Przyjęcie")
        MyApp_Par_Dodatkowe.AddNew("Czy umożliwić mapowania towarów", "Tak", "Przyjęcie", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        ' The default is a semicolon-separated list of ten Field=Source pairs, and some fields
        ' appear more than once with different sources.
        MyApp_Par_Dodatkowe.AddNew("Pola do oszukania towaru w Optimie", "Twr_Kod=KodTowaru;Twr_Kod=NrKatalogowy;Twr_NumerKat=NrKatalogowy;Twr_Ean=EAN;Twe_Ean=EAN;Twr_Kod=EAN;Twr_KodDostawcy=Kod_u_Dostawcy;Twr_Kod=Kod_u_Dostawcy;Twr_NumerKat=Kod_u_Dostawcy;Twr_Nazwa=Nazwa", "Przyjęcie")
        MyApp_Par_Dodatkowe.AddNew("Czy użyć numeru obcego dla zakładanego dokumentu (przydatne gdy generujemy np. Faktury)", "Nie", "Przyjęcie", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Czy generować PZ z dokumentu ZD <Tak/Nie>", "Tak", "Przyjęcie", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Czy pokazywać dokumenty ZD tylko kontrahenta z pliku", "Tak", "Przyjęcie", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        ' The default holds three semicolon-separated substrings.
        MyApp_Par_Dodatkowe.AddNew("Pomijaj dokumenty zawierające w numerze dokumentu ciąg znaków", "PSK;AAA;BBB", "Przyjęcie")

        ' Unlike most switches here, this one offers a goods/services choice rather than Tak/Nie.
        MyApp_Par_Dodatkowe.AddNew("Zakładane pozycje cennika to:", "Towary", "Przyjęcie", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Towary", "Usługi"})


        MyApp_Par_Dodatkowe.AddNew("Czy aktualizować towary w innych bazach <Tak/Nie>", "Nie", "Aktualizacja innych baz", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Nazwy SQL baz do aktualizacji rozdzielone średnikiem", "CDN_Baza1;CDN_Baza2", "Aktualizacja innych baz")
        ' The switch limits the lookup field to the four listed column names, and the default must
        ' be one of them.
        MyApp_Par_Dodatkowe.AddNew("Nazwa pola do odszukania towaru w innych bazach", "Twr_Kod", "Aktualizacja innych baz", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Twr_Kod", "Twr_EAN", "Twr_NumerKat", "Twr_KodDostawcy"})
        MyApp_Par_Dodatkowe.AddNew("Nazwy pól do aktualizacji w innych bazach rozdzielone średnikiem", "Twr_Nazwa;Twr_Opis", "Aktualizacja innych baz")
        MyApp_Par_Dodatkowe.AddNew("Nazwy cen do aktualizacji w innych bazach rozdzielone średnikiem", "Detaliczna;Zakupu", "Aktualizacja innych baz")

        MyApp_Par_Dodatkowe.AddNew("Włącz generowanie dokumentu sprzedaży <Tak/Nie>", "Tak", "Refaktoring", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Rodzaj dokumentu sprzedaży", "302000", "Refaktoring")
        MyApp_Par_Dodatkowe.AddNew("Typ dokumentu sprzedaży", "302", "Refaktoring")
        MyApp_Par_Dodatkowe.AddNew("Symbol dokumentu sprzedaży", "FA", "Refaktoring")
        MyApp_Par_Dodatkowe.AddNew("Procent podniesienia ceny", "0", "Refaktoring")

        MyApp_Par_Dodatkowe.AddNew("Włącz generowanie dokumentu dodatkowych", "Tak", "Refaktoring", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        ' The entries in these four defaults are separated by commas, not semicolons as elsewhere,
        ' and each lists three items in the same order.
        MyApp_Par_Dodatkowe.AddNew("Rodzaje dokumentów dodatkowych", "302000,306000,308000", "Refaktoring")
        MyApp_Par_Dodatkowe.AddNew("Typy dokumentów dodatkowych", "302,306,308", "Refaktoring")
        MyApp_Par_Dodatkowe.AddNew("Symbole dokumentów dodatkowych <FA,WZ,RO>", "FA,WZ,RO", "Refaktoring")
        MyApp_Par_Dodatkowe.AddNew("Nazwy dokumentów dodatkowych <FA - Faktura sprzedaży,WZ - Wydanie Zewnętrzne,RO - Rezerwacja Odbiorcy>", "FA - Faktura sprzedaży,WZ - Wydanie Zewnętrzne,RO - Rezerwacja Odbiorcy", "Refaktoring")

        'GTU
        MyApp_Par_Dodatkowe.AddNew("Domyślne GTU", "GTU_01", "Przyjęcie")

        MyApp_Par_Dodatkowe.AddNew("Czy indeksować ceny", "Tak", "Przyjęcie (Oblelix S.A.)", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Kody towarów którymi indeksujemy ceny", "INDEKSACJA;INDEKSACJA1;INDEKSACJA2", "Przyjęcie (Oblelix S.A.)")
        MyApp_Par_Dodatkowe.AddNew("Czy jako datę wpływy ustawić datę bieżącą", "Nie", "Przyjęcie", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Tak", "Nie"})
        MyApp_Par_Dodatkowe.AddNew("Dla pozycji walutowych używać waluty z ", "Nagłówka", "Przyjęcie", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik, {"Nagłówka", "Pozycji"})

        ' The library flags are set in the constructor, after parameter registration and before
        ' the connection step, and all three error flags are switched on.
        JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Dodaj_Handler_MouseEnter_Leave(Me)
        JK_Bibliotekax_4.Module_JK_Tabele._Wspolpraca_Z_Optima = True
        JK_Bibliotekax_4.Module_JK_Tabele._Sprawdzac_Wersje = False
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Komunikatu = True
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Logu = True
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Statusu = True
        SS_Dolny.Visible = True
        ' The status-strip item has no text, only the configuration icon, and clicking it calls
        ' Konfiguracja_Call.
        SS_Dolny.Items.Add("", My.Resources.Resources.KONFIGURACJA_16x16, New System.EventHandler(AddressOf Konfiguracja_Call))


        ' Three copies of the same 16x16 icon are stacked diagonally at offsets 1, 9 and 16. The
        ' last one reaches 16+16=32, which matches the size passed to JK_Polacz_Wiele_Image, so
        ' the copy at 16,16 just fits.
        Dim gg As New JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Img_Struc
        gg.Dodaj_IMG(New JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Img_Struc.Img With {.Img = My.Resources.Resources.PLUS_16x16, .X = 1, .Y = 1, .Width = 16, .Height = 16})
        gg.Dodaj_IMG(New JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Img_Struc.Img With {.Img = My.Resources.Resources.PLUS_16x16, .X = 9, .Y = 9, .Width = 16, .Height = 16})
        gg.Dodaj_IMG(New JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Img_Struc.Img With {.Img = My.Resources.Resources.PLUS_16x16, .X = 16, .Y = 16, .Width = 16, .Height = 16})
        Button_DodajTowar_Wiele.Image = JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Polacz_Wiele_Image(gg, 32)


        JK_Bibliotekax_4.Module_JK_Tabele.Ustal_Connection(Me, True, "KB;KP", True)
        ' After the connection call, the form's Tag is compared with False. On a match, End ends
        ' the whole process at once, so the code below and the normal form-closing events never
        ' run.
        If Tag = False Then End

        ' Sprawdz_Tabele runs only when the connection step did not cause the application to end.
        Sprawdz_Tabele()
        JK_Bibliotekax_4.Module_JK_Tabele.Tabeal_Komunikaty("")

    End Sub


End Class
