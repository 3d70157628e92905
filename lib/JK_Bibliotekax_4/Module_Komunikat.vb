''' <summary>
''' Okno komunikatu biblioteki (JK_Komunikat): tło, ikona, tytuł, tekst ('|' łamie wiersz), do trzech przycisków
''' z opisami i ikonami, przycisk domyślny i samoczynne zamknięcie po podanej liczbie sekund.
''' </summary>
Public Module Module_Komunikat

    ''' <summary>Wynik JK_Komunikat dla przycisków okna; pierwszy przycisk oddaje DialogResult.OK.</summary>
    Public Enum JK_Komunikat_DialogResult_Enum
        ''' <summary>
        ''' The enum has a single member, for the first button only. The second and third buttons
        ''' return DialogResult.No and DialogResult.Cancel directly, so callers compare against
        ''' those values.
        ''' </summary>
        Button_1 = DialogResult.OK
    End Enum

    ''' <summary>
    ''' Pokazuje komunikat modalnie i oddaje wybór: 1. przycisk = DialogResult.OK (JK_Komunikat_DialogResult_Enum.Button_1),
    ''' 2. = DialogResult.No, 3. = DialogResult.Cancel; zamknięcie okna krzyżykiem lub Esc = DialogResult.Cancel;
    ''' samoczynne zamknięcie po Sekundy_Do_Zamkniecia (-1 = nigdy) = Wynik_Po_Czasie.
    ''' Przycisk jest pokazany, gdy ma opis albo ikonę inną niż Brak; gdy żaden nie jest, okno ma jeden przycisk OK.
    ''' Przycisk_Domyslny (1..3, -1 = brak) dostaje fokus i Enter.
    ''' </summary>
    Public Function JK_Komunikat(Optional ByVal Tlo As _Tlo = _Tlo.Standard,
                                 Optional ByVal Ikona As _Ikona = _Ikona.Informacja,
                                 Optional ByVal Tytul As String = "",
                                 Optional ByVal Tekst As String = "",
                                 Optional ByVal Button1_Tekst As String = "",
                                 Optional ByVal Button1_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional ByVal Button2_Tekst As String = "",
                                 Optional ByVal Button2_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional ByVal Czy_Dzwiek As Boolean = False,
                                 Optional ByVal Przycisk_Domyslny As Integer = -1,
                                 Optional ByVal Wynik_Po_Czasie As DialogResult = DialogResult.OK,
                                 Optional ByVal Sekundy_Do_Zamkniecia As Integer = -1,
                                 Optional ByVal Button3_Tekst As String = "",
                                 Optional ByVal Button3_Ikona As _Button_Ikona = _Button_Ikona.Brak,
                                 Optional ByVal Wlasciciel As Form = Nothing) As DialogResult

        ' The three parallel arrays hold each button slot's caption, icon and result, in the order
        ' the buttons appear in the call.
        Dim przyciski As New List(Of Form_Komunikat.Przycisk)
        Dim opisy() As String = {Button1_Tekst, Button2_Tekst, Button3_Tekst}
        Dim ikony() As _Button_Ikona = {Button1_Ikona, Button2_Ikona, Button3_Ikona}
        Dim wyniki() As DialogResult = {DialogResult.OK, DialogResult.No, DialogResult.Cancel}
        For i As Integer = 0 To 2
            ' A slot becomes a button when it has a caption or an icon other than Brak. Numer
            ' keeps the slot position even when earlier slots are skipped. For example, with only
            ' Button2_Tekst set, the window gets one button named Button_2 that returns
            ' DialogResult.No.
            If (opisy(i) & "") <> "" OrElse ikony(i) <> _Button_Ikona.Brak Then
                przyciski.Add(New Form_Komunikat.Przycisk With {.Numer = i + 1, .Tekst = opisy(i) & "", .Ikona = ikony(i), .Wynik = wyniki(i)})
            End If
        Next
        ' When no slot qualifies, this fallback button has an empty caption and the OK icon, so
        ' Opis_Ikony gives it the caption "OK".
        If przyciski.Count = 0 Then
            przyciski.Add(New Form_Komunikat.Przycisk With {.Numer = 1, .Tekst = "", .Ikona = _Button_Ikona.OK, .Wynik = DialogResult.OK})
        End If

        ' The sound plays before the dialog is built and shown. Dzwiek picks it from the message
        ' icon.
        If Czy_Dzwiek Then Dzwiek(Ikona)

        ' Pipe characters in the text become line breaks here. The Using block disposes the form
        ' after ShowDialog returns, and that also disposes the countdown timer.
        Using okno As New Form_Komunikat(Tlo, Ikona, Tytul & "", (Tekst & "").Replace("|", vbCrLf), przyciski, Przycisk_Domyslny, Wynik_Po_Czasie, Sekundy_Do_Zamkniecia)
            ' An owner is passed only when it is visible. Otherwise the dialog opens without one
            ' and relies on TopMost and the screen-centred position.
            If Wlasciciel IsNot Nothing AndAlso Wlasciciel.Visible Then
                Return okno.ShowDialog(Wlasciciel)
            End If
            Return okno.ShowDialog()
        End Using
    End Function

    Private Sub Dzwiek(ByVal Ikona As _Ikona)
        ' Any failure to play a sound is swallowed, so the message is still shown.
        Try
            Select Case Rodzaj_Dzwieku(Ikona)
                Case 1 : Media.SystemSounds.Hand.Play()
                Case 2 : Media.SystemSounds.Exclamation.Play()
                Case 3 : Media.SystemSounds.Question.Play()
                Case Else : Media.SystemSounds.Asterisk.Play()
            End Select
        Catch
            ' brak dźwięku w systemie nie przeszkadza w pokazaniu komunikatu
        End Try
    End Sub

    ''' <summary>
    ''' This maps an icon to a sound kind: 3 is the question sound, 2 is exclamation, 0 is asterisk,
    ''' and every other icon gets 1, the hand sound. For example, _Ikona.Blad is not in any list, so
    ''' it plays Hand.
    ''' </summary>
    Private Function Rodzaj_Dzwieku(ByVal Ikona As _Ikona) As Integer
        Select Case Ikona
            Case _Ikona.Pytanie, _Ikona.Pytajnik_3_5, _Ikona.Wybor : Return 3
            Case _Ikona.Uwaga, _Ikona.Exclamation, _Ikona.Ostrzeżenie, _Ikona.Wykrzyknik_1_2, _Ikona.Wykrzyknik_3_4 : Return 2
            Case _Ikona.Informacja, _Ikona.komunikat, _Ikona.Karteczka, _Ikona.Ikona_20 : Return 0
            Case Else : Return 1
        End Select
    End Function

    ''' <summary>Formatka komunikatu. Przyciski nazywają się Button_1..Button_3 (wg pozycji w wywołaniu).</summary>
    Friend Class Form_Komunikat
        Inherits Form

        ''' <summary>
        ''' This describes one button to create: its slot number (1 to 3), caption, icon and the
        ''' DialogResult it closes the dialog with.
        ''' </summary>
        Friend Class Przycisk
            Public Numer As Integer
            Public Tekst As String
            Public Ikona As _Button_Ikona
            Public Wynik As DialogResult
        End Class

        ''' <summary>
        ''' Zegar stays Nothing unless a positive number of seconds is given, which is why Dispose
        ''' checks it.
        ''' </summary>
        Private WithEvents Zegar As Timer
        Private ReadOnly _Wynik_Po_Czasie As DialogResult
        Private _Pozostalo_Sekund As Integer
        Private ReadOnly Label_Odliczanie As Label

        Public Sub New(ByVal Tlo As _Tlo, ByVal Ikona As _Ikona, ByVal Tytul As String, ByVal Tekst As String,
                       ByVal Przyciski As List(Of Przycisk), ByVal Przycisk_Domyslny As Integer,
                       ByVal Wynik_Po_Czasie As DialogResult, ByVal Sekundy As Integer)
            Dim kolor_tla As Color, kolor_tekstu As Color
            ' The form background and both labels' text colour use whatever this call leaves in
            ' kolor_tla and kolor_tekstu.
            Kolory_Tla(Tlo, kolor_tla, kolor_tekstu)

            Name = "Form_Komunikat"
            Text = If(Tytul.Trim = "", "Komunikat", Tytul)
            FormBorderStyle = FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            TopMost = True
            StartPosition = FormStartPosition.CenterScreen
            BackColor = kolor_tla
            AutoScaleMode = AutoScaleMode.Font
            _Wynik_Po_Czasie = Wynik_Po_Czasie
            _Pozostalo_Sekund = Sekundy

            Dim obraz As New PictureBox With {.Name = "PictureBox_Ikona", .Image = Rysuj_Ikone(Ikona, 48), .Size = New Size(48, 48),
                                              .Location = New Point(16, 16), .BackColor = Color.Transparent}
            Dim etykieta As New Label With {.Name = "Label_Tekst", .Text = Tekst, .AutoSize = True, .ForeColor = kolor_tekstu,
                                            .BackColor = Color.Transparent, .MaximumSize = New Size(520, 0), .Location = New Point(80, 16),
                                            .Font = New Font(Font.FontFamily, 10.0F)}
            Controls.Add(obraz)
            Controls.Add(etykieta)
            ' The text block is at least 48 pixels tall, the height of the icon, so the button row
            ' always starts below both. For example, a preferred height of 30 gives a button row
            ' at y = 16 + 48 + 16 = 80.
            Dim wys_tekstu As Integer = Math.Max(48, etykieta.PreferredHeight)

            Dim y As Integer = 16 + wys_tekstu + 16
            Dim x As Integer = 16
            Dim domyslny As Button = Nothing
            For Each p As Przycisk In Przyciski
                ' Button names follow the slot number, not the position on screen. Setting
                ' DialogResult makes a click close the modal dialog with that value.
                Dim b As New Button With {.Name = "Button_" & p.Numer, .Text = If(p.Tekst <> "", p.Tekst, Opis_Ikony(p.Ikona)),
                                          .DialogResult = p.Wynik, .AutoSize = True, .MinimumSize = New Size(96, 36),
                                          .Location = New Point(x, y), .BackColor = SystemColors.Control, .UseVisualStyleBackColor = True}
                Dim img As Bitmap = Rysuj_Ikone_Przycisku(p.Ikona, 24)
                If img IsNot Nothing Then
                    b.Image = img
                    b.ImageAlign = ContentAlignment.MiddleLeft
                    b.TextImageRelation = TextImageRelation.ImageBeforeText
                End If
                Controls.Add(b)
                ' Buttons are laid out left to right, each one the previous button's width plus 10
                ' pixels further along.
                x += b.Width + 10
                ' If Przycisk_Domyslny is -1 or matches no created button, the dialog has no
                ' default button.
                If p.Numer = Przycisk_Domyslny Then domyslny = b
            Next
            ' The countdown label sits to the right of the last button and is only visible when a
            ' positive number of seconds is given.
            Label_Odliczanie = New Label With {.Name = "Label_Odliczanie", .AutoSize = True, .BackColor = Color.Transparent,
                                                .ForeColor = kolor_tekstu, .Location = New Point(x + 6, y + 10), .Visible = Sekundy > 0}
            Controls.Add(Label_Odliczanie)

            ' The width is the larger of the text's right edge and the button row's end plus 40,
            ' plus a 16-pixel margin, and never less than 320. For example, a text edge of 400 and
            ' x = 230 give 416.
            ClientSize = New Size(Math.Max(Math.Max(etykieta.Right, x + 40) + 16, 320), y + 36 + 16)
            If domyslny IsNot Nothing Then
                ' AcceptButton makes Enter press the default button, and ActiveControl gives it
                ' the initial focus.
                AcceptButton = domyslny
                ActiveControl = domyslny
            End If
            ' A value of zero or less means no timer, so the dialog waits for the user.
            If Sekundy > 0 Then
                Label_Odliczanie.Text = "(" & _Pozostalo_Sekund & " s)"
                Zegar = New Timer With {.Interval = 1000}
                Zegar.Start()
            End If
        End Sub

        ''' <summary>
        ''' This supplies the caption for a button given only an icon. Blank yields an empty
        ''' caption, and any unlisted icon yields "OK".
        ''' </summary>
        Private Shared Function Opis_Ikony(ByVal Ikona As _Button_Ikona) As String
            Select Case Ikona
                Case _Button_Ikona.Zaakceptuj : Return "Akceptuj"
                Case _Button_Ikona.Zamknij : Return "Zamknij"
                Case _Button_Ikona.Nie : Return "Nie"
                Case _Button_Ikona.Blank : Return ""
                Case Else : Return "OK"
            End Select
        End Function

        Private Sub Zegar_Tick(sender As Object, e As EventArgs) Handles Zegar.Tick
            _Pozostalo_Sekund -= 1
            Label_Odliczanie.Text = "(" & _Pozostalo_Sekund & " s)"
            ' Setting DialogResult closes the modal dialog. None is replaced with Cancel because
            ' None would leave the window open.
            If _Pozostalo_Sekund <= 0 Then
                Zegar.Stop()
                DialogResult = If(_Wynik_Po_Czasie = DialogResult.None, DialogResult.Cancel, _Wynik_Po_Czasie)
            End If
        End Sub

        Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
            ' Escape closes the dialog with Cancel even though no CancelButton is assigned.
            If keyData = Keys.Escape Then
                DialogResult = DialogResult.Cancel
                Return True
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' The timer is not in the form's Controls, so it is disposed here explicitly.
            If disposing AndAlso Zegar IsNot Nothing Then Zegar.Dispose()
            MyBase.Dispose(disposing)
        End Sub
    End Class

End Module
