' Stand-in for Comarch Optima's CDNHlmn COM library (trade and warehouse documents). Not the real
' API: only the members the program calls, written from its callers. A document is a row of
' CDN.TraNag with its lines in CDN.TraElem; documents converted from an order are linked in
' CDN.TraRelacje. Numbers come from the document definitions (CDN.DokDefinicje), totals are
' computed from the lines. There is no table of exchange rates here, so amounts in a foreign
' currency are taken at the rate 1.
Imports System.Runtime.InteropServices
Imports CDNBase

Namespace CDNHlmn

    <ProgId("CDN.DokumentyHaMag")>
    Public Class DokumentyHaMag
        Implements IObiektZSesja
        Private _Sesja As Session

        Private Sub UstawSesje(Sesja As Session) Implements IObiektZSesja.UstawSesje
            _Sesja = Sesja
        End Sub

        ''' <summary>The saved document a SQL condition picks (e.g. "TrN_TrNID = 12"); the session saves its changes.</summary>
        Default Public ReadOnly Property Item(Index As Object) As DokumentHaMag
            Get
                Dim Id As Integer = ZnajdzId(_Sesja, "CDN.TraNag", "TrN_TrNID", Index)
                Dim Wynik As New DokumentHaMag(_Sesja)
                Using Baza As New Polaczenie(_Sesja.PolaczenieSQL)
                    Wynik.Wczytaj(Baza, Id)
                End Using
                _Sesja.Dodaj(Wynik)
                Return Wynik
            End Get
        End Property

        ''' <summary>A new document (dated today, net, in the buffer), written by the session's Save.</summary>
        Public Function AddNew() As DokumentHaMag
            Dim Wynik As New DokumentHaMag(_Sesja)
            _Sesja.Dodaj(Wynik)
            Return Wynik
        End Function
    End Class

    Public Class DokumentHaMag
        Implements IObiektSesji

        Friend ReadOnly Sesja As Session
        Private _ID As Integer
        Private _Zapisany As Boolean
        Private _Zmieniony As Boolean = True
        Private _DDfId As Integer
        Private _NumerNr As Integer
        Private _NumerPelny As String = ""
        Private _Bufor As Integer = 1
        Private _TypDokumentu As Integer
        Private _Rodzaj As Integer
        Private _NumerObcy As String = ""
        Private _TypNB As Integer = 1
        Private _MagazynZrodlowyID As Integer
        Private _DataDok As Date = Date.Today
        Private _DataWys As Date = Date.Today
        Private _DataSprzedazy As Date = Date.Today
        Private _Termin As Date = Date.Today
        Private _PodID As Integer
        Private _Podmiot As CDNHeal.Kontrahent
        Private _OdbID As Integer
        Private _Odbiorca As CDNHeal.Kontrahent
        Private _WalutaSymbol As String = "PLN"
        Private _Waluta As CDNHeal.Waluta
        Private _FPlId As Integer
        Private _FormaPlatnosci As OP_KASBOLib.FormaPlatnosci
        Private _Numerator As New OP_KASBOLib.Numerator
        Private ReadOnly _Elementy As ElementyHaMag

        ''' <summary>Orders (TrN_TrNID) this document was made from; marked and linked when it is first saved.</summary>
        Friend ReadOnly Zrodla As New List(Of Integer)
        Friend TypZrodel As Integer

        Friend Sub New(Sesja As Session)
            Me.Sesja = Sesja
            _Elementy = New ElementyHaMag(Me)
        End Sub

        Private Sub Zmiana()
            _Zmieniony = True
        End Sub

#Region "Nagłówek"
        Public ReadOnly Property ID As Integer
            Get
                Return _ID
            End Get
        End Property

        ''' <summary>1 = in the buffer (not approved), 0 = approved.</summary>
        Public ReadOnly Property Bufor As Integer
            Get
                Return _Bufor
            End Get
        End Property

        ''' <summary>Document class, e.g. 307 = PZ, 309 = ZD.</summary>
        Public Property TypDokumentu As Integer
            Get
                Return _TypDokumentu
            End Get
            Set(value As Integer)
                _TypDokumentu = value : Zmiana()
            End Set
        End Property

        ''' <summary>Document kind, e.g. 307000.</summary>
        Public Property Rodzaj As Integer
            Get
                Return _Rodzaj
            End Get
            Set(value As Integer)
                _Rodzaj = value : Zmiana()
            End Set
        End Property

        ''' <summary>The full number given when the document was saved.</summary>
        Public ReadOnly Property NumerPelny As String
            Get
                Return _NumerPelny
            End Get
        End Property

        Public Property NumerObcy As String
            Get
                Return _NumerObcy
            End Get
            Set(value As String)
                _NumerObcy = If(value, "") : Zmiana()
            End Set
        End Property

        ''' <summary>1 = prices and values are net, 2 = gross.</summary>
        Public Property TypNB As Integer
            Get
                Return _TypNB
            End Get
            Set(value As Integer)
                _TypNB = value : Zmiana()
            End Set
        End Property

        ''' <summary>Warehouse (Mag_MagId).</summary>
        Public Property MagazynZrodlowyID As Integer
            Get
                Return _MagazynZrodlowyID
            End Get
            Set(value As Integer)
                _MagazynZrodlowyID = value : Zmiana()
            End Set
        End Property

        Public Property DataDok As Date
            Get
                Return _DataDok
            End Get
            Set(value As Date)
                _DataDok = value : Zmiana()
            End Set
        End Property

        Public Property DataWys As Date
            Get
                Return _DataWys
            End Get
            Set(value As Date)
                _DataWys = value : Zmiana()
            End Set
        End Property

        Public Property DataSprzedazy As Date
            Get
                Return _DataSprzedazy
            End Get
            Set(value As Date)
                _DataSprzedazy = value : Zmiana()
            End Set
        End Property

        ''' <summary>Due date.</summary>
        Public Property Termin As Date
            Get
                Return _Termin
            End Get
            Set(value As Date)
                _Termin = value : Zmiana()
            End Set
        End Property

        Public Property Podmiot As CDNHeal.Kontrahent
            Get
                If IsNothing(_Podmiot) AndAlso _PodID <> 0 Then _Podmiot = Sesja.CreateObject("CDN.Kontrahenci").Item(_PodID)
                Return _Podmiot
            End Get
            Set(value As CDNHeal.Kontrahent)
                _Podmiot = value
                _PodID = If(IsNothing(value), 0, value.ID)
                Zmiana()
            End Set
        End Property

        Public Property Odbiorca As CDNHeal.Kontrahent
            Get
                If IsNothing(_Odbiorca) AndAlso _OdbID <> 0 Then _Odbiorca = Sesja.CreateObject("CDN.Kontrahenci").Item(_OdbID)
                Return _Odbiorca
            End Get
            Set(value As CDNHeal.Kontrahent)
                _Odbiorca = value
                _OdbID = If(IsNothing(value), 0, value.ID)
                Zmiana()
            End Set
        End Property

        ''' <summary>Document currency; Nothing is the home currency (PLN).</summary>
        Public Property Waluta As CDNHeal.Waluta
            Get
                Return _Waluta
            End Get
            Set(value As CDNHeal.Waluta)
                _Waluta = value
                _WalutaSymbol = If(IsNothing(value), "PLN", value.Symbol)
                Zmiana()
            End Set
        End Property

        Public Property FormaPlatnosci As OP_KASBOLib.FormaPlatnosci
            Get
                Return _FormaPlatnosci
            End Get
            Set(value As OP_KASBOLib.FormaPlatnosci)
                _FormaPlatnosci = value
                _FPlId = If(IsNothing(value), 0, value.ID)
                Zmiana()
            End Set
        End Property

        ''' <summary>Definition and, optionally, a full number from outside, applied on save.</summary>
        Public ReadOnly Property Numerator As OP_KASBOLib.Numerator
            Get
                Return _Numerator
            End Get
        End Property

        ''' <summary>Recalculates the document after its currency changed (Pole names what changed with it).</summary>
        Public Sub PrzeliczPoZmianieWaluty(Pole As String)
            ' Amounts are kept in the document currency and the rate is always 1 here, so the
            ' lines need no change; the totals below are always computed from them.
            Zmiana()
        End Sub

        Friend ReadOnly Property SymbolWaluty As String
            Get
                Return _WalutaSymbol
            End Get
        End Property

        ''' <summary>Takes the currency and the form of payment of another document.</summary>
        Friend Sub WalutaZ(Zrodlo As DokumentHaMag)
            _WalutaSymbol = Zrodlo._WalutaSymbol
            _FPlId = Zrodlo._FPlId
            Zmiana()
        End Sub

        ''' <summary>Links of this document to others (CDN.TraRelacje).</summary>
        Public ReadOnly Property Relacje As Relacje
            Get
                Return New Relacje(Me)
            End Get
        End Property

        Public ReadOnly Property Elementy As ElementyHaMag
            Get
                Return _Elementy
            End Get
        End Property
#End Region

#Region "Sumy"
        ''' <summary>Exchange rate of the document currency (no rates are kept here: 1).</summary>
        Private ReadOnly Property Kurs As Double
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property RazemNettoWal As Double
            Get
                Return Math.Round(_Elementy.Lista.Sum(Function(e) e.Netto), 2)
            End Get
        End Property

        Public ReadOnly Property RazemBruttoWal As Double
            Get
                Return Math.Round(_Elementy.Lista.Sum(Function(e) e.Brutto), 2)
            End Get
        End Property

        Public ReadOnly Property RazemNetto As Double
            Get
                Return Math.Round(RazemNettoWal * Kurs, 2)
            End Get
        End Property

        Public ReadOnly Property RazemBrutto As Double
            Get
                Return Math.Round(RazemBruttoWal * Kurs, 2)
            End Get
        End Property

        Public ReadOnly Property RazemVAT As Double
            Get
                Return Math.Round(RazemBrutto - RazemNetto, 2)
            End Get
        End Property
