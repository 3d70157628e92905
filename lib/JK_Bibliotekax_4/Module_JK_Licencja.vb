''' <summary>
''' The licence state. The program runs as the demo: no key is made, read or accepted here, and no start, setting,
''' date or stand-in changes that. The values can be assigned (the main form assigns each to itself on load, and a
''' test sets _Licencja_WersjaNr itself to try a job behind the gate); nothing in the library assigns them.
''' </summary>
Public Module Module_JK_Licencja

    Private Czy_Wersja_Demo As Boolean = True
    Private Licencja_WersjaNr As Integer = 1

    ''' <summary>True: the program is the demo (2 positions written per document, 5 Excel rows read).</summary>
    Public Property _Czy_Wersja_Demo As Boolean
        Get
            Return Czy_Wersja_Demo
        End Get
        Set(value As Boolean)
            Czy_Wersja_Demo = value
        End Set
    End Property

    ''' <summary>The licence version number: 1 for the demo.</summary>
    Public Property _Licencja_WersjaNr As Integer
        Get
            Return Licencja_WersjaNr
        End Get
        Set(value As Integer)
            Licencja_WersjaNr = value
        End Set
    End Property

    ''' <summary>The licence name shown in the window title.</summary>
    Public ReadOnly Property _Licencja_Wersja As String
        Get
            Return "DEMO"
        End Get
    End Property

    ''' <summary>Whether the company database is licensed: never, the program is the demo.</summary>
    Public Function Sprawdz_Licencje_Bazy(Nazwa_Bazy As String, Opcja As Boolean) As Boolean
        Return False
    End Function

End Module
