''' <summary>
''' Data structures shared by the program and the library: contractors (Podmiot, Podmioty_Class) with their
''' addresses and attributes, products (Towary_Class), trade documents read from EPP files (Dokument_HA_Class,
''' Dokumenty_HA_Class) and the registered settings (MyApp_Par_Dodatkowe_Class).
''' </summary>
Public Module JK_Struktury

    ''' <summary>VAT flag of a rate as Optima numbers it (Sprawdz_Flage_VAT in the program returns these values).</summary>
    Public Enum StawkaVAT_Flaga_Enum
        Zwolniona = 1
        Stawka = 2
        Nie_Podlega = 4
    End Enum

#Region "Podmioty"

    ''' <summary>One contractor (firm or person): names, NIP with its country prefix, addresses, bank accounts, attributes.</summary>
    Public Class Podmiot
        Public Enum _PodmiotTyp
            Kontrahent
            Firma
        End Enum

        ''' <summary>Length of one name part (Knt_Nazwa1, Knt_Nazwa2, Knt_Nazwa3).</summary>
        Private Const Dlugosc_Czesci_Nazwy As Integer = 50

        Public PodmiotTyp As _PodmiotTyp = _PodmiotTyp.Kontrahent
        Public KntID As Integer
        Public Guid As Guid
        Public Kod As String = ""
        Public Nazwa As String = ""
        Public Nazwa1 As String = ""
        Public Nazwa2 As String = ""
        Public Nazwa3 As String = ""
        Public Nip As String = ""
        Public Nip_Kraj As String = ""
        Public Regon As String = ""
        Public PESEL As String = ""
        Public Finalny As Boolean
        Public Kategoria As String = ""
        Public Kategoria_Opis As String = ""
        ''' <summary>The main address (street, post code, city) of the contractor.</summary>
        Public Adres As New Adresy_Class.Adres
        ''' <summary>Further addresses (e.g. delivery addresses).</summary>
        Public Adresy_Class As New Adresy_Class
        Public Atrybuty_Class As New Atrybuty_Class
        Public KontaBankowe As New List(Of String)

        ''' <summary>The NIP with its country prefix in front, e.g. "DE" and "123456789" give "DE123456789".</summary>
        Public ReadOnly Property Nip_Pelny As String
            Get
                Return Nip_Kraj & Nip
            End Get
        End Property

        ''' <summary>Adds a bank account number; empty numbers and repeats are not added.</summary>
        Public Sub KontaBankowe_AddNew(Konto As String)
            If IsNothing(Konto) OrElse Konto.Trim = "" Then Exit Sub
            If Not KontaBankowe.Contains(Konto.Trim) Then KontaBankowe.Add(Konto.Trim)
        End Sub

        ''' <summary>
        ''' Keeps the full name in Nazwa and splits it by words into Nazwa1, Nazwa2 and Nazwa3 of at most 50 characters
        ''' each. A word longer than a part is cut; what does not fit into the three parts is dropped from them.
        ''' </summary>
        Public Sub Nazwa_rozbij_na_123(_Nazwa As String)
            Nazwa = If(_Nazwa, "").Trim
            Dim Czesci(2) As String
            For i As Integer = 0 To 2
                Czesci(i) = ""
            Next
            Dim nr As Integer = 0
            For Each slowo As String In Nazwa.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                Dim reszta As String = slowo
                Do While reszta <> "" AndAlso nr <= 2
                    Dim z_odstepem As String = If(Czesci(nr) = "", reszta, Czesci(nr) & " " & reszta)
                    If z_odstepem.Length <= Dlugosc_Czesci_Nazwy Then
                        Czesci(nr) = z_odstepem
                        reszta = ""
                    ElseIf Czesci(nr) = "" Then
                        Czesci(nr) = reszta.Substring(0, Dlugosc_Czesci_Nazwy)
                        reszta = reszta.Substring(Dlugosc_Czesci_Nazwy)
                        nr += 1
                    Else
                        nr += 1
                    End If
                Loop
            Next
            Nazwa1 = Czesci(0)
            Nazwa2 = Czesci(1)
            Nazwa3 = Czesci(2)
        End Sub

        ''' <summary>
        ''' Removes spaces and hyphens and splits the NIP into its country prefix (Nip_Kraj, "" for a number without
        ''' one) and the number (Nip), e.g. "DE 123-456-789" gives "DE" and "123456789".
        ''' </summary>
        Public Sub NIP_rozbij_na_NIP_i_kraj(_Nip As String)
            Dim nip_tmp As String = If(_Nip, "").Trim.Replace(" ", "").Replace("-", "")
            Nip_Kraj = JK_NIP.JK_NIP_oddaj_Kraj(nip_tmp)
            Nip = nip_tmp.Substring(Nip_Kraj.Length)
        End Sub
    End Class

    ''' <summary>A list of contractors.</summary>
    Public Class Podmioty_Class
        Public Podmioty As New List(Of Podmiot)

        Public Sub AddNew(_Podmiot As Podmiot)
            Podmioty.Add(_Podmiot)
        End Sub

        ''' <summary>The first contractor with this code (compared trimmed, case-insensitive); an empty Podmiot when there is none.</summary>
        Public Function OddajPodmiot_by_Kod(Kod As String) As Podmiot
            Dim szukany As String = If(Kod, "").Trim
            For Each p As Podmiot In Podmioty
                If String.Equals(If(p.Kod, "").Trim, szukany, StringComparison.OrdinalIgnoreCase) Then Return p
            Next
            Return New Podmiot
        End Function
    End Class

    ''' <summary>Addresses of a contractor.</summary>
    Public Class Adresy_Class
        Public Class Adres
            Public Enum _TypAdresu
                Adres_Podmiotu
                Wysylki
            End Enum

            Public TypAdresu As _TypAdresu = _TypAdresu.Adres_Podmiotu
            Public Guid As Guid
            Public Ulica As String = ""
            Public NrDomu As String = ""
            Public NrLokalu As String = ""
            Public AdresDodatkowy As String = ""
            Public KodPocztowy As String = ""
            Public Miasto As String = ""
            Public Poczta As String = ""
            Public Gmina As String = ""
            Public Powiat As String = ""
            Public Wojewodztwo As String = ""
            Public Kraj As String = ""
            Public Kraj_ISO As String = ""
            Public Telefon As String = ""
            Public Email As String = ""
            Public KontoBankowe As String = ""
        End Class

        Public Adresy As New List(Of Adres)

        Public Sub Adres_AddNew(_Adres As Adres)
            Adresy.Add(_Adres)
        End Sub
    End Class

    ''' <summary>Attributes of a contractor (by attribute ID).</summary>
    Public Class Atrybuty_Class
        Public Class Atrybut
            Public ID As Integer
        End Class

        Public Atrybuty As New List(Of Atrybut)

        Public Sub DodajAtrybut(_Atrybut As Atrybut)
            Atrybuty.Add(_Atrybut)
        End Sub
    End Class

#End Region

#Region "Towary"

    ''' <summary>A list of products. Towary is bound to a grid (Form31), so the product data are properties.</summary>
    Public Class Towary_Class
        Public Class Towar_Class
            Public Property TowarID As String
            Public Property KodTowaru As String
            Public Property EAN As String
            Public Property NrKatalogowy As String
            Public Property KodDostawcy As String
            Public Property Nazwa As String
            Public Property Opis As String
            Public Property JM As String
            Public Property PKWIU As String
            Public Property GTU As String
            Public Property StawkaVAT As Double
            Public Property StawkaVAT_FLAGA As Integer
            Public Property GrupaTowarowa As Integer

            ''' <summary>The VAT rate as text in the current culture, e.g. 8.5 gives "8,5" under pl-PL.</summary>
            Public ReadOnly Property Stawka_VAT As String
                Get
                    Return CStr(StawkaVAT)
                End Get
            End Property
        End Class

        Public Towary As New List(Of Towar_Class)

        Public Sub DodajTowar(_Towar As Towar_Class)
            Towary.Add(_Towar)
        End Sub

        ''' <summary>
        ''' True when no product in the list has the same code, EAN and catalogue number as this one (each compared
        ''' trimmed and case-insensitive, Nothing as ""), so the same product is listed once.
        ''' </summary>
        Public Function CzyTowarUnikalny(_Towar As Towar_Class) As Boolean
            For Each t As Towar_Class In Towary
                If Rowne(t.KodTowaru, _Towar.KodTowaru) AndAlso Rowne(t.EAN, _Towar.EAN) AndAlso Rowne(t.NrKatalogowy, _Towar.NrKatalogowy) Then Return False
            Next
            Return True
        End Function

        ''' <summary>The product at this 0-based position of Towary (the auto-increment ID of a grid row bound to Towary).</summary>
        Public Function OddajTowar_AutoIncrement_ID(ID As Object) As Towar_Class
            Return Towary(CInt(ID))
        End Function

        ''' <summary>The first product whose TowarID is this number; an empty Towar_Class when there is none.</summary>
        Public Function OddajTowar_ID(ID As Integer) As Towar_Class
            For Each t As Towar_Class In Towary
                Dim n As Integer
                If Integer.TryParse(If(t.TowarID, "").Trim, n) AndAlso n = ID Then Return t
            Next
            Return New Towar_Class
        End Function

        ''' <summary>The first product with this code (trimmed, case-insensitive); an empty Towar_Class (KodTowaru Nothing) when there is none.</summary>
        Public Function OddajTowar_KOD(Kod As String) As Towar_Class
            For Each t As Towar_Class In Towary
                If Not IsNothing(t.KodTowaru) AndAlso Rowne(t.KodTowaru, Kod) Then Return t
            Next
            Return New Towar_Class
        End Function

        Private Shared Function Rowne(a As String, b As String) As Boolean
            Return String.Equals(If(a, "").Trim, If(b, "").Trim, StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

#End Region

#Region "Dokumenty HA"

    ''' <summary>A trade document (invoice) read from an EPP file: header, payer and lines.</summary>
    Public Class Dokument_HA_Class
        Public Class Pozycja_HA
            Public KodTowaru As String = ""
            Public Nazwa As String = ""
            Public EAN As String = ""
            Public NrKatalogowy As String = ""
            Public JM As String = ""
            Public Ilosc As Double
            Public CenaWWD As Double
            Public StawkaVAT As Double
            Public StawkaVAT_FLAGA As StawkaVAT_Flaga_Enum = StawkaVAT_Flaga_Enum.Stawka
            Public Opis As String = ""
        End Class

        Public NumerPelny As String = ""
        Public DDf_Symbol As String = ""
        Public Data_Dokumentu As Date
        Public Data_Operacji As Date
        Public Data_Wystawienia As Date
        Public Termin As Date
        Public FormaPlat As String = ""
        Public Waluta As String = ""
        Public RazemNetto As Double
        Public RazemVAT As Double
        Public RazemBrutto As Double
        Public Platnik As New Podmiot
        Public Pozycje As New List(Of Pozycja_HA)

        Public Sub DodajPozycje(_Pozycja As Pozycja_HA)
            Pozycje.Add(_Pozycja)
        End Sub
    End Class

    ''' <summary>The documents read from one EPP file.</summary>
    Public Class Dokumenty_HA_Class
        Public Dokumenty_HA As New List(Of Dokument_HA_Class)

        Public Sub AddNew(_Dokument As Dokument_HA_Class)
            Dokumenty_HA.Add(_Dokument)
        End Sub
    End Class

#End Region

#Region "Parametry dodatkowe"

    ''' <summary>
    ''' The program's registered settings: name, default value, group in the settings window, how the value is
    ''' edited (free text or a choice of allowed values) and the allowed values. JK_Rejestry.Rejestr_Odczytaj
    ''' answers a registered setting's default while nothing is stored for it.
    ''' </summary>
    Public Class MyApp_Par_Dodatkowe_Class
        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                Tekst
                Przelacznik
            End Enum

            Public Nazwa As String
            Public Wartosc_Domyslna As String
            Public Grupa As String
            Public Typ_Elementow As MyApp_Par_Dodatkowe_Enum_Typ_Elementow
            Public Wartosci As String()
        End Class

        Public Parametry As New List(Of Par_Dodatkowy)

        ''' <summary>
        ''' Registers a setting. A name registered again (compared case-insensitive) replaces the earlier entry, so
        ''' building the main form twice does not list a setting twice.
        ''' </summary>
        Public Sub AddNew(Nazwa As String, Wartosc_Domyslna As String, Optional Grupa As String = "", Optional Typ_Elementow As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Tekst, Optional Wartosci As String() = Nothing)
            Dim p As New Par_Dodatkowy With {.Nazwa = Nazwa, .Wartosc_Domyslna = If(Wartosc_Domyslna, ""), .Grupa = If(Grupa, ""), .Typ_Elementow = Typ_Elementow, .Wartosci = If(Wartosci, New String() {})}
            Dim i As Integer = Parametry.FindIndex(Function(x) String.Equals(x.Nazwa, Nazwa, StringComparison.OrdinalIgnoreCase))
            If i >= 0 Then
                Parametry(i) = p
            Else
                Parametry.Add(p)
            End If
        End Sub

        ''' <summary>The registered setting of this name (case-insensitive), or Nothing.</summary>
        Friend Function Oddaj(Nazwa As String) As Par_Dodatkowy
            Return Parametry.Find(Function(x) String.Equals(x.Nazwa, Nazwa, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

#End Region

End Module
