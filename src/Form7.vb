''' <summary>
''' Hides SS_Dolny on load; a Button_Wybierz click closes the form reporting OK to the caller.
''' </summary>
Public Class Form7
    Private Sub Form7_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.SS_Dolny.Visible = False

    End Sub

    Private Sub Button_Wybierz_Click(sender As Object, e As EventArgs) Handles Button_Wybierz.Click
        ' Set before Close so the caller's ShowDialog call returns OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
