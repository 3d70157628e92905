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

    ''' <summary>
    ''' Answers the modal windows a job opens, as a user would; create and dispose it on the forms'
    ''' thread. Each library message (a Form named Form_Komunikat; its type is not public) is noted
    ''' and closed with the button Odpowiedz picks (Button_1..Button_3; the first when that button is
    ''' not there). Mono's file dialog (System.Windows.Forms.CommonDialog+DialogForm) gets Plik in its
    ''' file name box and is accepted, or is cancelled when Plik is Nothing, once it has been visible a
    ''' second (it lists the folder on a thread of its own, which fails when the dialog is gone first).
    ''' Form1 and other windows are left to the test (Gdy). Answers run after the timer tick, inside
    ''' the window's modal loop; a failure closes the window and is thrown by Dispose. Of the Okna
    ''' alive, the latest made answers.
    ''' </summary>
    Public NotInheritable Class Okna
        Implements IDisposable

        Private Shared ReadOnly Aktywne As New List(Of Okna)
        Public ReadOnly Komunikaty As New List(Of String)
        ''' <summary>The messages' titles, in the order of Komunikaty.</summary>
        Public ReadOnly Tytuly As New List(Of String)
        Public Odpowiedz As Func(Of String, Integer) = Function(Tekst) 1
        Private ReadOnly Plik As String
        Private Inne As Func(Of Form, Boolean)
        Private ReadOnly Obsluzone As New HashSet(Of Form)
        Private ReadOnly Widziane As New Dictionary(Of Form, Date)
        Private ReadOnly Zegar As New System.Windows.Forms.Timer With {.Interval = 100}
        Private Blad As Exception

        Public Sub New(Optional Plik As String = Nothing)
            Me.Plik = Plik
            Aktywne.Add(Me)
            AddHandler Zegar.Tick, AddressOf Tik
            Zegar.Start()
        End Sub

        ''' <summary>A window of type T gets Akcja, once Gotowe (when given) finds it ready.</summary>
        Public Sub Gdy(Of T As Form)(Akcja As Action(Of T), Optional Gotowe As Func(Of T, Boolean) = Nothing)
            Inne = Function(f)
                       Dim w As T = TryCast(f, T)
                       If w Is Nothing OrElse (Gotowe IsNot Nothing AndAlso Not Gotowe(w)) Then Return False
                       Akcja(w)
                       Return True
                   End Function
        End Sub

        Private Sub Tik(sender As Object, e As EventArgs)
            If Aktywne.LastOrDefault IsNot Me Then Exit Sub
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                If Not f.Visible Then
                    ' Mono shows the same file dialog form again for the next file.
                    Obsluzone.Remove(f)
                    Widziane.Remove(f)
                    Continue For
                End If
                If TypeOf f Is JK_XML2OPT_PZ.Form1 OrElse Obsluzone.Contains(f) Then Continue For
                Dim Akcja As Func(Of Form, Boolean) = Inne
                If f.Name = "Form_Komunikat" Then
                    Akcja = AddressOf Komunikat
                ElseIf f.GetType.FullName = "System.Windows.Forms.CommonDialog+DialogForm" Then
                    If Not Widziane.ContainsKey(f) Then Widziane(f) = Date.Now
                    If Date.Now - Widziane(f) < TimeSpan.FromSeconds(1) Then Continue For
                    Akcja = AddressOf Wybierz_Plik
                End If
                If Akcja Is Nothing Then Continue For
                Obsluzone.Add(f)
                f.BeginInvoke(New Action(Sub()
                                             Try
                                                 If f.Visible AndAlso Not Akcja(f) Then Obsluzone.Remove(f)
                                             Catch ex As Exception
                                                 If Blad Is Nothing Then Blad = ex
                                                 If f.Modal Then f.DialogResult = DialogResult.Cancel Else f.Close()
                                             End Try
                                         End Sub))
            Next
        End Sub

        Private Function Komunikat(f As Form) As Boolean
            Dim Tekst As String = f.Controls("Label_Tekst").Text
            Komunikaty.Add(Tekst)
            Tytuly.Add(f.Text)
            CType(If(f.Controls("Button_" & Odpowiedz(Tekst)), f.Controls("Button_1")), Button).PerformClick()
            Return True
        End Function

        Private Function Wybierz_Plik(f As Form) As Boolean
            If Plik Is Nothing Then
                CType(f.CancelButton, IButtonControl).PerformClick()
                Return True
            End If
            ' A file still selected in the list (the one opened before) would win over the typed name.
            For Each Lista As ListView In f.Controls.OfType(Of ListView)
                Lista.SelectedItems.Clear()
            Next
            f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = Plik
            CType(If(f.AcceptButton, f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open")), IButtonControl).PerformClick()
            Return True
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            Zegar.Dispose()
            Aktywne.Remove(Me)
            If Blad IsNot Nothing Then Throw New Exception("Answering a window failed: " & Blad.Message, Blad)
        End Sub

    End Class

End Module
