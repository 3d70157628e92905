Imports Microsoft.Win32

''' <summary>
''' The program's settings store: string values under the current user's registry key
''' "Software\JK_Bibliotekax_4\&lt;product name&gt;" (under Mono the file
''' ~/.mono/registry/CurrentUser/software/jk_bibliotekax_4/&lt;product name in lower case&gt;/values.xml).
''' </summary>
Public Module JK_Rejestry

    Private ReadOnly Blokada As New Object

    Private Function Klucz_Programu() As RegistryKey
        Return Registry.CurrentUser.CreateSubKey("Software\JK_Bibliotekax_4\" & System.Windows.Forms.Application.ProductName)
    End Function

    ''' <summary>
    ''' The stored value of the setting; while nothing is stored, the default of the registered setting of this name
    ''' (JK_Module1.MyApp_Par_Dodatkowe), or "" for a name that is not registered. The Boolean is passed as False
    ''' by every caller and changes nothing.
    ''' </summary>
    Public Function Rejestr_Odczytaj(Klucz As String, Optional Opcja As Boolean = False) As String
        Dim wartosc As Object
        SyncLock Blokada
            Using k As RegistryKey = Klucz_Programu()
                wartosc = k.GetValue(Klucz)
            End Using
        End SyncLock
        If Not IsNothing(wartosc) Then Return CStr(wartosc)
        Dim p As JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy = JK_Module1.MyApp_Par_Dodatkowe.Oddaj(Klucz)
        If IsNothing(p) Then Return ""
        Return p.Wartosc_Domyslna
    End Function

    ''' <summary>The stored value of the setting; when nothing is stored, Domyslna is stored and returned.</summary>
    Public Function Rejestr_Odczytaj_DopiszJakNieMa(Klucz As String, Domyslna As String) As String
        SyncLock Blokada
            Using k As RegistryKey = Klucz_Programu()
                Dim wartosc As Object = k.GetValue(Klucz)
                If Not IsNothing(wartosc) Then Return CStr(wartosc)
                k.SetValue(Klucz, If(Domyslna, ""), RegistryValueKind.String)
                Return If(Domyslna, "")
            End Using
        End SyncLock
    End Function

    ''' <summary>Stores the value of the setting. The Boolean is passed as False by every caller and changes nothing.</summary>
    Public Sub Rejestr_Zapisz(Klucz As String, Wartosc As String, Opcja As Boolean)
        SyncLock Blokada
            Using k As RegistryKey = Klucz_Programu()
                k.SetValue(Klucz, If(Wartosc, ""), RegistryValueKind.String)
            End Using
        End SyncLock
    End Sub

End Module
