Imports System.Data.SqlClient

''' <summary>
''' Login to Comarch Optima (through its COM API, here the stand-in in stubs/Optima), the session
''' the program works in, and the contractor lookup the PZ import needs.
''' </summary>
Public Module JK_Module_Optima

    ''' <summary>Login returned by the Optima application; the program calls CreateSession on it.</summary>
    Public JK_OPT_Login As Object
    ''' <summary>Current Optima session (CreateObject, Connection, Save); set by the program.</summary>
    Public JK_OPT_Sesja As Object

    Private JK_OPT_Aplikacja As Object

    Public Enum JK_OPT_Oddaj_Kontrahenta_Szukaj_po_Enum
        Po_NIP
    End Enum

    Public Enum JK_OPT_Oddaj_Kontrahenta_akcja_jak_nie_ma_Enum
        Stworz_Nowego
    End Enum

    ''' <summary>
    ''' Logs in to the company chosen in the combo (its SelectedItem.value is the SQL database name)
    ''' on the server of Module_JK_Tabele, as the operator from the setting "Operator Optimy".
    ''' Sets JK_OPT_Login (and Login) and returns True; on an error reports it and returns False.
    ''' Moduly (e.g. "KB;HA") names the Optima modules the caller needs; the last three arguments
    ''' are passed as False, Nothing, False by every caller and change nothing here.
    ''' </summary>
    Public Function JK_CDN_Logowanie_OPT(ByVal Moduly As String, ByVal ComboBox_Bazy As ComboBox, ByVal Aplikacja As Object, ByRef Login As Object,
                                         ByVal Opcja1 As Boolean, ByVal Opcja2 As Object, ByVal Opcja3 As Boolean) As Boolean
        Try
            If IsNothing(ComboBox_Bazy) OrElse IsNothing(ComboBox_Bazy.SelectedItem) Then
                Throw New ApplicationException("Nie wybrano firmy (bazy Optimy).")
            End If
            Dim Baza As String = (ComboBox_Bazy.SelectedItem.value & "").ToString.Trim
            If Baza = "" Then
                Throw New ApplicationException("Wybrana firma nie ma nazwy bazy SQL.")
            End If

            Dim Polaczenie As New SqlConnectionStringBuilder
            Polaczenie.DataSource = If(Module_JK_Tabele._Serwer, "")
            Polaczenie.InitialCatalog = Baza
            If Module_JK_Tabele._Serwer_Integrated_Security Then
                Polaczenie.IntegratedSecurity = True
            Else
                Polaczenie.UserID = If(Module_JK_Tabele._Serwer_User, "")
                Polaczenie.Password = If(Module_JK_Tabele._Serwer_Haslo, "")
            End If

            Dim Operator_Optimy As String = JK_Rejestry.Rejestr_Odczytaj_DopiszJakNieMa("Operator Optimy", "ADMIN").Trim

            Dim App As CDNBase.ApplicationClass = TryCast(Aplikacja, CDNBase.ApplicationClass)
            If IsNothing(App) Then App = New CDNBase.ApplicationClass

            Dim Nowy_Login As CDNBase.Login = App.Login(Operator_Optimy, "", Polaczenie.ConnectionString)
            JK_OPT_Aplikacja = App
            Login = Nowy_Login
            JK_OPT_Login = Nowy_Login
            Return True
        Catch ex As Exception
            JK_Module1._Bledy_Obsluga_Komunikatow_Catch("#CBłąd logowania do Optimy", ex)
            Return False
        End Try
    End Function

    ''' <summary>Ends the Optima login: drops the session, the login and the application.</summary>
    Public Sub Wylogowanie(ByVal Opcja1 As Object, ByVal Opcja2 As Boolean)
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
        JK_OPT_Aplikacja = Nothing
    End Sub

    ''' <summary>Makes the document take NumerObcy as its full number instead of a generated one.</summary>
    Public Sub Ustaw_Obcy_NumerPelny(ByVal Numerator As OP_KASBOLib.Numerator, ByVal NumerObcy As String)
        Numerator.NumerPelny = NumerObcy
    End Sub

    ''' <summary>
    ''' Finds the contractor whose Knt_Nip holds the digits of NIP and whose Knt_NipKraj holds its
    ''' country prefix (NIP arrives as e.g. "PL1234567890" or "DE123..."); with no NIP digits, the one
    ''' whose Knt_Kod is the code it would be created with. When there is none and the action is
    ''' Stworz_Nowego, creates it from Podmiot (code: Podmiot.Kod, else the NIP, else the first 20
    ''' characters of the name), saves it and returns it, read in Sesja.
    ''' </summary>
    Public Function JK_OPT_Odszukaj_Kontrahenta(ByVal Login As Object, ByVal Sesja As Object, ByVal NIP As String,
                                                ByVal Szukaj_po As JK_OPT_Oddaj_Kontrahenta_Szukaj_po_Enum,
                                                ByVal Akcja_jak_nie_ma As JK_OPT_Oddaj_Kontrahenta_akcja_jak_nie_ma_Enum,
                                                ByVal Podmiot As JK_Struktury.Podmiot, ByVal Opcja As Boolean) As CDNHeal.Kontrahent
        Dim Kraj As String = ""
        Dim Numer As String = ""
        Dim Tekst As String = (NIP & "").Trim.ToUpper
        Dim i As Integer = 0
        While i < Tekst.Length AndAlso Char.IsLetter(Tekst(i))
            i += 1
        End While
        Kraj = Tekst.Substring(0, i)
        For Each Znak As Char In Tekst.Substring(i)
            If Znak <> "-"c AndAlso Not Char.IsWhiteSpace(Znak) Then Numer &= Znak
        Next

        Dim Kod As String = ""
        Dim Nazwa As String = ""
        If Not IsNothing(Podmiot) Then
            Kod = If(Podmiot.Kod, "").Trim
            Nazwa = If(Podmiot.Nazwa, "").Trim
        End If
        If Kod = "" Then Kod = Kraj & Numer
        If Kod = "" Then Kod = Left(Nazwa, 20).Trim

        Dim KntID As Integer = 0
        Using Polaczenie As New SqlConnection(Sesja.Connection.ConnectionString)
            Polaczenie.Open()
            Dim Polecenie As SqlCommand
            If Numer <> "" Then
                Polecenie = New SqlCommand("SELECT Knt_KntId FROM CDN.Kontrahenci WHERE REPLACE(REPLACE(ISNULL(Knt_Nip, ''), '-', ''), ' ', '') = @Nip AND ISNULL(Knt_NipKraj, '') = @Kraj ORDER BY Knt_KntId", Polaczenie)
                Polecenie.Parameters.AddWithValue("@Nip", Numer)
                Polecenie.Parameters.AddWithValue("@Kraj", Kraj)
            Else
                Polecenie = New SqlCommand("SELECT Knt_KntId FROM CDN.Kontrahenci WHERE Knt_Kod = @Kod ORDER BY Knt_KntId", Polaczenie)
                Polecenie.Parameters.AddWithValue("@Kod", Kod)
            End If
            Using Polecenie
                Dim Wynik As Object = Polecenie.ExecuteScalar()
                If Not IsNothing(Wynik) AndAlso Not IsDBNull(Wynik) Then KntID = CInt(Wynik)
            End Using
        End Using

        If KntID = 0 Then
            ' Created and saved in a session of its own, so that objects still being filled in the
            ' caller's session (e.g. a new document) are not saved with it.
            Dim Sesja_Kontrahenta As Object = Login.CreateSession()
            Dim Kontrahent As CDNHeal.Kontrahent = Sesja_Kontrahenta.CreateObject("CDN.Kontrahenci").AddNew()
            Kontrahent.Kod = Kod
            Kontrahent.Nazwa1 = If(Nazwa = "", Kod, Nazwa)
            Kontrahent.NipKraj = Kraj
            Kontrahent.Nip = Numer
            If Not IsNothing(Podmiot) AndAlso Not IsNothing(Podmiot.Adres) Then
                Kontrahent.Miasto = If(Podmiot.Adres.Miasto, "").Trim
                Kontrahent.Ulica = If(Podmiot.Adres.Ulica, "").Trim
                Kontrahent.KodPocztowy = If(Podmiot.Adres.KodPocztowy, "").Trim
            End If
            Sesja_Kontrahenta.Save()
            KntID = Kontrahent.ID
        End If
        Return Sesja.CreateObject("CDN.Kontrahenci").Item(KntID)
    End Function

End Module
