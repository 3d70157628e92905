' Lists active databases, ordered by name, in a grid and fills each row's license column from the
' license version number, with a progress indicator shown meanwhile.
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Licencja
Public Class Form2
    ''' <summary>
    ''' True only until the Load handler has filled and checked the grid.
    ''' </summary>
    Private _load As Boolean = True
    Private JK_Progres As New JK_Bibliotekax_4.JK_Progress
    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SS_Dolny.Visible = False

        DGV.AutoGenerateColumns = False

        JK_Bibliotekax_4.module_jk_progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
        ' Lets the progress indicator paint before the blocking query.
        My.Application.DoEvents()

        DGV.DataSource = Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN.Bazy", "(Baz_Nieaktywna = 0)", "Baz_Nazwa", True, 0)
        My.Application.DoEvents()

        For Each Row As DataGridViewRow In DGV.Rows
            ' For versions 2 to 998 the cell holds the negated per-database check, 999 marks every
            ' row, and other versions leave the cell untouched.
            If _Licencja_WersjaNr > 1 And _Licencja_WersjaNr < 999 Then
                My.Application.DoEvents()
                Row.Cells("DGV_Check_Lic").Value = Not Sprawdz_Licencje_Bazy(CStr(Row.Cells("DGV_Baz_NazwaBazy").Value), True)
                My.Application.DoEvents()
            End If
            If _Licencja_WersjaNr = 999 Then
                My.Application.DoEvents()
                Row.Cells("DGV_Check_Lic").Value = True
                My.Application.DoEvents()
            End If
        Next

        JK_Bibliotekax_4.module_jk_progres.JK_Progres_Ukryj(JK_Progres)

        DGV.ClearSelection()
        _load = False
    End Sub

    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        Me.Close()
    End Sub
End Class