#End Region

#Region "Odczyt i zapis"
        Friend Sub Wczytaj(Baza As Polaczenie, Id As Integer)
            Dim W As DataRow = Wiersz(Baza, "CDN.TraNag", "TrN_TrNID", Id)
            _ID = Id
            _DDfId = Calkowita(W, "TrN_DDfId")
            _NumerNr = Calkowita(W, "TrN_NumerNr")
            _NumerPelny = Tekst(W, "TrN_NumerPelny")
            _Bufor = Calkowita(W, "TrN_Bufor")
            _TypDokumentu = Calkowita(W, "TrN_TypDokumentu")
            _Rodzaj = Calkowita(W, "TrN_Rodzaj")
            _NumerObcy = Tekst(W, "TrN_NumerObcy")
            _TypNB = Calkowita(W, "TrN_TypNB")
            _MagazynZrodlowyID = Calkowita(W, "TrN_MagZrdId")
            _DataDok = Data(W, "TrN_DataDok")
            _DataWys = Data(W, "TrN_DataWys")
            _DataSprzedazy = Data(W, "TrN_DataOpe")
            _Termin = Data(W, "TrN_Termin")
            _PodID = Calkowita(W, "TrN_PodID")
            _OdbID = Calkowita(W, "TrN_OdbID")
            _FPlId = Calkowita(W, "TrN_FPlId")
            _WalutaSymbol = Tekst(W, "TrN_Waluta")
            _Elementy.Wczytaj(Baza)
            _Zapisany = True
            _Zmieniony = False
            _Numerator = New OP_KASBOLib.Numerator
        End Sub

        Private ReadOnly Property Zmieniony As Boolean Implements IObiektSesji.Zmieniony
            Get
                Return _Zmieniony OrElse _Numerator.Zmieniony OrElse _Elementy.Zmienione
            End Get
        End Property

        Private ReadOnly Property KolejnoscZapisu As Integer Implements IObiektSesji.KolejnoscZapisu
            Get
                Return 3
            End Get
        End Property

        Private Function Naglowek() As Dictionary(Of String, Object)
            Return New Dictionary(Of String, Object) From {
                {"TrN_DDfId", _DDfId}, {"TrN_TypDokumentu", _TypDokumentu}, {"TrN_Rodzaj", _Rodzaj}, {"TrN_Bufor", _Bufor},
                {"TrN_NumerNr", _NumerNr}, {"TrN_NumerPelny", _NumerPelny}, {"TrN_NumerObcy", _NumerObcy},
                {"TrN_DataDok", _DataDok}, {"TrN_DataWys", _DataWys}, {"TrN_DataOpe", _DataSprzedazy}, {"TrN_Termin", _Termin},
                {"TrN_PodID", _PodID}, {"TrN_OdbID", If(_OdbID = 0, Nothing, CObj(_OdbID))},
                {"TrN_MagZrdId", _MagazynZrodlowyID}, {"TrN_FPlId", If(_FPlId = 0, Nothing, CObj(_FPlId))},
                {"TrN_TypNB", _TypNB}, {"TrN_Waluta", _WalutaSymbol},
                {"TrN_RazemNetto", RazemNetto}, {"TrN_RazemVAT", RazemVAT}, {"TrN_RazemBrutto", RazemBrutto},
                {"TrN_RazemNettoWal", RazemNettoWal}, {"TrN_RazemBruttoWal", RazemBruttoWal}}
        End Function

        ''' <summary>
        ''' Gives the number: the numerator's full number from outside, if set; otherwise the next
        ''' number of the definition in the year of DataDok, written by the definition's scheme.
        ''' The definition is the numerator's, or the document's own, or the first active one of
        ''' its class (DDf_Klasa = TypDokumentu).
        ''' </summary>
        Private Sub Numeruj(Baza As Polaczenie)
            Dim Definicja As DataRow
            Dim Wybrana As OP_KASBOLib.DefinicjaDokumentu = TryCast(_Numerator.DefinicjaDokumentu, OP_KASBOLib.DefinicjaDokumentu)
            If Not IsNothing(Wybrana) Then
                Definicja = Wiersz(Baza, "CDN.DokDefinicje", "DDf_DDfID", Wybrana.ID)
            ElseIf _DDfId <> 0 Then
                Definicja = Wiersz(Baza, "CDN.DokDefinicje", "DDf_DDfID", _DDfId)
            Else
                Dim Tabela As DataTable = Baza.Tabela("SELECT * FROM CDN.DokDefinicje WHERE DDf_Klasa = @p0 AND DDf_Nieaktywna = 0 ORDER BY DDf_DDfID", _TypDokumentu)
                If Tabela.Rows.Count = 0 Then Throw New COMException("Brak aktywnej definicji dokumentu dla typu " & _TypDokumentu & ".")
                Definicja = Tabela.Rows(0)
            End If
            _DDfId = Calkowita(Definicja, "DDf_DDfID")
            If (_Numerator.NumerPelny & "").Trim <> "" Then
                _NumerNr = 0
                _NumerPelny = _Numerator.NumerPelny.Trim
                Exit Sub
            End If
            Dim Od As New Date(_DataDok.Year, 1, 1)
            Dim Ostatni As Object = Baza.Wartosc("SELECT MAX(TrN_NumerNr) FROM CDN.TraNag WHERE TrN_DDfId = @p0 AND TrN_DataDok >= @p1 AND TrN_DataDok < @p2 AND TrN_TrNID <> @p3",
                                                 _DDfId, Od, Od.AddYears(1), _ID)
            _NumerNr = If(IsNothing(Ostatni), 0, CInt(Ostatni)) + 1
            Dim Schemat As String = Tekst(Definicja, "DDf_Schemat").Trim
            If Schemat = "" Then Schemat = "@symbol/@numer/@rok"
            _NumerPelny = Schemat.Replace("@symbol", Tekst(Definicja, "DDf_Symbol").Trim) _
                                 .Replace("@numer", _NumerNr.ToString) _
                                 .Replace("@miesiac", _DataDok.Month.ToString("00")) _
                                 .Replace("@rok", _DataDok.Year.ToString)
        End Sub

        Private Sub Zapisz(Baza As Polaczenie) Implements IObiektSesji.Zapisz
            If _Zapisany = False OrElse _Numerator.Zmieniony Then Numeruj(Baza)
            If _Zapisany Then
                Baza.Zmien("CDN.TraNag", "TrN_TrNID", _ID, Naglowek())
            Else
                Dim Kolumny As Dictionary(Of String, Object) = Naglowek()
                Kolumny.Add("TrN_ZwroconoCalaIlosc", 0)
                _ID = Baza.Wstaw("CDN.TraNag", Kolumny)
                For Each Zrodlo As Integer In Zrodla
                    Baza.Wykonaj("UPDATE CDN.TraNag SET TrN_ZwroconoCalaIlosc = 1 WHERE TrN_TrNID = @p0", Zrodlo)
                    Baza.Wstaw("CDN.TraRelacje", New Dictionary(Of String, Object) From {
                        {"TrR_TrNId", Zrodlo}, {"TrR_TrNTyp", TypZrodel}, {"TrR_FaTyp", _TypDokumentu}, {"TrR_FaId", _ID}})
                Next
            End If
            _Elementy.Zapisz(Baza, _ID)
        End Sub

        Private Sub Zapisano() Implements IObiektSesji.Zapisano
            _Zapisany = True
            _Zmieniony = False
            _Numerator.Zmieniony = False
            Zrodla.Clear()
            _Elementy.Zapisano()
        End Sub

        Private Function Wycofaj() As Boolean Implements IObiektSesji.Wycofaj
            _Elementy.Wycofaj()
            If Not _Zapisany Then
                _ID = 0
                _NumerNr = 0
                _NumerPelny = ""
                Return True
            End If
            Return False
        End Function
