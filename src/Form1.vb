Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Enumeratory
Imports KB_Struktury
Imports JK_Bibliotekax_4.KB_Enumeratory_I_Funkcje
Imports JK_Bibliotekax_4.KB_Struktury
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne.JK_Komunikat
Imports JK_Bibliotekax_4.JK_Symbol_WalutyNET.SLWaluty_.SLWaluta_.Enumeratory
Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta


    Public GenerujDokumenty_BLAD As Boolean = False
    Public _load As Boolean = True
    Public _Wybrany_Format As Integer = 0
    Public _Czy_Kontrola_z_ZD As Boolean = False
    Public Przepisuj_nazwe_towaru_z_pliku_do_pozycji As Boolean = False
    Public _D_Wplywu_Now As Boolean = False
    Dim parametry_Form6 As New ArrayList

    Dim Czy_Zmiana_Firmy As Boolean = False
    Public _numer_aktualnego_dokumentu As Integer = 0

    Public WithEvents Button_DodajTowar_Wiele As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
        ' Every parameter is registered with its text default; values offered as a ComboBox are
        ' limited to the listed strings.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>", "KB;HA")
        ' In the defaults each kind is its type followed by 000 (307 gives 307000, 302 gives
        ' 302000).
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Rodzaj dokumentu", "307000", "Przyjęcie")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Typ dokumentu", "307", "Przyjęcie")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Symbol dokumentu", "PZ", "Przyjęcie")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Przepisuj nazwę towaru z pliku do pozycji", "Tak", "Przyjęcie", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Domyślny NIP kontrahenta dla formatu: 'XML 2 (np. 35660302.xml)'", "111-11-11-111")
        ' The default holds pairs separated by '#', each pair being two codes joined by '^':
        ' PCE^SZT, L^LITR, L.^LITR.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", "Przyjęcie")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Domyślna JM dla nowych towarów", "SZT", "Przyjęcie")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Czy umożliwić mapowania towarów", "Tak", "Przyjęcie", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        ' The default holds pairs separated by ';', each pair being a field name, '=' and a value
        ' name; a field may appear in several pairs (Twr_Kod appears four times).
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Pola do oszukania towaru w Optimie", "Twr_Kod=KodTowaru;Twr_Kod=NrKatalogowy;Twr_NumerKat=NrKatalogowy;Twr_Ean=EAN;Twe_Ean=EAN;Twr_Kod=EAN;Twr_KodDostawcy=Kod_u_Dostawcy;Twr_Kod=Kod_u_Dostawcy;Twr_NumerKat=Kod_u_Dostawcy;Twr_Nazwa=Nazwa", "Przyjęcie")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Czy użyć numeru obcego dla zakładanego dokumentu (przydatne gdy generujemy np. Faktury)", "Nie", "Przyjęcie", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Czy generować PZ z dokumentu ZD <Tak/Nie>", "Tak", "Przyjęcie", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Czy pokazywać dokumenty ZD tylko kontrahenta z pliku", "Tak", "Przyjęcie", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Pomijaj dokumenty zawierające w numerze dokumentu ciąg znaków", "PSK;AAA;BBB", "Przyjęcie")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Zakładane pozycje cennika to:", "Towary", "Przyjęcie", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Towary", "Usługi"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Czy aktualizować towary w innych bazach <Tak/Nie>", "Nie", "Aktualizacja innych baz", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Nazwy SQL baz do aktualizacji rozdzielone średnikiem", "CDN_Baza1;CDN_Baza2", "Aktualizacja innych baz")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Nazwa pola do odszukania towaru w innych bazach", "Twr_Kod", "Aktualizacja innych baz", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Twr_Kod", "Twr_EAN", "Twr_NumerKat", "Twr_KodDostawcy"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Nazwy pól do aktualizacji w innych bazach rozdzielone średnikiem", "Twr_Nazwa;Twr_Opis", "Aktualizacja innych baz")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Nazwy cen do aktualizacji w innych bazach rozdzielone średnikiem", "Detaliczna;Zakupu", "Aktualizacja innych baz")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Włącz generowanie dokumentu sprzedaży <Tak/Nie>", "Tak", "Refaktoring", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Rodzaj dokumentu sprzedaży", "302000", "Refaktoring")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Typ dokumentu sprzedaży", "302", "Refaktoring")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Symbol dokumentu sprzedaży", "FA", "Refaktoring")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Włącz generowanie dokumentu dodatkowych", "Tak", "Refaktoring", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        ' The four lists for additional documents are parallel and comma separated: the first
        ' entries of each list (302000, 302, FA, "FA - Faktura sprzedaży") describe one document,
        ' so adding or removing an entry means changing all four.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Rodzaje dokumentów dodatkowych", "302000,306000,308000", "Refaktoring")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Typy dokumentów dodatkowych", "302,306,308", "Refaktoring")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Symbole dokumentów dodatkowych <FA,WZ,RO>", "FA,WZ,RO", "Refaktoring")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Nazwy dokumentów dodatkowych <FA - Faktura sprzedaży,WZ - Wydanie Zewnętrzne,RO - Rezerwacja Odbiorcy>", "FA - Faktura sprzedaży,WZ - Wydanie Zewnętrzne,RO - Rezerwacja Odbiorcy", "Refaktoring", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"FA - Faktura sprzedaży", "WZ - Wydanie Zewnętrzne", "RO - Rezerwacja Odbiorcy"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Domyślne GTU", "GTU_01", "Przyjęcie")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Czy indeksować ceny", "Tak", "Przyjęcie (Oblelix S.A.)", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Kody towarów którymi indeksujemy ceny", "INDEKSACJA;INDEKSACJA1;INDEKSACJA2", "Przyjęcie (Oblelix S.A.)")
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Czy jako datę wpływy ustawić datę bieżącą", "Nie", "Przyjęcie", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Tak", "Nie"})
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Dla pozycji walutowych używać waluty z ", "Nagłówka", "Przyjęcie", MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.ComboBox, New String() {"Nagłówka", "Pozycji"})
        JK_Dodaj_Handler_MouseEnter_Leave(Me)
        ' These flags are set before Ustal_Connection and Sprawdz_Tabele so that those calls run
        ' with them.
        _Wspolpraca_Z_Optima = True
        _Sprawdzac_Wersje = False
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Komunikatu = True
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Logu = True
        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Statusu = True
        SS_Dolny.Visible = True
        ' Icon-only status item with empty text; clicking it calls Konfiguracja_Call.
        SS_Dolny.Items.Add("", My.Resources.Resources.KONFIGURACJA_16x16, AddressOf Konfiguracja_Call)
        Dim e As JK_Img_Struc
        ' Starts from an empty structure so only the three images below are combined.
        e = Nothing
        e.Dodaj_IMG(New JK_Img_Struc.Img With {.Img = My.Resources.Resources.PLUS_16x16, .X = 1, .Y = 1, .Width = 16, .Height = 16})
        e.Dodaj_IMG(New JK_Img_Struc.Img With {.Img = My.Resources.Resources.PLUS_16x16, .X = 9, .Y = 9, .Width = 16, .Height = 16})
        ' Offsets 1, 9 and 16 stack three 16x16 icons diagonally; the last ends at 16 + 16 = 32,
        ' exactly the edge of the 32x32 result.
        e.Dodaj_IMG(New JK_Img_Struc.Img With {.Img = My.Resources.Resources.PLUS_16x16, .X = 16, .Y = 16, .Width = 16, .Height = 16})
        Button_DodajTowar_Wiele.Image = JK_Polacz_Wiele_Image(e, JK_Img_Struc.Size._32x32)
        Ustal_Connection(Me, True, "KB;KP", True)
        ' Ends the whole process at once when Tag reads False right after Ustal_Connection, so
        ' Sprawdz_Tabele and Tabeal_Komunikaty never run and the form is never shown.
        If Me.Tag = False Then End
        ' Tables are checked only after Ustal_Connection; moving this above it would run the check
        ' with no connection set up.
        Sprawdz_Tabele()
        Tabeal_Komunikaty("")
    End Sub
End Class
