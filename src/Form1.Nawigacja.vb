' Steps backward and forward through the decoded documents held in JK_Dokumenty, with
' _numer_aktualnego_dokumentu as the shared zero-based cursor. Each handler moves the cursor,
' resets the four navigation buttons and the counters, decodes the selected document, makes it
' JK_Dokument and refreshes the grid filter and the import button.
Imports JK_Bibliotekax_4.JK_Rejestry

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta


    ''' <summary>
    ''' The handler does not check the lower bound, so it relies on this button being disabled while
    ''' the cursor is at 0.
    ''' </summary>
    Private Sub Button_PoprzedniDokument_Click(sender As Object, e As EventArgs) Handles Button_PoprzedniDokument.Click
        Me.Enabled = False
        _numer_aktualnego_dokumentu -= 1
        ' For example, with 3 documents and the cursor moved from 2 to 1, all four buttons are
        ' enabled: 1-1 >= 0 and 1+1 <= 2. With a single document, every button is disabled.
        Button_PierwszyDokument.Enabled = (JK_Dokumenty.Count > 1) And (_numer_aktualnego_dokumentu - 1 >= 0)
        Button_PoprzedniDokument.Enabled = (JK_Dokumenty.Count > 1) And (_numer_aktualnego_dokumentu - 1 >= 0)
        Button_NastępnyDokument.Enabled = (JK_Dokumenty.Count > 1) And (_numer_aktualnego_dokumentu + 1 <= JK_Dokumenty.Count - 1)
        Button_OstatniDokument.Enabled = (JK_Dokumenty.Count > 1) And (_numer_aktualnego_dokumentu + 1 <= JK_Dokumenty.Count - 1)
        ' The label shows the number counting from 1, so cursor 1 of 3 documents reads "(2 z 3)".
        Label11.Text = "Numer dokumentu:" & vbCrLf & "(" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"

        Dekodowanie_Dokumentu(JK_Dokumenty(_numer_aktualnego_dokumentu), _Wybrany_Format, True)
        JK_Dokument = JK_Dokumenty(_numer_aktualnego_dokumentu)
        ' The filter runs after Dekodowanie_Dokumentu, so it applies to the rows the grid holds
        ' after that call. When checked, only rows whose status cell equals "brak w OPT" stay
        ' visible.
        If CheckBox_brakwOPT.Checked = True Then
            For Each Wiersz As DataGridViewRow In DGV_Pozycje.Rows
                Wiersz.Visible = (Wiersz.Cells("DGV_Pozycje_Status").Value = "brak w OPT")
            Next

        Else
            For Each Wiersz As DataGridViewRow In DGV_Pozycje.Rows
                Wiersz.Visible = True
            Next
        End If

        Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString().Trim() & vbCrLf & "liczba pozycji: " & JK_Dokumenty(_numer_aktualnego_dokumentu).Pozycje.Length
        Button_Zapisz.Enabled = True
        Button_Porownaj_z_ZD.Enabled = True
        Button_ZapiszDokumeny.Enabled = True
        DGV_Pozycje.ClearSelection()
        GroupBox1.Text = "Dokument (" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"

        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' This mirrors the previous-document handler. It relies on this button being disabled once the
    ''' cursor reaches Count - 1.
    ''' </summary>
    Private Sub Button_NastępnyDokument_Click(sender As Object, e As EventArgs) Handles Button_NastępnyDokument.Click
        Me.Enabled = False
        _numer_aktualnego_dokumentu += 1
        Button_PierwszyDokument.Enabled = (JK_Dokumenty.Count > 1) And (_numer_aktualnego_dokumentu - 1 >= 0)
        Button_PoprzedniDokument.Enabled = (JK_Dokumenty.Count > 1) And (_numer_aktualnego_dokumentu - 1 >= 0)
        Button_NastępnyDokument.Enabled = (JK_Dokumenty.Count > 1) And (_numer_aktualnego_dokumentu + 1 <= JK_Dokumenty.Count - 1)
        Button_OstatniDokument.Enabled = (JK_Dokumenty.Count > 1) And (_numer_aktualnego_dokumentu + 1 <= JK_Dokumenty.Count - 1)
        Label11.Text = "Numer dokumentu:" & vbCrLf & "(" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"

        Dekodowanie_Dokumentu(JK_Dokumenty(_numer_aktualnego_dokumentu), _Wybrany_Format, True)
        JK_Dokument = JK_Dokumenty(_numer_aktualnego_dokumentu)
        ' The checkbox state is re-applied on each move, so the filter carries over from one
        ' document to the next.
        If CheckBox_brakwOPT.Checked = True Then
            For Each Wiersz As DataGridViewRow In DGV_Pozycje.Rows
                Wiersz.Visible = (Wiersz.Cells("DGV_Pozycje_Status").Value = "brak w OPT")
            Next

        Else
            For Each Wiersz As DataGridViewRow In DGV_Pozycje.Rows
                Wiersz.Visible = True
            Next
        End If

        Button_Zapisz.Text = "Rozpocznij import dokumentu " & Rejestr_Odczytaj("Symbol dokumentu", False).ToString().Trim() & vbCrLf & "liczba pozycji: " & JK_Dokumenty(_numer_aktualnego_dokumentu).Pozycje.Length
        Button_Zapisz.Enabled = True
        Button_Porownaj_z_ZD.Enabled = True
        Button_ZapiszDokumeny.Enabled = True
        DGV_Pozycje.ClearSelection()
        GroupBox1.Text = "Dokument (" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"
        ' The form is re-enabled only here, which blocks clicks during the whole update.
        Me.Enabled = True

    End Sub

End Class