#End Region

    End Class

    ''' <summary>Links of a document (CDN.TraRelacje).</summary>
    Public Class Relacje
        Private ReadOnly _Dokument As DokumentHaMag

        Friend Sub New(Dokument As DokumentHaMag)
            _Dokument = Dokument
        End Sub

        ''' <summary>Fields TrR_TrRId, TrR_TrNId, TrR_TrNTyp, TrR_FaTyp, TrR_FaId of the links from this document.</summary>
        Public ReadOnly Property Recordset As ADODB.Recordset
            Get
                Using Baza As New Polaczenie(_Dokument.Sesja.PolaczenieSQL)
                    Return ADODB.Recordset.ZTabeli(
                        Baza.Tabela("SELECT TrR_TrRId, TrR_TrNId, TrR_TrNTyp, TrR_FaTyp, TrR_FaId FROM CDN.TraRelacje WHERE TrR_TrNId = @p0 ORDER BY TrR_TrRId", _Dokument.ID),
                        _Dokument.Sesja.Connection)
                End Using
            End Get
        End Property
    End Class

    ''' <summary>Lines of a document, numbered from 0.</summary>
    Public Class ElementyHaMag
        Implements IEnumerable

        Private ReadOnly _Dokument As DokumentHaMag
        Friend ReadOnly Lista As New List(Of ElementHaMagClass)
        Private ReadOnly _Usuniete As New List(Of Integer)

        Friend Sub New(Dokument As DokumentHaMag)
            _Dokument = Dokument
        End Sub

        Friend ReadOnly Property Dokument As DokumentHaMag
            Get
                Return _Dokument
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        ''' <summary>The line at a position (from 0), or the saved line a SQL condition over CDN.TraElem picks (e.g. " Tre_TwrKod = 'X' ").</summary>
        Default Public ReadOnly Property Item(Index As Object) As ElementHaMag
            Get
                If TypeOf Index Is String Then
                    Dim Id As Object
                    Using Baza As New Polaczenie(_Dokument.Sesja.PolaczenieSQL)
                        Id = Baza.Wartosc("SELECT TrE_TrEID FROM CDN.TraElem WHERE TrE_TrNId = @p0 AND (" & CStr(Index) & ") ORDER BY TrE_Lp, TrE_TrEID", _Dokument.ID)
                    End Using
                    Dim Element As ElementHaMagClass = If(IsNothing(Id), Nothing, Lista.FirstOrDefault(Function(e) e.TrEID = CInt(Id)))
                    If IsNothing(Element) Then Throw New COMException("Nie znaleziono pozycji dokumentu: " & CStr(Index))
                    Return Element
                End If
                Dim Nr As Integer = CInt(Index)
                If Nr < 0 OrElse Nr >= Lista.Count Then Throw New COMException("Nie ma pozycji numer " & Nr & ".")
                Return Lista(Nr)
            End Get
        End Property

        Public Sub Delete(Index As Integer)
            If Index < 0 OrElse Index >= Lista.Count Then Throw New COMException("Nie ma pozycji numer " & Index & ".")
            If Lista(Index).TrEID <> 0 Then _Usuniete.Add(Lista(Index).TrEID)
            Lista.RemoveAt(Index)
        End Sub

        ''' <summary>A new line (an ElementHaMagClass) at the end, with the next Lp.</summary>
        Public Function AddNew() As ElementHaMag
            Dim Element As New ElementHaMagClass(Me)
            Element.Lp = If(Lista.Count = 0, 1, Lista.Max(Function(e) e.Lp) + 1)
            Lista.Add(Element)
            Return Element
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Lista.ToList().GetEnumerator()
        End Function

        Friend ReadOnly Property Zmienione As Boolean
            Get
                Return _Usuniete.Count > 0 OrElse Lista.Any(Function(e) e.Zmieniony)
            End Get
        End Property

        Friend Sub Wczytaj(Baza As Polaczenie)
            Lista.Clear()
            _Usuniete.Clear()
            For Each W As DataRow In Baza.Tabela("SELECT * FROM CDN.TraElem WHERE TrE_TrNId = @p0 ORDER BY TrE_Lp, TrE_TrEID", _Dokument.ID).Rows
                Dim Element As New ElementHaMagClass(Me)
                Element.Wczytaj(Baza, W)
                Lista.Add(Element)
            Next
        End Sub

        Friend Sub Zapisz(Baza As Polaczenie, TrNId As Integer)
            For Each Id As Integer In _Usuniete
                Baza.Wykonaj("DELETE FROM CDN.TraElem WHERE TrE_TrEID = @p0", Id)
            Next
            For Each Element As ElementHaMagClass In Lista
                If Element.Zmieniony Then Element.Zapisz(Baza, TrNId)
            Next
        End Sub

        Friend Sub Zapisano()
            _Usuniete.Clear()
            For Each Element As ElementHaMagClass In Lista
                Element.Zapisano()
            Next
        End Sub

        Friend Sub Wycofaj()
            For Each Element As ElementHaMagClass In Lista
                Element.Wycofaj()
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A document line. The price (CenaT, the same as CenaW) is per unit of JM in the document
    ''' currency, net or gross as the document's TypNB says; values follow from price and quantity
    ''' unless a value was set directly.
    ''' </summary>
    Public Class ElementHaMag
        Private ReadOnly _Elementy As ElementyHaMag
        Friend TrEID As Integer
        Private _Zapisany As Boolean
        Friend Zmieniony As Boolean = True

        Private _Lp As Integer
        Private _TwrId As Integer
        Private _TowarKod As String = ""
        Private _TowarNazwa As String = ""
        Private _TowarEAN As String = ""
        Private _TowarNumerKat As String = ""
        Private _TowarKodDostawcy As String = ""
        Private _TowarOpis As String = ""
        Private _JM As String = ""
        Private _PrzelicznikL As Double = 1
        Private _PrzelicznikM As Double = 1
        Private _IloscJM As Double
        Private _Cena As Double
        Private _Wartosc As Double?
        Private _Stawka As Double
        Private _Flaga As Integer = 2
        Private _SymbolWaluty As String = ""

        Friend Sub New(Elementy As ElementyHaMag)
            _Elementy = Elementy
        End Sub

        Private ReadOnly Property Dokument As DokumentHaMag
            Get
                Return _Elementy.Dokument
            End Get
        End Property

        Private Sub Zmiana()
            Zmieniony = True
        End Sub

        Public Property Lp As Integer
            Get
                Return _Lp
            End Get
            Set(value As Integer)
                _Lp = value : Zmiana()
            End Set
        End Property

        ''' <summary>Setting the code picks the product (CDN.Towary): its name, codes, base unit and purchase VAT.</summary>
        Public Property TowarKod As String
            Get
                Return _TowarKod
            End Get
            Set(value As String)
                Dim Tabela As DataTable
                Using Baza As New Polaczenie(Dokument.Sesja.PolaczenieSQL)
                    Tabela = Baza.Tabela("SELECT * FROM CDN.Towary WHERE Twr_Kod = @p0", If(value, ""))
                End Using
                If Tabela.Rows.Count = 0 Then Throw New COMException("Nie znaleziono towaru o kodzie " & value & ".")
                Dim W As DataRow = Tabela.Rows(0)
                _TwrId = Calkowita(W, "Twr_TwrId")
                _TowarKod = Tekst(W, "Twr_Kod")
                _TowarNazwa = Tekst(W, "Twr_Nazwa")
                _TowarEAN = Tekst(W, "Twr_EAN")
                _TowarNumerKat = Tekst(W, "Twr_NumerKat")
                _TowarKodDostawcy = Tekst(W, "Twr_KodDostawcy")
                _JM = Tekst(W, "Twr_JM")
                _PrzelicznikL = 1
                _PrzelicznikM = 1
                _Stawka = Liczba(W, "Twr_StawkaZak")
                _Flaga = Calkowita(W, "Twr_FlagaZak")
                Zmiana()
            End Set
        End Property

        Public ReadOnly Property TowarNazwa As String
            Get
                Return _TowarNazwa
            End Get
        End Property

        ''' <summary>Sets the product name on this line only.</summary>
        Public Sub UstawNazweTowaru(Nazwa As String)
            _TowarNazwa = If(Nazwa, "") : Zmiana()
        End Sub

        Public ReadOnly Property TowarEAN As String
            Get
                Return _TowarEAN
            End Get
        End Property

        Public ReadOnly Property TowarNumerKat As String
            Get
                Return _TowarNumerKat
            End Get
        End Property

        Public ReadOnly Property TowarKodDostawcy As String
            Get
                Return _TowarKodDostawcy
            End Get
        End Property

        Public Property TowarOpis As String
            Get
                Return _TowarOpis
            End Get
            Set(value As String)
                _TowarOpis = If(value, "") : Zmiana()
            End Set
        End Property

        ''' <summary>Units of the product: fields Twr_TwrId, JM, PrzelicznikL, PrzelicznikM; the base unit first, then CDN.TwrJMZ.</summary>
        Public ReadOnly Property TowarInfoJM As ADODB.Recordset
            Get
                Using Baza As New Polaczenie(Dokument.Sesja.PolaczenieSQL)
                    Return ADODB.Recordset.ZTabeli(Jednostki(Baza), Dokument.Sesja.Connection)
                End Using
            End Get
        End Property

        Private Function Jednostki(Baza As Polaczenie) As DataTable
            Dim Wynik As New DataTable
            Wynik.Columns.Add("Twr_TwrId", GetType(Integer))
            Wynik.Columns.Add("JM", GetType(String))
            Wynik.Columns.Add("PrzelicznikL", GetType(Double))
            Wynik.Columns.Add("PrzelicznikM", GetType(Double))
            If _TwrId = 0 Then Return Wynik
            Dim Podstawowa As Object = Baza.Wartosc("SELECT Twr_JM FROM CDN.Towary WHERE Twr_TwrId = @p0", _TwrId)
            Wynik.Rows.Add(_TwrId, If(Podstawowa, "").ToString, 1.0, 1.0)
            For Each W As DataRow In Baza.Tabela("SELECT TwJZ_JM, TwJZ_JMPrzelicznikL, TwJZ_JMPrzelicznikM FROM CDN.TwrJMZ WHERE TwJZ_TwrID = @p0", _TwrId).Rows
                Wynik.Rows.Add(_TwrId, Tekst(W, "TwJZ_JM"), Liczba(W, "TwJZ_JMPrzelicznikL"), Liczba(W, "TwJZ_JMPrzelicznikM"))
            Next
            Return Wynik
        End Function

        ''' <summary>
        ''' Unit of the line. A unit of the product (compared without case) takes its conversion
        ''' from CDN.TwrJMZ; any other text is kept as given, converted 1:1.
        ''' </summary>
        Public Property JM As String
            Get
                Return _JM
            End Get
            Set(value As String)
                _JM = If(value, "")
                _PrzelicznikL = 1
                _PrzelicznikM = 1
                Using Baza As New Polaczenie(Dokument.Sesja.PolaczenieSQL)
                    For Each W As DataRow In Jednostki(Baza).Rows
                        If String.Equals(CStr(W("JM")).Trim, _JM.Trim, StringComparison.OrdinalIgnoreCase) Then
                            _JM = CStr(W("JM"))
                            If CDbl(W("PrzelicznikL")) <> 0 AndAlso CDbl(W("PrzelicznikM")) <> 0 Then
                                _PrzelicznikL = CDbl(W("PrzelicznikL"))
                                _PrzelicznikM = CDbl(W("PrzelicznikM"))
                            End If
                            Exit For
                        End If
                    Next
                End Using
                Zmiana()
            End Set
        End Property

        ''' <summary>Quantity in JM.</summary>
        Public Property IloscJM As Double
            Get
                Return _IloscJM
            End Get
            Set(value As Double)
                _IloscJM = value
                _Wartosc = Nothing
                Zmiana()
            End Set
        End Property

        ''' <summary>Quantity in the product's base unit.</summary>
        Friend ReadOnly Property Ilosc As Double
            Get
                Return Math.Round(_IloscJM * _PrzelicznikL / _PrzelicznikM, 4)
            End Get
        End Property

        Public Property CenaW As Double
            Get
                Return CenaT
            End Get
            Set(value As Double)
                CenaT = value
            End Set
        End Property

        Public Property CenaT As Double
            Get
                Return _Cena
            End Get
            Set(value As Double)
                _Cena = value
                _Wartosc = Nothing
                Zmiana()
            End Set
        End Property

        ''' <summary>Sets the price and the currency it is in.</summary>
        Public Sub UstawCenewWalucie(Cena As Double, Waluta As String)
            SymbolWaluty = Waluta
            CenaT = Cena
        End Sub

        Public Property SymbolWaluty As String
            Get
                Return _SymbolWaluty
            End Get
            Set(value As String)
                _SymbolWaluty = If(value, "") : Zmiana()
            End Set
        End Property

        Public Property Stawka As Double
            Get
                Return _Stawka
            End Get
            Set(value As Double)
                _Stawka = value : Zmiana()
            End Set
        End Property

        Public Property StawkaVAT As Double
            Get
                Return Stawka
            End Get
            Set(value As Double)
                Stawka = value
            End Set
        End Property

        ''' <summary>2 = the rate Stawka applies, 1 = exempt, 4 = not subject.</summary>
        Public Property Flaga As Integer
            Get
                Return _Flaga
            End Get
            Set(value As Integer)
                _Flaga = value : Zmiana()
            End Set
        End Property

        Private ReadOnly Property StawkaEfektywna As Double
            Get
                Return If(_Flaga = 2, _Stawka, 0)
            End Get
        End Property

        Private ReadOnly Property OdNetto As Boolean
            Get
                Return Dokument.TypNB <> 2
            End Get
        End Property

        ''' <summary>Value of the line in the way the document counts (net or gross).</summary>
        Private ReadOnly Property WartoscPodstawy As Double
            Get
                Return If(_Wartosc.HasValue, _Wartosc.Value, Math.Round(_Cena * _IloscJM, 2))
            End Get
        End Property

        Friend ReadOnly Property Netto As Double
            Get
                If OdNetto Then Return WartoscPodstawy
                Return Math.Round(WartoscPodstawy - VAT, 2)
            End Get
        End Property

        Friend ReadOnly Property Brutto As Double
            Get
                If OdNetto Then Return Math.Round(WartoscPodstawy + VAT, 2)
                Return WartoscPodstawy
            End Get
        End Property

        Private ReadOnly Property VAT As Double
            Get
                If OdNetto Then Return Math.Round(WartoscPodstawy * StawkaEfektywna / 100, 2)
                Return Math.Round(WartoscPodstawy * StawkaEfektywna / (100 + StawkaEfektywna), 2)
            End Get
        End Property

        ''' <summary>Net value; setting it sets the price from the quantity.</summary>
        Public Property WartoscNetto As Double
            Get
                Return Netto
            End Get
            Set(value As Double)
                If OdNetto Then
                    UstawWartosc(value)
                Else
                    UstawWartosc(Math.Round(value * (100 + StawkaEfektywna) / 100, 2))
                End If
            End Set
        End Property

        ''' <summary>Gross value; setting it sets the price from the quantity.</summary>
        Public Property WartoscBrutto As Double
            Get
                Return Brutto
            End Get
            Set(value As Double)
                If OdNetto Then
                    UstawWartosc(Math.Round(value * 100 / (100 + StawkaEfektywna), 2))
                Else
                    UstawWartosc(value)
                End If
            End Set
        End Property

        Private Sub UstawWartosc(Wartosc As Double)
            _Cena = If(_IloscJM = 0, 0, Math.Round(Wartosc / _IloscJM, 4))
            _Wartosc = Math.Round(Wartosc, 2)
            Zmiana()
        End Sub

        Friend Sub Wczytaj(Baza As Polaczenie, W As DataRow)
            TrEID = Calkowita(W, "TrE_TrEID")
            _Lp = Calkowita(W, "TrE_Lp")
            _TwrId = Calkowita(W, "TrE_TwrId")
            _TowarKod = Tekst(W, "TrE_TwrKod")
            _TowarNazwa = Tekst(W, "TrE_TwrNazwa")
            _TowarOpis = Tekst(W, "TrE_TwrOpis")
            _TowarEAN = Tekst(W, "TrE_TwrEAN")
            _TowarNumerKat = Tekst(W, "TrE_TwrNumerKat")
            _TowarKodDostawcy = Tekst(W, "TrE_TwrKodDostawcy")
            _JM = Tekst(W, "TrE_JM")
            _IloscJM = Liczba(W, "TrE_IloscJM")
            _Cena = Liczba(W, "TrE_CenaT")
            _Stawka = Liczba(W, "TrE_Stawka")
            _Flaga = Calkowita(W, "TrE_Flaga")
            _SymbolWaluty = Tekst(W, "TrE_Waluta")
            _Wartosc = If(Dokument.TypNB = 2, Liczba(W, "TrE_WartoscBrutto"), Liczba(W, "TrE_WartoscNetto"))
            ' The product's codes as its card holds them now; the line's copy when the product is gone.
            Dim Towar As DataTable = Baza.Tabela("SELECT Twr_EAN, Twr_NumerKat, Twr_KodDostawcy FROM CDN.Towary WHERE Twr_TwrId = @p0", _TwrId)
            If Towar.Rows.Count > 0 Then
                _TowarEAN = Tekst(Towar.Rows(0), "Twr_EAN")
                _TowarNumerKat = Tekst(Towar.Rows(0), "Twr_NumerKat")
                _TowarKodDostawcy = Tekst(Towar.Rows(0), "Twr_KodDostawcy")
            End If
            ' The conversion of the line's unit is the product's (CDN.TwrJMZ).
            For Each J As DataRow In Jednostki(Baza).Rows
                If String.Equals(CStr(J("JM")).Trim, _JM.Trim, StringComparison.OrdinalIgnoreCase) AndAlso CDbl(J("PrzelicznikL")) <> 0 AndAlso CDbl(J("PrzelicznikM")) <> 0 Then
                    _PrzelicznikL = CDbl(J("PrzelicznikL"))
                    _PrzelicznikM = CDbl(J("PrzelicznikM"))
                    Exit For
                End If
            Next
            _Zapisany = True
            Zmieniony = False
        End Sub

        ''' <summary>Copies the line of another document (an order being converted).</summary>
        Friend Sub Kopiuj(Zrodlo As ElementHaMag)
            _TwrId = Zrodlo._TwrId
            _TowarKod = Zrodlo._TowarKod
            _TowarNazwa = Zrodlo._TowarNazwa
            _TowarEAN = Zrodlo._TowarEAN
            _TowarNumerKat = Zrodlo._TowarNumerKat
            _TowarKodDostawcy = Zrodlo._TowarKodDostawcy
            _TowarOpis = Zrodlo._TowarOpis
            _JM = Zrodlo._JM
            _PrzelicznikL = Zrodlo._PrzelicznikL
            _PrzelicznikM = Zrodlo._PrzelicznikM
            _IloscJM = Zrodlo._IloscJM
            _Cena = Zrodlo._Cena
            _Wartosc = Zrodlo._Wartosc
            _Stawka = Zrodlo._Stawka
            _Flaga = Zrodlo._Flaga
            _SymbolWaluty = Zrodlo._SymbolWaluty
            Zmiana()
        End Sub

        Friend Sub Zapisz(Baza As Polaczenie, TrNId As Integer)
            If _TwrId = 0 Then Throw New COMException("Pozycja " & _Lp & ": nie wybrano towaru.")
            Dim Kolumny As New Dictionary(Of String, Object) From {
                {"TrE_TrNId", TrNId}, {"TrE_Lp", _Lp}, {"TrE_TwrId", _TwrId}, {"TrE_TwrKod", _TowarKod}, {"TrE_TwrNazwa", _TowarNazwa},
                {"TrE_TwrOpis", _TowarOpis}, {"TrE_TwrEAN", _TowarEAN}, {"TrE_TwrNumerKat", _TowarNumerKat},
                {"TrE_TwrKodDostawcy", _TowarKodDostawcy}, {"TrE_JM", _JM},
                {"TrE_Ilosc", Ilosc}, {"TrE_IloscJM", _IloscJM}, {"TrE_CenaW", _Cena}, {"TrE_CenaT", _Cena},
                {"TrE_Stawka", _Stawka}, {"TrE_Flaga", _Flaga},
                {"TrE_Waluta", If(_SymbolWaluty = "", Dokument.SymbolWaluty, _SymbolWaluty)},
                {"TrE_WartoscNetto", Netto}, {"TrE_WartoscBrutto", Brutto}}
            If _Zapisany Then
                Baza.Zmien("CDN.TraElem", "TrE_TrEID", TrEID, Kolumny)
            Else
                TrEID = Baza.Wstaw("CDN.TraElem", Kolumny)
            End If
        End Sub

        Friend Sub Zapisano()
            _Zapisany = True
            Zmieniony = False
        End Sub

        Friend Sub Wycofaj()
            If Not _Zapisany Then TrEID = 0
        End Sub
    End Class

    ''' <summary>The class behind ElementHaMag; every line object is one.</summary>
    Public Class ElementHaMagClass
        Inherits ElementHaMag

        Friend Sub New(Elementy As ElementyHaMag)
            MyBase.New(Elementy)
        End Sub
    End Class

    ''' <summary>Warehouse-document services that need no session.</summary>
    Public Class SerwisHaMag

        ''' <summary>
        ''' Makes one document of class TypDocelowy (e.g. 307 = PZ) from the orders whose TrN_TrNID
        ''' the first field of Zrodla holds (opened on the company's connection): header and lines
        ''' are copied, the new document is numbered by the first active definition of its class,
        ''' dated today and left in the buffer; each order is marked as converted
        ''' (TrN_ZwroconoCalaIlosc = 1) and linked in CDN.TraRelacje. Returns its TrN_TrNID in NowyID.
        ''' TypZrodla is the orders' class; Opcje, Wynik1 and Wynik2 are not used.
        ''' </summary>
        Public Sub AgregujDokumenty2(TypZrodla As Integer, Zrodla As ADODB.Recordset, Opcje As Integer, TypDocelowy As Integer, ByRef Wynik1 As Integer, ByRef Wynik2 As Integer, ByRef NowyID As Integer)
            If IsNothing(Zrodla) OrElse IsNothing(Zrodla.Polaczenie) Then Throw New COMException("AgregujDokumenty2: zestaw dokumentów nie jest otwarty.")
            Dim Sesja As Session = New Login(Zrodla.Polaczenie.ConnectionString).CreateSession()
            Dim Nowy As DokumentHaMag = CType(Sesja.CreateObject("CDN.DokumentyHaMag"), DokumentyHaMag).AddNew()
            Nowy.TypZrodel = TypZrodla
            Dim Pierwszy As Boolean = True
            For Each Wiersz_Zrodla As DataRow In Zrodla.Tabela.Rows
                Dim Id As Integer = CInt(Wiersz_Zrodla(0))
                Dim Zamowienie As New DokumentHaMag(Sesja)
                Using Baza As New Polaczenie(Sesja.PolaczenieSQL)
                    Zamowienie.Wczytaj(Baza, Id)
                End Using
                If Zamowienie.TypDokumentu <> TypZrodla Then
                    Throw New COMException("Dokument " & Zamowienie.NumerPelny & " nie jest typu " & TypZrodla & ".")
                End If
                If Pierwszy Then
                    Nowy.TypDokumentu = TypDocelowy
                    Nowy.Rodzaj = TypDocelowy * 1000
                    Nowy.TypNB = Zamowienie.TypNB
                    Nowy.MagazynZrodlowyID = Zamowienie.MagazynZrodlowyID
                    Nowy.Podmiot = Zamowienie.Podmiot
                    Nowy.Odbiorca = Zamowienie.Odbiorca
                    Nowy.NumerObcy = Zamowienie.NumerObcy
                    Nowy.WalutaZ(Zamowienie)
                    Pierwszy = False
                End If
                For Each Pozycja As ElementHaMagClass In Zamowienie.Elementy.Lista
                    Nowy.Elementy.AddNew().Kopiuj(Pozycja)
                Next
                Nowy.Zrodla.Add(Id)
            Next
            If Pierwszy Then Throw New COMException("AgregujDokumenty2: brak dokumentów do przekształcenia.")
            Sesja.Save()
            NowyID = Nowy.ID
        End Sub

    End Class

End Namespace
