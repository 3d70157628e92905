''' <summary>Małe okno postępu bez ramki: napis Label nad paskiem przewijanym; pokazywane nad formatką, ukrywane po pracy.</summary>
Public Class JK_Progress
    Inherits Form

    ''' <summary>Napis okna (wołający zmieniają .Text w trakcie pracy).</summary>
    Public Label As Label
    Private ReadOnly Pasek As ProgressBar

    Public Sub New()
        Name = "JK_Progress"
        FormBorderStyle = FormBorderStyle.None
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.Manual
        BackColor = Color.White
        Padding = New Padding(8)
        ClientSize = New Size(360, 70)
        Label = New Label With {.Name = "Label", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Text = "Proszę czekać..."}
        Pasek = New ProgressBar With {.Name = "ProgressBar", .Dock = DockStyle.Bottom, .Height = 14, .Style = ProgressBarStyle.Marquee, .MarqueeAnimationSpeed = 30}
        Controls.Add(Label)
        Controls.Add(Pasek)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ControlPaint.DrawBorder(e.Graphics, ClientRectangle, Color.SteelBlue, ButtonBorderStyle.Solid)
    End Sub

End Class

''' <summary>Pokazywanie i ukrywanie okna JK_Progress.</summary>
Public Module module_jk_progres

    ''' <summary>Pokazuje okno postępu (zawsze na wierzchu, bez właściciela, więc zamknięcie formatki go nie niszczy) na środku formatki i od razu je odrysowuje.</summary>
    Public Sub JK_Progres_Pokaz_Center_Form(ByVal Formatka As Form, ByVal Progres As JK_Progress)
        If Progres Is Nothing OrElse Progres.IsDisposed Then Exit Sub
        If Formatka IsNot Nothing Then
            Progres.Location = New Point(Formatka.Left + (Formatka.Width - Progres.Width) \ 2, Formatka.Top + (Formatka.Height - Progres.Height) \ 2)
        End If
        If Not Progres.Visible Then Progres.Show()
        Progres.BringToFront()
        Progres.Refresh()
    End Sub

    ''' <summary>Ukrywa okno postępu.</summary>
    Public Sub JK_Progres_Ukryj(ByVal Progres As JK_Progress)
        If Progres Is Nothing OrElse Progres.IsDisposed Then Exit Sub
        Progres.Hide()
    End Sub

End Module
