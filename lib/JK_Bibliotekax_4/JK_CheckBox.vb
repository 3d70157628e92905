''' <summary>
''' Pole wyboru z osobnym napisem: kliknięcie pola albo napisu przełącza Checked, każda zmiana Checked wywołuje
''' Checked_Event. W trybie EditMode napis można edytować (pole tekstowe zamiast etykiety).
''' </summary>
Public Class JK_CheckBox
    Inherits UserControl

    ''' <summary>Checked zmienił wartość.</summary>
    Public Event Checked_Event(ByVal e As EventArgs)

    Private WithEvents CheckBox_Pole As New CheckBox With {.Name = "CheckBox_Pole", .AutoSize = True, .Dock = DockStyle.Left, .Text = ""}
    Private WithEvents Label_Napis As New Label With {.Name = "Label_Napis", .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft}
    Private WithEvents TextBox_Napis As New TextBox With {.Name = "TextBox_Napis", .Dock = DockStyle.Fill, .Visible = False}
    Private _EditMode As Boolean

    Public Sub New()
        Controls.Add(Label_Napis)
        Controls.Add(TextBox_Napis)
        Controls.Add(CheckBox_Pole)
        Size = New Size(200, 24)
    End Sub

    Public Property Checked As Boolean
        Get
            Return CheckBox_Pole.Checked
        End Get
        Set(value As Boolean)
            CheckBox_Pole.Checked = value
        End Set
    End Property

    ''' <summary>True: napis jest w polu tekstowym do edycji; False: zwykła etykieta.</summary>
    Public Property EditMode As Boolean
        Get
            Return _EditMode
        End Get
        Set(value As Boolean)
            _EditMode = value
            TextBox_Napis.Text = Label_Napis.Text
            TextBox_Napis.Visible = value
            Label_Napis.Visible = Not value
        End Set
    End Property

    Public Property Label_Text As String
        Get
            Return If(_EditMode, TextBox_Napis.Text, Label_Napis.Text)
        End Get
        Set(value As String)
            Label_Napis.Text = value
            TextBox_Napis.Text = value
        End Set
    End Property

    Public Property Label_Text_Align As ContentAlignment
        Get
            Return Label_Napis.TextAlign
        End Get
        Set(value As ContentAlignment)
            Label_Napis.TextAlign = value
        End Set
    End Property

    ''' <summary>Nazwa pola danych napisu, zapamiętana z projektanta formatki (wszystkie formatki podają Nothing; napis jest stały).</summary>
    Public Property Label_Text_DataPropertyName As String

    Private Sub CheckBox_Pole_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_Pole.CheckedChanged
        RaiseEvent Checked_Event(e)
    End Sub

    Private Sub Label_Napis_Click(sender As Object, e As EventArgs) Handles Label_Napis.Click
        If Enabled Then CheckBox_Pole.Checked = Not CheckBox_Pole.Checked
    End Sub

    Private Sub TextBox_Napis_TextChanged(sender As Object, e As EventArgs) Handles TextBox_Napis.TextChanged
        If _EditMode Then Label_Napis.Text = TextBox_Napis.Text
    End Sub

End Class
