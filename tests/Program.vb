Imports System.Threading

''' <summary>
''' Runs the program's forms the way the program does: on one thread of their own, with Form1 as
''' the default instance the VB application framework creates, connected to the SQL Server
''' stand-in (the settings start.sh writes for the program).
''' </summary>
Public Module Program
    Private ReadOnly Zadania As New System.Collections.Concurrent.BlockingCollection(Of Action)
    Private Watek As Thread

    ''' <summary>Runs Akcja on the forms' thread and waits for it; its exception is rethrown.</summary>
    Public Sub Wykonaj(Akcja As Action)
        SyncLock Zadania
            If Watek Is Nothing Then
                Watek = New Thread(Sub()
                                       For Each Zadanie In Zadania.GetConsumingEnumerable()
                                           Zadanie()
                                       Next
                                   End Sub)
                Watek.IsBackground = True
                Watek.SetApartmentState(ApartmentState.STA)
                Watek.Start()
            End If
        End SyncLock
        Dim Blad As Exception = Nothing
        Dim Gotowe As New ManualResetEventSlim()
        Zadania.Add(Sub()
                        Try
                            Akcja()
                            Application.DoEvents()
                        Catch ex As Exception
                            Blad = ex
                        End Try
                        Gotowe.Set()
                    End Sub)
        If Not Gotowe.Wait(TimeSpan.FromMinutes(3)) Then Throw New TimeoutException("The forms' thread did not finish the action.")
        If Blad IsNot Nothing Then Throw New Exception(Blad.GetType.Name & ": " & Blad.Message, Blad)
    End Sub

    ''' <summary>
    ''' Call on the forms' thread before the action that opens a modal window: when a visible
    ''' window of type T appears, Akcja runs on it (e.g. fills it and clicks its button).
    ''' </summary>
    Public Sub Gdy_Otwarte(Of T As Form)(Akcja As Action(Of T))
        Dim Zegar As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Zegar.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is T AndAlso f.Visible Then
                                           Zegar.Stop()
                                           Zegar.Dispose()
                                           Akcja(CType(f, T))
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Zegar.Start()
    End Sub

    ''' <summary>The stand-in's address, as start.sh gives it to the program.</summary>
    Public Sub Ustaw_Polaczenie(Optional Baza As String = "CDN_Demo")
        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Serwer", "127.0.0.1," & If(Environment.GetEnvironmentVariable("JK_SQLPORT"), "14330"), False)
        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Serwer_Baza", Baza, False)
        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Serwer_Integrated_Security", "Nie", False)
        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Serwer_User", "sa", False)
        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Serwer_Haslo", "sa", False)
    End Sub

    ''' <summary>
    ''' Form1 as the program starts it: its default instance, created and shown on the forms'
    ''' thread after the connection settings are in place. Later calls return the same window.
    ''' </summary>
    Public Function Form1() As JK_XML2OPT_PZ.Form1
        Dim Okno As JK_XML2OPT_PZ.Form1 = Nothing
        Wykonaj(Sub()
                    If Not Uruchomiony Then
                        Ustaw_Polaczenie()
                        Uruchomiony = True
                    End If
                    Okno = JK_XML2OPT_PZ.My.MyProject.Forms.Form1
                    If Not Okno.Visible Then Okno.Show()
                End Sub)
        Return Okno
    End Function
    Private Uruchomiony As Boolean

End Module
