Partial Public Module Module_JK_Funkcje

    ''' <summary>Pusty krok: miejsce na pułapkę debugera w gałęziach, które nic nie robią.</summary>
    Public Sub oo()
    End Sub

    ''' <summary>
    ''' Sygnalizuje użytkownikowi długą operację: True na jej początku (kursor oczekiwania),
    ''' False na końcu (zwykły kursor i dźwięk zakończenia).
    ''' </summary>
    Public Sub JK_Powiedz(ByVal Czy_Start As Boolean)
        If Czy_Start Then
            Cursor.Current = Cursors.WaitCursor
        Else
            Cursor.Current = Cursors.Default
            Try
                Media.SystemSounds.Asterisk.Play()
            Catch
                ' brak dźwięku w systemie nie jest błędem
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Punkt zatrzymania dla programisty: zapisuje opis do Debug i, gdy program działa pod debugerem, zatrzymuje się
    ''' w nim. Oddaje True tylko pod debugerem, więc kod testowy za "If JK_Stop(...)" działa tylko tam.
    ''' </summary>
    Public Function JK_Stop(ByVal Opis As String) As Boolean
        System.Diagnostics.Debug.WriteLine("JK_Stop: " & Opis)
        If Not Debugger.IsAttached Then Return False
        Debugger.Break()
        Return True
    End Function

End Module
