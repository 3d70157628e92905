' Stand-in for Comarch Optima's CDNBase COM library (application, login, session). Not the real
' API: only the members the program and JK_Bibliotekax_4 call, written from those callers.
' Optima keeps everything in the company's SQL Server database, and the program reads it back
' with SQL, so this stand-in saves what a session holds there through System.Data.SqlClient.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.InteropServices

Namespace CDNBase

    ''' <summary>The Optima application object. A sign-in stand-in: any operator is accepted.</summary>
    Public Class ApplicationClass

        ''' <summary>
        ''' Signs in to the company whose database PolaczenieSQL names (a SqlClient connection string).
        ''' The connection is opened once here, so a wrong server or database fails at login.
        ''' </summary>
        Public Function Login(NazwaOperatora As String, Haslo As String, PolaczenieSQL As String) As Global.CDNBase.Login
            Using Polaczenie As New SqlConnection(PolaczenieSQL)
                Polaczenie.Open()
            End Using
            Return New Global.CDNBase.Login(PolaczenieSQL)
        End Function

    End Class

    Public Class Application
        Inherits ApplicationClass
    End Class

    ''' <summary>A signed-in operator in one company.</summary>
    Public Class Login
        Private ReadOnly _PolaczenieSQL As String

        Friend Sub New(PolaczenieSQL As String)
            _PolaczenieSQL = PolaczenieSQL
        End Sub

        Public Function CreateSession() As Session
            Return New Session(_PolaczenieSQL)
        End Function
    End Class

    ''' <summary>
    ''' A unit of work: the objects created through it are kept until Save writes every new or
    ''' changed one in a single SQL transaction.
    ''' </summary>
    Public Class Session
        Friend ReadOnly PolaczenieSQL As String
        Private ReadOnly _Obiekty As New List(Of IObiektSesji)
        Private Shared _Klasy As Dictionary(Of String, Type)

        Friend Sub New(PolaczenieSQL As String)
            Me.PolaczenieSQL = PolaczenieSQL
        End Sub

        ''' <summary>Makes the object whose class carries this ProgId (e.g. "CDN.DokumentyHaMag").</summary>
        Public Function CreateObject(ProgId As String) As Object
            If IsNothing(_Klasy) Then
                Dim Klasy As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
                For Each Klasa As Type In GetType(Session).Assembly.GetTypes()
                    Dim Atrybut As ProgIdAttribute = Klasa.GetCustomAttribute(Of ProgIdAttribute)()
                    If Not IsNothing(Atrybut) Then Klasy(Atrybut.Value) = Klasa
                Next
                _Klasy = Klasy
            End If
            Dim Typ As Type = Nothing
            If IsNothing(ProgId) OrElse Not _Klasy.TryGetValue(ProgId.Trim, Typ) Then
                Throw New COMException("Nieznany obiekt: " & ProgId)
            End If
            Dim Obiekt As Object = Activator.CreateInstance(Typ, True)
            Dim Sesyjny As IObiektZSesja = TryCast(Obiekt, IObiektZSesja)
            If Not IsNothing(Sesyjny) Then Sesyjny.UstawSesje(Me)
            Return Obiekt
        End Function

        ''' <summary>ADO connection to the company database, for ADODB.Recordset.Open.</summary>
        Public ReadOnly Property Connection As ADODB.Connection
            Get
                Return New ADODB.Connection With {.ConnectionString = PolaczenieSQL}
            End Get
        End Property

        ''' <summary>
        ''' Writes every new or changed object in one transaction. When it fails, nothing is
        ''' written, the error is passed on, and the new objects of this save are dropped from the
        ''' session, so a later Save does not try them again.
        ''' </summary>
        Public Sub Save()
            Dim DoZapisu As List(Of IObiektSesji) = _Obiekty.Where(Function(o) o.Zmieniony).OrderBy(Function(o) o.KolejnoscZapisu).ToList()
            If DoZapisu.Count = 0 Then Exit Sub
            Using Baza As New Polaczenie(PolaczenieSQL, True)
                Try
                    For Each Obiekt As IObiektSesji In DoZapisu
                        Obiekt.Zapisz(Baza)
                    Next
                    Baza.Zatwierdz()
                Catch
                    Baza.Wycofaj()
                    For Each Obiekt As IObiektSesji In DoZapisu
                        If Obiekt.Wycofaj() Then _Obiekty.Remove(Obiekt)
                    Next
                    Throw
                End Try
            End Using
            For Each Obiekt As IObiektSesji In DoZapisu
                Obiekt.Zapisano()
            Next
        End Sub

        Friend Sub Dodaj(Obiekt As IObiektSesji)
            If Not _Obiekty.Contains(Obiekt) Then _Obiekty.Add(Obiekt)
        End Sub
    End Class

    ''' <summary>A collection created by Session.CreateObject, which hands it the session.</summary>
    Friend Interface IObiektZSesja
        Sub UstawSesje(Sesja As Session)
    End Interface

    ''' <summary>An object the session writes on Save.</summary>
    Friend Interface IObiektSesji
        ''' <summary>New, or changed since it was read or saved.</summary>
        ReadOnly Property Zmieniony As Boolean
        ''' <summary>Lower numbers are written first (contractors and products before documents).</summary>
        ReadOnly Property KolejnoscZapisu As Integer
        ''' <summary>Writes the object inside the session's transaction.</summary>
        Sub Zapisz(Baza As Polaczenie)
        ''' <summary>After a commit: the written state becomes the saved state.</summary>
        Sub Zapisano()
        ''' <summary>After a rollback: undoes the IDs given in Zapisz; True when the object was new.</summary>
        Function Wycofaj() As Boolean
    End Interface

    ''' <summary>One SqlClient connection (optionally in a transaction); every value goes in as a parameter.</summary>
    Friend Class Polaczenie
        Implements IDisposable

        Private ReadOnly _Polaczenie As SqlConnection
        Private _Transakcja As SqlTransaction

        Friend Sub New(PolaczenieSQL As String, Optional ZTransakcja As Boolean = False)
            _Polaczenie = New SqlConnection(PolaczenieSQL)
            _Polaczenie.Open()
            If ZTransakcja Then _Transakcja = _Polaczenie.BeginTransaction()
        End Sub

        ''' <summary>Command whose parameters @p0, @p1, ... take the given values (Nothing = NULL).</summary>
        Private Function Polecenie(Sql As String, Parametry() As Object) As SqlCommand
            Dim Cmd As New SqlCommand(Sql, _Polaczenie, _Transakcja)
            For i As Integer = 0 To Parametry.Length - 1
                Cmd.Parameters.AddWithValue("@p" & i, If(Parametry(i), DBNull.Value))
            Next
            Return Cmd
        End Function

        Friend Function Tabela(Sql As String, ParamArray Parametry() As Object) As DataTable
            Using Cmd As SqlCommand = Polecenie(Sql, Parametry)
                Dim Wynik As New DataTable
                Using Adapter As New SqlDataAdapter(Cmd)
                    Adapter.Fill(Wynik)
                End Using
                Return Wynik
            End Using
        End Function

        Friend Function Wartosc(Sql As String, ParamArray Parametry() As Object) As Object
            Using Cmd As SqlCommand = Polecenie(Sql, Parametry)
                Dim Wynik As Object = Cmd.ExecuteScalar()
                Return If(IsDBNull(Wynik), Nothing, Wynik)
            End Using
        End Function

        Friend Function Wykonaj(Sql As String, ParamArray Parametry() As Object) As Integer
            Using Cmd As SqlCommand = Polecenie(Sql, Parametry)
                Return Cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>INSERT of the given columns; returns the identity the row got.</summary>
        Friend Function Wstaw(TabelaSQL As String, Kolumny As Dictionary(Of String, Object)) As Integer
            Dim Nazwy As String = String.Join(", ", Kolumny.Keys)
            Dim Miejsca As String = String.Join(", ", Enumerable.Range(0, Kolumny.Count).Select(Function(i) "@p" & i))
            Return CInt(Wartosc("INSERT INTO " & TabelaSQL & " (" & Nazwy & ") VALUES (" & Miejsca & "); SELECT CAST(SCOPE_IDENTITY() AS int)",
                                Kolumny.Values.ToArray()))
        End Function

        ''' <summary>UPDATE of the given columns of the row whose key column holds Id.</summary>
        Friend Sub Zmien(TabelaSQL As String, KolumnaId As String, Id As Integer, Kolumny As Dictionary(Of String, Object))
            Dim Przypisania As String = String.Join(", ", Kolumny.Keys.Select(Function(k, i) k & " = @p" & i))
            Dim Wartosci As New List(Of Object)(Kolumny.Values)
            Wartosci.Add(Id)
            Wykonaj("UPDATE " & TabelaSQL & " SET " & Przypisania & " WHERE " & KolumnaId & " = @p" & Kolumny.Count, Wartosci.ToArray())
        End Sub

        Friend Sub Zatwierdz()
            _Transakcja.Commit()
            _Transakcja = Nothing
        End Sub

        Friend Sub Wycofaj()
            If Not IsNothing(_Transakcja) Then
                Try
                    _Transakcja.Rollback()
                Catch
                End Try
                _Transakcja = Nothing
            End If
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Wycofaj()
            _Polaczenie.Dispose()
        End Sub
    End Class

    ''' <summary>Helpers shared by the collections of every namespace.</summary>
    Friend Module Kolekcje

        ''' <summary>
        ''' The key of the first row of TabelaSQL that Indeks picks: a text is a SQL WHERE condition
        ''' over the table's columns (e.g. "Knt_Kod ='ABC'"), a number is the key itself.
        ''' </summary>
        Friend Function ZnajdzId(Sesja As Session, TabelaSQL As String, KolumnaId As String, Indeks As Object) As Integer
            Dim Wynik As Object
            Using Baza As New Polaczenie(Sesja.PolaczenieSQL)
                If TypeOf Indeks Is String Then
                    Wynik = Baza.Wartosc("SELECT " & KolumnaId & " FROM " & TabelaSQL & " WHERE " & CStr(Indeks) & " ORDER BY " & KolumnaId)
                Else
                    Wynik = Baza.Wartosc("SELECT " & KolumnaId & " FROM " & TabelaSQL & " WHERE " & KolumnaId & " = @p0", CInt(Indeks))
                End If
            End Using
            If IsNothing(Wynik) Then
                Throw New COMException("Nie znaleziono rekordu (" & TabelaSQL & "): " & CStr(Indeks))
            End If
            Return CInt(Wynik)
        End Function

        ''' <summary>The row of TabelaSQL whose key is Id.</summary>
        Friend Function Wiersz(Baza As Polaczenie, TabelaSQL As String, KolumnaId As String, Id As Integer) As DataRow
            Dim Tabela As DataTable = Baza.Tabela("SELECT * FROM " & TabelaSQL & " WHERE " & KolumnaId & " = @p0", Id)
            If Tabela.Rows.Count = 0 Then
                Throw New COMException("Nie znaleziono rekordu (" & TabelaSQL & "): " & KolumnaId & " = " & Id)
            End If
            Return Tabela.Rows(0)
        End Function

        Friend Function Wiersz(Sesja As Session, TabelaSQL As String, KolumnaId As String, Id As Integer) As DataRow
            Using Baza As New Polaczenie(Sesja.PolaczenieSQL)
                Return Wiersz(Baza, TabelaSQL, KolumnaId, Id)
            End Using
        End Function

        Friend Function Tekst(Wiersz As DataRow, Kolumna As String) As String
            If Not Wiersz.Table.Columns.Contains(Kolumna) OrElse IsDBNull(Wiersz(Kolumna)) Then Return ""
            Return CStr(Wiersz(Kolumna))
        End Function

        Friend Function Liczba(Wiersz As DataRow, Kolumna As String) As Double
            If Not Wiersz.Table.Columns.Contains(Kolumna) OrElse IsDBNull(Wiersz(Kolumna)) Then Return 0
            Return CDbl(Wiersz(Kolumna))
        End Function

        Friend Function Calkowita(Wiersz As DataRow, Kolumna As String) As Integer
            If Not Wiersz.Table.Columns.Contains(Kolumna) OrElse IsDBNull(Wiersz(Kolumna)) Then Return 0
            Return CInt(Wiersz(Kolumna))
        End Function

        Friend Function Data(Wiersz As DataRow, Kolumna As String) As Date
            If Not Wiersz.Table.Columns.Contains(Kolumna) OrElse IsDBNull(Wiersz(Kolumna)) Then Return Date.Today
            Return CDate(Wiersz(Kolumna))
        End Function

    End Module

End Namespace
