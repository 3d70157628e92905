' Stand-in for Comarch Optima's CDNTwrb1 COM library (products). Not the real API: only the
' members the program calls. A saved product is a row of CDN.Towary plus, when it has an EAN, a
' row of CDN.TwrEan with its unit, in the company database.
Imports System.Runtime.InteropServices
Imports CDNBase

Namespace CDNTwrb1

    <ProgId("CDN.Towary")>
    Public Class Towary
        Implements IObiektZSesja
        Private _Sesja As Session

        Private Sub UstawSesje(Sesja As Session) Implements IObiektZSesja.UstawSesje
            _Sesja = Sesja
        End Sub

        ''' <summary>A new product, written by the session's Save.</summary>
        Public Function AddNew() As Towar
            Dim Wynik As New Towar
            _Sesja.Dodaj(Wynik)
            Return Wynik
        End Function
    End Class

    Public Class Towar
        Implements IObiektSesji

        Private _ID As Integer
        Private _Zapisany As Boolean

        Friend Sub New()
        End Sub

        Public Property EAN As String = ""
        Public Property Kod As String = ""
        Public Property Nazwa As String = ""
        Public Property Opis As String = ""
        ''' <summary>1 = a product made in house, 0 = bought.</summary>
        Public Property Produkt As Integer
        ''' <summary>1 = goods, 0 = service.</summary>
        Public Property Typ As Integer = 1
        Public Property EdycjaOpisu As Integer
        Public Property EdycjaNazwy As Integer
        Public Property KodDostawcy As String = ""
        Public Property NumerKat As String = ""
        ''' <summary>Base unit.</summary>
        Public Property JM As String = ""
        ''' <summary>Sales VAT rate; counts when Flaga = 2 (1 = exempt, 4 = not subject).</summary>
        Public Property Stawka As Double
        Public Property StawkaZak As Double
        Public Property Flaga As Integer = 2
        Public Property FlagaZak As Integer = 2
        ''' <summary>GTU code (CDN.KodyJPKV7.KV7_KV7ID), 0 = none.</summary>
        Public Property KV7ID As Integer
        Public Property JMCalkowite As Integer
        Public Property SplitPay As Integer
        ''' <summary>Supplier (Knt_KntId), 0 = none.</summary>
        Public Property DostawcaID As Integer
        ''' <summary>Product group (CDN.TwrGrupy.TwG_GIDNumer), 0 = the main group.</summary>
        Public Property TwGGIDNumer As Integer

        Private ReadOnly Property Zmieniony As Boolean Implements IObiektSesji.Zmieniony
            Get
                Return Not _Zapisany
            End Get
        End Property

        Private ReadOnly Property KolejnoscZapisu As Integer Implements IObiektSesji.KolejnoscZapisu
            Get
                Return 2
            End Get
        End Property

        Private Sub Zapisz(Baza As Polaczenie) Implements IObiektSesji.Zapisz
            If (Kod & "").Trim = "" Then Throw New COMException("Towar: brak kodu.")
            If (Nazwa & "").Trim = "" Then Throw New COMException("Towar " & Kod & ": brak nazwy.")
            If Not IsNothing(Baza.Wartosc("SELECT Twr_TwrId FROM CDN.Towary WHERE Twr_Kod = @p0", Kod)) Then
                Throw New COMException("Towar o kodzie " & Kod & " już istnieje.")
            End If
            _ID = Baza.Wstaw("CDN.Towary", New Dictionary(Of String, Object) From {
                {"Twr_Kod", Kod}, {"Twr_Nazwa", Nazwa}, {"Twr_Opis", If(Opis, "")}, {"Twr_EAN", If(EAN, "")},
                {"Twr_NumerKat", If(NumerKat, "")}, {"Twr_KodDostawcy", If(KodDostawcy, "")}, {"Twr_JM", If(JM, "")},
                {"Twr_Typ", Typ}, {"Twr_Produkt", Produkt}, {"Twr_EdycjaNazwy", EdycjaNazwy}, {"Twr_EdycjaOpisu", EdycjaOpisu},
                {"Twr_Stawka", Stawka}, {"Twr_Flaga", Flaga}, {"Twr_StawkaZak", StawkaZak}, {"Twr_FlagaZak", FlagaZak},
                {"Twr_KV7ID", If(KV7ID = 0, Nothing, CObj(KV7ID))}, {"Twr_JMCalkowite", JMCalkowite}, {"Twr_SplitPay", SplitPay},
                {"Twr_DstId", If(DostawcaID = 0, Nothing, CObj(DostawcaID))}, {"Twr_TwGGIDNumer", TwGGIDNumer}})
            If (EAN & "").Trim <> "" Then
                Baza.Wstaw("CDN.TwrEan", New Dictionary(Of String, Object) From {
                    {"TwE_TwrID", _ID}, {"TwE_EAN", EAN}, {"TwE_JM", If(JM, "")}})
            End If
        End Sub

        Private Sub Zapisano() Implements IObiektSesji.Zapisano
            _Zapisany = True
        End Sub

        Private Function Wycofaj() As Boolean Implements IObiektSesji.Wycofaj
            _ID = 0
            Return True
        End Function
    End Class

End Namespace
