Imports System.Data.SqlClient

''' <summary>
''' The SQL Server data layer: the program's connection to the company database and the helpers
''' that read and write its tables.
''' </summary>
Public Module Module_JK_Tabele

    Public _Serwer As String = ""
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""
    Public _Serwer_Integrated_Security As Boolean = False
    Public _Wspolpraca_Z_Optima As Boolean = False
    Public _Sprawdzac_Wersje As Boolean = False

    Public Connection_Baza As SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlCommand

    ''' <summary>
    ''' Opens the connection described by the settings Serwer, Serwer_Baza,
    ''' Serwer_Integrated_Security (Tak/Nie), Serwer_User and Serwer_Haslo, and leaves the result
    ''' in the form's Tag: True when the database answers, False otherwise.
    ''' </summary>
    Public Sub Ustal_Connection(Forma As Form, Czy_Komunikat As Boolean, Moduly As String, Czy_Status As Boolean)
        Forma.Tag = False
        Try
            _Serwer = JK_Rejestry.Rejestr_Odczytaj("Serwer", False)
            _Serwer_Integrated_Security = JK_Rejestry.Rejestr_Odczytaj("Serwer_Integrated_Security", False).Trim.ToUpper = "TAK"
            _Serwer_User = JK_Rejestry.Rejestr_Odczytaj("Serwer_User", False)
            _Serwer_Haslo = JK_Rejestry.Rejestr_Odczytaj("Serwer_Haslo", False)
            Dim Baza As String = JK_Rejestry.Rejestr_Odczytaj("Serwer_Baza", False)
            If _Serwer.Trim = "" Or Baza.Trim = "" Then
                Throw New ApplicationException("Brak ustawień połączenia z serwerem SQL (Serwer, Serwer_Baza).")
            End If
            Dim Polaczenie As String = "Data Source=" & _Serwer & ";Initial Catalog=" & Baza & ";" &
                If(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo)
            Try
                If Connection_Baza IsNot Nothing Then Connection_Baza.Close()
            Catch
            End Try
            Connection_Baza = New SqlConnection(Polaczenie)
            Connection_Baza.Open()
            Tabela_WykonajPolecenie_Baza_Command = New SqlCommand()
            Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
            Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text
            Forma.Tag = True
        Catch ex As Exception
            If Czy_Komunikat Then JK_Module1._Bledy_Obsluga_Komunikatow_Catch("Błąd połączenia z bazą danych", ex)
        End Try
    End Sub

    ''' <summary>
    ''' SELECT Kolumny FROM Z [WHERE Warunek] [ORDER BY Sortuj] into a DataTable; Ile_Wierszy above
    ''' 0 takes only that many rows (TOP). A failing statement is reported and gives an empty
    ''' table. The callers' Opcja changes nothing here.
    ''' </summary>
    Public Function Tabela_Select(Kolumny As String, Z As String, Warunek As String, Optional Sortuj As String = "", Optional Opcja As Boolean = False, Optional Ile_Wierszy As Integer = 0) As DataTable
        Dim Tabela As New DataTable
        Dim Sql As String = "SELECT " & If(Ile_Wierszy > 0, "TOP (" & Ile_Wierszy & ") ", "") & Kolumny & " FROM " & Z
        If Warunek IsNot Nothing AndAlso Warunek.Trim <> "" Then Sql &= " WHERE " & Warunek
        If Sortuj IsNot Nothing AndAlso Sortuj.Trim <> "" Then Sql &= " ORDER BY " & Sortuj
        Try
            Using Polecenie As New SqlCommand(Sql, Connection_Baza)
                Polecenie.CommandTimeout = 30
                Using Adapter As New SqlDataAdapter(Polecenie)
                    Adapter.Fill(Tabela)
                End Using
            End Using
        Catch ex As Exception
            JK_Module1._Bledy_Obsluga_Komunikatow_Catch("Błąd odczytu danych (" & Z & ")", ex)
        End Try
        Return Tabela
    End Function

    ''' <summary>
    ''' Runs a statement (or a batch) on the program's connection and returns the rows affected;
    ''' a failure is reported and gives -1.
    ''' </summary>
    Public Function Tabela_WykonajPolecenie(Sql As String, Optional Opcja As Boolean = False, Optional Limit_Czasu As Integer = 0) As Integer
        Try
            Using Polecenie As New SqlCommand(Sql, Connection_Baza)
                If Limit_Czasu > 0 Then Polecenie.CommandTimeout = Limit_Czasu
                Return Polecenie.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            JK_Module1._Bledy_Obsluga_Komunikatow_Catch("Błąd wykonania polecenia SQL", ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' INSERT INTO Tabela (Kolumny) VALUES (Wartosci); Wartosci is SQL text prepared by the caller.
    ''' </summary>
    Public Sub Tabela_Insert(Tabela As String, Kolumny As String, Wartosci As String, Kolumna_ID As String, Kolumna_Sortuj As String, Optional Opcja As Boolean = False, Optional Limit_Czasu As Integer = 0)
        Tabela_WykonajPolecenie("INSERT INTO " & Tabela & " (" & Kolumny & ") VALUES (" & Wartosci & ")", Opcja, Limit_Czasu)
    End Sub

    ''' <summary>
    ''' Runs a statement aimed at another company database (it names that database itself, e.g.
    ''' Baza.CDN.Towary) through Tabela_WykonajPolecenie_Baza_Command and returns the rows
    ''' affected; a failure is reported and gives 0.
    ''' </summary>
    Public Function Tabela_WykonajPolecenie_Baza(Baza As String, Sql As String, Optional Limit_Czasu As Integer = 0) As Integer
        Try
            Tabela_WykonajPolecenie_Baza_Command.CommandText = Sql
            If Limit_Czasu > 0 Then Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = Limit_Czasu
            Return Tabela_WykonajPolecenie_Baza_Command.ExecuteNonQuery()
        Catch ex As Exception
            JK_Module1._Bledy_Obsluga_Komunikatow_Catch("Błąd wykonania polecenia w bazie " & Baza, ex)
            Return 0
        End Try
    End Function

    Private Function Czy_Jest_Obiekt(Nazwa As String) As Boolean
        Using Polecenie As New SqlCommand("SELECT COUNT(*) FROM sys.objects WHERE object_id = OBJECT_ID(@nazwa)", Connection_Baza)
            Polecenie.Parameters.AddWithValue("@nazwa", Nazwa)
            Return CInt(Polecenie.ExecuteScalar()) > 0
        End Using
    End Function

    ''' <summary>
    ''' Creates the scalar function dbo.JK_EAN_x(TwrId): the product's EANs from CDN.TwrEan joined
    ''' with ';' (an empty text when it has none), unless it exists.
    ''' </summary>
    Public Sub Dodaj_Funkcje_SQL_JK_EANx(Schemat As String)
        Try
            If Czy_Jest_Obiekt("[dbo].[JK_EAN_x]") Then Exit Sub
            Tabela_WykonajPolecenie("CREATE FUNCTION dbo.JK_EAN_x (@TwrId int) RETURNS nvarchar(4000) AS BEGIN DECLARE @w nvarchar(4000) SELECT @w = ISNULL(@w + ';', '') + TwE_EAN FROM CDN.TwrEan WHERE TwE_TwrId = @TwrId ORDER BY TwE_EAN RETURN ISNULL(@w, '') END", False, 0)
        Catch ex As Exception
            JK_Module1._Bledy_Obsluga_Komunikatow_Catch("Błąd zakładania funkcji dbo.JK_EAN_x", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the table dbo.JK_Komunikaty for messages to the program's users when it is
    ''' missing, and shows in the status log the active messages whose text contains Filtr.
    ''' </summary>
    Public Sub Tabeal_Komunikaty(Filtr As String)
        Try
            If Not Czy_Jest_Obiekt("[dbo].[JK_Komunikaty]") Then
                Tabela_WykonajPolecenie("CREATE TABLE [dbo].[JK_Komunikaty] ([JK_Komunikaty_ID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY, [JK_Komunikaty_Data] [datetime] NULL, [JK_Komunikaty_Tresc] [nvarchar](1000) NULL, [JK_Komunikaty_Aktywny] [int] NOT NULL)", False, 0)
            End If
            Using Polecenie As New SqlCommand("SELECT JK_Komunikaty_Tresc FROM dbo.JK_Komunikaty WHERE JK_Komunikaty_Aktywny = 1 AND JK_Komunikaty_Tresc LIKE @filtr ORDER BY JK_Komunikaty_ID", Connection_Baza)
                Polecenie.Parameters.AddWithValue("@filtr", "%" & Filtr & "%")
                Using Czytnik = Polecenie.ExecuteReader()
                    While Czytnik.Read()
                        Module_Form_Status.Form_Status_Dodaj_Opis(Czytnik.GetString(0), False, "", False, False)
                    End While
                End Using
            End Using
        Catch ex As Exception
            JK_Module1._Bledy_Obsluga_Komunikatow_Catch("Błąd tabeli komunikatów", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the table dbo.JK_STAT when it is missing and records in it that the program has
    ''' connected to this database (program, computer, user, date).
    ''' </summary>
    Public Sub Tabeal_STAT()
        Try
            If Not Czy_Jest_Obiekt("[dbo].[JK_STAT]") Then
                Tabela_WykonajPolecenie("CREATE TABLE [dbo].[JK_STAT] ([JK_STAT_ID] [int] IDENTITY(1,1) NOT NULL PRIMARY KEY, [JK_STAT_Program] [nvarchar](255) NULL, [JK_STAT_Komputer] [nvarchar](255) NULL, [JK_STAT_Uzytkownik] [nvarchar](255) NULL, [JK_STAT_Data] [datetime] NULL)", False, 0)
            End If
            Using Polecenie As New SqlCommand("INSERT INTO dbo.JK_STAT (JK_STAT_Program, JK_STAT_Komputer, JK_STAT_Uzytkownik, JK_STAT_Data) VALUES (@program, @komputer, @uzytkownik, @data)", Connection_Baza)
                Polecenie.Parameters.AddWithValue("@program", Application.ProductName)
                Polecenie.Parameters.AddWithValue("@komputer", Environment.MachineName)
                Polecenie.Parameters.AddWithValue("@uzytkownik", Environment.UserName)
                Polecenie.Parameters.AddWithValue("@data", Now)
                Polecenie.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            JK_Module1._Bledy_Obsluga_Komunikatow_Catch("Błąd tabeli statystyk", ex)
        End Try
    End Sub

End Module
