Partial Public Module JK_Module1

    ''' <summary>Błąd obsłużony przez _Bledy_Obsluga_Komunikatow_Catch pokazuje się w (modalnym) oknie komunikatu. Program włącza to w Form1.</summary>
    Public _Bledy_Do_Komunikatu As Boolean = False
    ''' <summary>Błąd obsłużony przez _Bledy_Obsluga_Komunikatow_Catch trafia do (niemodalnego) okna statusu jako #C; domyślnie włączone, żeby żaden błąd nie przepadł.</summary>
    Public _Bledy_Do_Logu As Boolean = True
    ''' <summary>Błąd obsłużony przez _Bledy_Obsluga_Komunikatow_Catch trafia na pasek TSL_Status formatki.</summary>
    Public _Bledy_Do_Statusu As Boolean = False

    ''' <summary>
    ''' Zgłasza błąd tam, gdzie wskazują przełączniki _Bledy_Do_Komunikatu, _Bledy_Do_Logu i _Bledy_Do_Statusu.
    ''' Tekst może zaczynać się znacznikiem stylu okna statusu (#C...); w komunikacie i na pasku jest bez niego.
    ''' Pasek: TSL_Status ostatnio otwartej widocznej formatki Form_Pusta.
    ''' </summary>
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(ByVal Tekst As String, ByVal ex As Exception,
                                                Optional ByVal Tlo As JK_Funkcje_Graficzne._Tlo = JK_Funkcje_Graficzne._Tlo.Czerwone,
                                                Optional ByVal Ikona As JK_Funkcje_Graficzne._Ikona = JK_Funkcje_Graficzne._Ikona.Blad)
        Dim styl As Module_Form_Status.Styl_Wiersza
        Dim opis As String = Module_Form_Status.Rozpoznaj_Styl(Tekst & "", styl)
        Dim blad As String = If(ex Is Nothing, "", ex.Message)
        Dim pelny As String = opis & If(blad = "", "", ": " & blad)

        If _Bledy_Do_Logu Then
            Module_Form_Status.Form_Status_Dodaj_Opis("#C" & pelny, False, "", False, False)
        End If
        If _Bledy_Do_Statusu Then
            For i As Integer = Application.OpenForms.Count - 1 To 0 Step -1
                Dim f As Form_Pusta = TryCast(Application.OpenForms(i), Form_Pusta)
                If f IsNot Nothing AndAlso f.Visible Then
                    f.TSL_Status.Visible = True
                    f.TSL_Status.Text = pelny.Replace(vbCrLf, " ")
                    Exit For
                End If
            Next
        End If
        If _Bledy_Do_Komunikatu Then
            Module_Komunikat.JK_Komunikat(Tlo, Ikona, opis, If(blad = "", opis, blad), "", JK_Funkcje_Graficzne._Button_Ikona.OK)
        End If
    End Sub

End Module
