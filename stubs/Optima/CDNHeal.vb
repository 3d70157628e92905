' Stand-in for Comarch Optima's CDNHeal COM library (contractors, currencies). Not the real API:
' only the members the program and JK_Bibliotekax_4 call; contractors live in CDN.Kontrahenci and
' currencies in CDN.WalNazwy of the company database.
Imports System.Runtime.InteropServices
Imports CDNBase

Namespace CDNHeal

    <ProgId("CDN.Kontrahenci")>
    Public Class Kontrahenci
        Implements IObiektZSesja
        Private _Sesja As Session

        Private Sub UstawSesje(Sesja As Session) Implements IObiektZSesja.UstawSesje
            _Sesja = Sesja
        End Sub

        ''' <summary>The contractor a SQL condition picks (e.g. "Knt_Kod ='ABC'"), or the one with that Knt_KntId.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Kontrahent
            Get
                Dim Id As Integer = ZnajdzId(_Sesja, "CDN.Kontrahenci", "Knt_KntId", Index)
                Dim Wynik As New Kontrahent
                Wynik.Wczytaj(Wiersz(_Sesja, "CDN.Kontrahenci", "Knt_KntId", Id))
                Return Wynik
            End Get
        End Property

        ''' <summary>A new contractor, written to CDN.Kontrahenci by the session's Save.</summary>
        Public Function AddNew() As Kontrahent
            Dim Wynik As New Kontrahent
            _Sesja.Dodaj(Wynik)
            Return Wynik
        End Function
    End Class

    Public Class Kontrahent
        Implements IObiektSesji

        Private _ID As Integer
        Private _Zapisany As Boolean

        Public ReadOnly Property ID As Integer
            Get
                Return _ID
            End Get
        End Property
        Public Property Kod As String = ""
        Public Property Nazwa1 As String = ""
        Public Property Nip As String = ""
        Public Property NipKraj As String = ""
        Public Property Miasto As String = ""
        Public Property Ulica As String = ""
        Public Property KodPocztowy As String = ""

        Friend Sub Wczytaj(Wiersz As DataRow)
            _ID = Calkowita(Wiersz, "Knt_KntId")
            Kod = Tekst(Wiersz, "Knt_Kod")
            Nazwa1 = Tekst(Wiersz, "Knt_Nazwa1")
            Nip = Tekst(Wiersz, "Knt_Nip")
            NipKraj = Tekst(Wiersz, "Knt_NipKraj")
            Miasto = Tekst(Wiersz, "Knt_Miasto")
            Ulica = Tekst(Wiersz, "Knt_Ulica")
            KodPocztowy = Tekst(Wiersz, "Knt_KodPocztowy")
            _Zapisany = True
        End Sub

        Private ReadOnly Property Zmieniony As Boolean Implements IObiektSesji.Zmieniony
            Get
                Return Not _Zapisany
            End Get
        End Property

        Private ReadOnly Property KolejnoscZapisu As Integer Implements IObiektSesji.KolejnoscZapisu
            Get
                Return 1
            End Get
        End Property

        Private Sub Zapisz(Baza As Polaczenie) Implements IObiektSesji.Zapisz
            If (Kod & "").Trim = "" Then Throw New COMException("Kontrahent: brak kodu (akronimu).")
            If Not IsNothing(Baza.Wartosc("SELECT Knt_KntId FROM CDN.Kontrahenci WHERE Knt_Kod = @p0", Kod)) Then
                Throw New COMException("Kontrahent o kodzie " & Kod & " już istnieje.")
            End If
            _ID = Baza.Wstaw("CDN.Kontrahenci", New Dictionary(Of String, Object) From {
                {"Knt_Kod", Kod}, {"Knt_Nazwa1", If(Nazwa1, "")}, {"Knt_Nip", If(Nip, "")}, {"Knt_NipKraj", If(NipKraj, "")},
                {"Knt_Miasto", If(Miasto, "")}, {"Knt_Ulica", If(Ulica, "")}, {"Knt_KodPocztowy", If(KodPocztowy, "")},
                {"Knt_Nieaktywny", 0}})
        End Sub

        Private Sub Zapisano() Implements IObiektSesji.Zapisano
            _Zapisany = True
        End Sub

        Private Function Wycofaj() As Boolean Implements IObiektSesji.Wycofaj
            _ID = 0
            Return True
        End Function
    End Class

    <ProgId("CDN.Waluty")>
    Public Class Waluty
        Implements IObiektZSesja
        Private _Sesja As Session

        Private Sub UstawSesje(Sesja As Session) Implements IObiektZSesja.UstawSesje
            _Sesja = Sesja
        End Sub

        ''' <summary>The currency a SQL condition picks (e.g. "WNa_Symbol='EUR'").</summary>
        Default Public ReadOnly Property Item(Index As Object) As Waluta
            Get
                Dim Id As Integer = ZnajdzId(_Sesja, "CDN.WalNazwy", "WNa_WNaID", Index)
                Dim Wiersz_Waluty As DataRow = Wiersz(_Sesja, "CDN.WalNazwy", "WNa_WNaID", Id)
                Return New Waluta(Id, Tekst(Wiersz_Waluty, "WNa_Symbol"))
            End Get
        End Property
    End Class

    Public Class Waluta
        Private ReadOnly _ID As Integer
        Private ReadOnly _Symbol As String

        Friend Sub New(ID As Integer, Symbol As String)
            _ID = ID
            _Symbol = Symbol
        End Sub

        Public ReadOnly Property ID As Integer
            Get
                Return _ID
            End Get
        End Property

        Public ReadOnly Property Symbol As String
            Get
                Return _Symbol
            End Get
        End Property
    End Class

End Namespace
