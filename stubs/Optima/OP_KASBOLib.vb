' Stand-in for Comarch Optima's OP_KASBOLib COM library (document numerator, document
' definitions, forms of payment). Not the real API: only the members the program and
' JK_Bibliotekax_4 call; definitions live in CDN.DokDefinicje and forms of payment in
' CDN.FormyPlatnosci of the company database.
Imports System.Runtime.InteropServices
Imports CDNBase

Namespace OP_KASBOLib

    ''' <summary>
    ''' Numbering of one document: the definition it is numbered by and, when set, a full number
    ''' given from outside. Both are applied when the document is saved.
    ''' </summary>
    Public Class Numerator
        Private _DefinicjaDokumentu As Object
        Private _NumerPelny As String = ""

        ''' <summary>Set by a change of DefinicjaDokumentu or NumerPelny; the document then renumbers on save.</summary>
        Friend Zmieniony As Boolean

        ''' <summary>A DefinicjaDokumentu from CDN.DefinicjeDokumentow.</summary>
        Public Property DefinicjaDokumentu As Object
            Get
                Return _DefinicjaDokumentu
            End Get
            Set(value As Object)
                If Not IsNothing(value) AndAlso Not TypeOf value Is DefinicjaDokumentu Then
                    Throw New COMException("Numerator: oczekiwano definicji dokumentu.")
                End If
                _DefinicjaDokumentu = value
                Zmieniony = True
            End Set
        End Property

        ''' <summary>A full number from outside (e.g. the supplier's), used instead of a generated one.</summary>
        Public Property NumerPelny As String
            Get
                Return _NumerPelny
            End Get
            Set(value As String)
                _NumerPelny = If(value, "")
                Zmieniony = True
            End Set
        End Property
    End Class

    <ProgId("CDN.DefinicjeDokumentow")>
    Public Class DefinicjeDokumentow
        Implements IObiektZSesja
        Private _Sesja As Session

        Private Sub UstawSesje(Sesja As Session) Implements IObiektZSesja.UstawSesje
            _Sesja = Sesja
        End Sub

        ''' <summary>The definition a SQL condition picks (e.g. "DDf_Nieaktywna = 0 and DDf_Symbol='PZ'").</summary>
        Default Public ReadOnly Property Item(Index As Object) As DefinicjaDokumentu
            Get
                Dim Id As Integer = ZnajdzId(_Sesja, "CDN.DokDefinicje", "DDf_DDfID", Index)
                Return New DefinicjaDokumentu(Wiersz(_Sesja, "CDN.DokDefinicje", "DDf_DDfID", Id))
            End Get
        End Property
    End Class

    Public Class DefinicjaDokumentu
        Private ReadOnly _ID As Integer
        Private ReadOnly _Symbol As String
        Friend ReadOnly Schemat As String

        Friend Sub New(Wiersz As DataRow)
            _ID = Calkowita(Wiersz, "DDf_DDfID")
            _Symbol = Tekst(Wiersz, "DDf_Symbol")
            Schemat = Tekst(Wiersz, "DDf_Schemat")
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

    <ProgId("CDN.FormyPlatnosci")>
    Public Class FormyPlatnosci
        Implements IObiektZSesja
        Private _Sesja As Session

        Private Sub UstawSesje(Sesja As Session) Implements IObiektZSesja.UstawSesje
            _Sesja = Sesja
        End Sub

        ''' <summary>The form of payment a SQL condition picks (e.g. "FPl_Nazwa='przelew'").</summary>
        Default Public ReadOnly Property Item(Index As Object) As FormaPlatnosci
            Get
                Dim Id As Integer = ZnajdzId(_Sesja, "CDN.FormyPlatnosci", "FPl_FPlId", Index)
                Dim Wiersz_Formy As DataRow = Wiersz(_Sesja, "CDN.FormyPlatnosci", "FPl_FPlId", Id)
                Return New FormaPlatnosci(Id, Tekst(Wiersz_Formy, "FPl_Nazwa"))
            End Get
        End Property
    End Class

    Public Class FormaPlatnosci
        Private ReadOnly _ID As Integer
        Private ReadOnly _Nazwa As String

        Friend Sub New(ID As Integer, Nazwa As String)
            _ID = ID
            _Nazwa = Nazwa
        End Sub

        Public ReadOnly Property ID As Integer
            Get
                Return _ID
            End Get
        End Property

        Public ReadOnly Property Nazwa As String
            Get
                Return _Nazwa
            End Get
        End Property
    End Class

End Namespace
