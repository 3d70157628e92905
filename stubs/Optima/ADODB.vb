' Stand-in for ADODB (Microsoft ActiveX Data Objects) as the Optima session hands it out. Not the
' real library: a Connection that only carries the company database's SqlClient connection
' string, and a read-only, client-side Recordset over a DataTable with the called members only.
Imports System.Runtime.InteropServices

Namespace ADODB

    Public Class Connection
        ''' <summary>SqlClient connection string of the company database.</summary>
        Public Property ConnectionString As String
    End Class

    <ProgId("ADODB.Recordset")>
    Public Class Recordset
        Private _Tabela As New DataTable
        Private _Widok As DataView
        Private _Pozycja As Integer
        Private _Filtr As Object = ""

        ''' <summary>The connection the recordset was opened on.</summary>
        Friend Polaczenie As Connection

        Friend Shared Function ZTabeli(Tabela As DataTable, Polaczenie As Connection) As Recordset
            Dim Wynik As New Recordset
            Wynik.Polaczenie = Polaczenie
            Wynik.Ustaw(Tabela)
            Return Wynik
        End Function

        Private Sub Ustaw(Tabela As DataTable)
            _Tabela = Tabela
            _Widok = New DataView(_Tabela)
            _Filtr = ""
            _Pozycja = 0
        End Sub

        ''' <summary>
        ''' Runs the SQL text Source on ActiveConnection (an ADODB.Connection or a connection string)
        ''' and keeps the whole result; the cursor and lock arguments change nothing here.
        ''' </summary>
        Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As Integer = -1, Optional LockType As Integer = -1, Optional Options As Integer = -1)
            If TypeOf ActiveConnection Is Connection Then
                Polaczenie = DirectCast(ActiveConnection, Connection)
            ElseIf TypeOf ActiveConnection Is String Then
                Polaczenie = New Connection With {.ConnectionString = CStr(ActiveConnection)}
            End If
            If IsNothing(Polaczenie) Then Throw New COMException("Recordset.Open: brak połączenia.")
            Using Baza As New CDNBase.Polaczenie(Polaczenie.ConnectionString)
                Ustaw(Baza.Tabela(CStr(Source)))
            End Using
        End Sub

        Public ReadOnly Property RecordCount As Integer
            Get
                Return _Widok.Count
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return _Pozycja >= _Widok.Count
            End Get
        End Property

        Public Sub MoveFirst()
            _Pozycja = 0
        End Sub

        Public Sub MoveNext()
            If EOF Then Throw New COMException("Recordset: bieżący rekord jest poza zakresem (EOF).")
            _Pozycja += 1
        End Sub

        Public Sub MoveLast()
            If _Widok.Count = 0 Then Throw New COMException("Recordset: brak rekordów.")
            _Pozycja = _Widok.Count - 1
        End Sub

        ''' <summary>Fields of the current record.</summary>
        Public ReadOnly Property Fields As Fields
            Get
                Return New Fields(Me)
            End Get
        End Property

        Friend Function Biezacy() As DataRowView
            If EOF Then Throw New COMException("Recordset: bieżący rekord jest poza zakresem (EOF).")
            Return _Widok(_Pozycja)
        End Function

        Friend ReadOnly Property Tabela As DataTable
            Get
                Return _Tabela
            End Get
        End Property

        ''' <summary>
        ''' A condition over the columns such as " trr_trnid = 5 and trr_fatyp = 307", applied on the
        ''' client (DataView.RowFilter); "" or 0 shows every row again. Moves to the first record.
        ''' </summary>
        Public Property Filter As Object
            Get
                Return _Filtr
            End Get
            Set(value As Object)
                Dim Tekst As String = If(IsNothing(value) OrElse IsNumeric(value), "", CStr(value))
                _Widok.RowFilter = Tekst
                _Filtr = If(Tekst = "", CObj(""), value)
                _Pozycja = 0
            End Set
        End Property

        ''' <summary>
        ''' Rows from the current record on (all remaining when Rows is -1) as an array indexed
        ''' (field, row); moves past the rows it returned.
        ''' </summary>
        Public Function GetRows(Optional Rows As Integer = -1) As Object
            If EOF Then Throw New COMException("Recordset: bieżący rekord jest poza zakresem (EOF).")
            Dim Ile As Integer = _Widok.Count - _Pozycja
            If Rows >= 0 AndAlso Rows < Ile Then Ile = Rows
            Dim Wynik(_Tabela.Columns.Count - 1, Ile - 1) As Object
            For r As Integer = 0 To Ile - 1
                For f As Integer = 0 To _Tabela.Columns.Count - 1
                    Wynik(f, r) = _Widok(_Pozycja + r)(f)
                Next
            Next
            _Pozycja += Ile
            Return Wynik
        End Function
    End Class

    Public Class Fields
        Private ReadOnly _Recordset As Recordset

        Friend Sub New(Recordset As Recordset)
            _Recordset = Recordset
        End Sub

        ''' <summary>A field of the current record by its number (from 0) or its name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Dim Kolumna As DataColumn
                If TypeOf Index Is String Then
                    Kolumna = _Recordset.Tabela.Columns(CStr(Index))
                Else
                    Dim Nr As Integer = CInt(Index)
                    Kolumna = If(Nr >= 0 AndAlso Nr < _Recordset.Tabela.Columns.Count, _Recordset.Tabela.Columns(Nr), Nothing)
                End If
                If IsNothing(Kolumna) Then Throw New COMException("Recordset: nie ma pola " & CStr(Index) & ".")
                Return New Field(_Recordset.Biezacy()(Kolumna.Ordinal))
            End Get
        End Property
    End Class

    Public Class Field
        Private ReadOnly _Wartosc As Object

        Friend Sub New(Wartosc As Object)
            _Wartosc = Wartosc
        End Sub

        Public ReadOnly Property Value As Object
            Get
                Return _Wartosc
            End Get
        End Property
    End Class

End Namespace
