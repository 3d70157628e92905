' Handlers on the main form that register goods which are missing from Optima, either in bulk or
' row by row, and that remember the chosen warehouse. The bulk path decodes every loaded document,
' collects each position whose status is "brak w OPT" into one Form31 dialog, and after OK decodes
' the documents again from last to first. The row path logs in once, adds each missing grid row
' through DodajTowar, then logs out and refreshes. Both paths rely on shared form state: the
' document list, the current document index, the decoded current document and the grid statuses.
Imports JK_Bibliotekax_4.JK_Enumeratory
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Struktury.Towary_Class
Imports JK_Bibliotekax_4.Debuggery_Liste
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.JK_Struktury.JK_Banki
Imports JK_Bibliotekax_4.JK_Struktury.JK_Ewidencja
Imports JK_Bibliotekax_4.JK_Struktury.JK_Ewidencja.JK_Ewidencja_Funkcje
Imports JK_Bibliotekax_4.JK_Struktury.JK_Magazyny

Imports JK_Bibliotekax_4.JK_Struktury.JK_Towary.JK_Towary_Interfejs

Imports JK_XML2OPT_PZ.JK_Module_XML2OPT_PZ._Dokument
Imports JK_XML2OPT_PZ.JK_Module_XML2OPT_PZ.InvoiceLine
Imports JK_XML2OPT_PZ.JK_Module_XML2OPT_PZ._Szkoła
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.Module_XML_Przegladaj
Imports JK_Bibliotekax_4.JK_Struktury.JK_Towary
Imports System.Linq
Imports JK_Bibliotekax_4.module_jk_progres
Imports JK_Bibliotekax_4.JK_Module_Rzutowania_Dokumentu_ZAK

Partial Public Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    Private Sub Button_DodajTowar_Wiele_Opcje_Click(sender As Object, e As EventArgs) Handles Button_DodajTowar_Wiele_Opcje.Click
        Dim button As Button = sender
        ' (0, button.Height) is the button's bottom-left corner in its own coordinates;
        ' PointToScreen turns it into screen coordinates so the menu opens just below the button.
        Dim menupoint As New Point(0, button.Height)
        menupoint = button.PointToScreen(menupoint)
        ContextMenuStrip1.Show(menupoint)
    End Sub


    Private Sub Button_DodajTowar_Wiele_Click(sender As Object, e As EventArgs) Handles Button_DodajTowar_Wiele.Click
        ' The form is disabled and the grid hidden while documents are decoded one after another,
        ' so the user cannot navigate or edit during the pass.
        Me.Enabled = False
        DGV_Pozycje.Visible = False
        JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

        ' During an import (Zapisz_Click) the caller is logged in, and Form31 works under that login.
        Dim _towary_do_nowosci As New Form31 With {._Czy_Wiele_Towarow = Not IsNothing(JK_OPT_Login)}
        Dim _liczba_towarow_do_dodania As Integer = 0
        ' Starts at -1 so the first increment gives 0. With 3 documents the index goes 0, 1, 2 and
        ' the label shows "(1 z 3)" to "(3 z 3)", which leaves the index at 2 after the loop.
        _numer_aktualnego_dokumentu = -1
        For I = 0 To JK_Dokumenty.Count - 1
            _numer_aktualnego_dokumentu += 1
            ' First and previous are enabled only when there is more than one document and the
            ' index is above 0. Next and last are enabled only when the index is below Count - 1.
            Button_PierwszyDokument.Enabled = JK_Dokumenty.Count > 1 And _numer_aktualnego_dokumentu - 1 >= 0
            Button_PoprzedniDokument.Enabled = JK_Dokumenty.Count > 1 And _numer_aktualnego_dokumentu - 1 >= 0
            Button_NastępnyDokument.Enabled = JK_Dokumenty.Count > 1 And _numer_aktualnego_dokumentu + 1 <= JK_Dokumenty.Count - 1
            Button_OstatniDokument.Enabled = JK_Dokumenty.Count > 1 And _numer_aktualnego_dokumentu + 1 <= JK_Dokumenty.Count - 1

            Label11.Text = "Numer dokumentu:" & vbCrLf & "(" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"

            ' Decoding sets each position's STATUS, which the inner loop reads.
            Dekodowanie_Dokumentu(JK_Dokumenty.Item(_numer_aktualnego_dokumentu), _Wybrany_Format, False)

            JK_Dokument = JK_Dokumenty.Item(_numer_aktualnego_dokumentu)

            For Each poz In JK_Dokument.Pozycje
                If poz.STATUS = "brak w OPT" Then
                    _towary_do_nowosci.pTowar_Class = New Towar_Class With {
                        .KodTowaru = poz.KodTowaru,
                        .EAN = poz.EAN,
                        .NrKatalogowy = poz.NrKatalogowy,
                        .Nazwa = poz.Nazwa,
                        .JM = poz.JM,
                        .KodDostawcy = poz.Kod_u_Dostawcy,
                        .StawkaVAT = CDbl(poz.StawkaVAT),
                        .StawkaVAT_FLAGA = poz.FlagaVAT,
                        .GrupaTowarowa = poz.GrupaID
                    }

                    ' A product is added to the dialog only the first time it appears, so one
                    ' missing in several positions or documents is listed once. The counter still
                    ' counts every missing position.
                    If _towary_do_nowosci.pTowary_Class.CzyTowarUnikalny(_towary_do_nowosci.pTowar_Class) = True Then
                        _towary_do_nowosci.pTowary_Class.DodajTowar(_towary_do_nowosci.pTowar_Class)
                    Else
                        Module_JK_Funkcje.oo()
                    End If
                    _liczba_towarow_do_dodania += 1
                End If
            Next
        Next
        JK_Progres_Ukryj(JK_Progres)
        ' The reverse pass runs only on OK. On cancel the index stays on the last document.
        If _towary_do_nowosci.ShowDialog(Me) = DialogResult.OK Then

            JK_Progres_Pokaz_Center_Form(Me, JK_Progres)

            ' The index is not reset here but continues from the last document of the first pass.
            ' With 3 documents this decodes 2, 1, 0 and ends at -1, so statuses are read again
            ' after the dialog closes.
            For I = JK_Dokumenty.Count - 1 To 0 Step -1

                Button_PierwszyDokument.Enabled = JK_Dokumenty.Count > 1 And _numer_aktualnego_dokumentu - 1 >= 0
                Button_PoprzedniDokument.Enabled = JK_Dokumenty.Count > 1 And _numer_aktualnego_dokumentu - 1 >= 0
                Button_NastępnyDokument.Enabled = JK_Dokumenty.Count > 1 And _numer_aktualnego_dokumentu + 1 <= JK_Dokumenty.Count - 1
                Button_OstatniDokument.Enabled = JK_Dokumenty.Count > 1 And _numer_aktualnego_dokumentu + 1 <= JK_Dokumenty.Count - 1

                Label11.Text = "Numer dokumentu:" & vbCrLf & "(" & (_numer_aktualnego_dokumentu + 1) & " z " & JK_Dokumenty.Count & ")"

                Dekodowanie_Dokumentu(JK_Dokumenty.Item(_numer_aktualnego_dokumentu), _Wybrany_Format, False)

                JK_Dokument = JK_Dokumenty.Item(_numer_aktualnego_dokumentu)

                _numer_aktualnego_dokumentu -= 1
            Next
            ' The reverse pass ends on the first document, which the form now shows.
            _numer_aktualnego_dokumentu = 0
            JK_Progres_Ukryj(JK_Progres)
        End If
        ' The dialog is disposed after both OK and cancel, because a form shown with ShowDialog is
        ' not disposed when it closes.
        _towary_do_nowosci.Dispose()
        DGV_Pozycje.Visible = True
        Me.Enabled = True
    End Sub

    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        ' Runs the same bulk action as the main button.
        Button_DodajTowar_Wiele.PerformClick()
    End Sub

    Private Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem2.Click

        ' Every DodajTowar call in the loop runs under this one login, which ends after the loop.
        If JK_CDN_Logowanie_OPT("KB;HA", ComboBox_Bazy_Wielofirmowosc, New CDNBase.Application, JK_OPT_Login, False, Nothing, False) = True Then
            For Each row As DataGridViewRow In DGV_Pozycje.Rows
                ' DodajTowar takes no row argument, so the row is made the only selected one before
                ' the call.
                DGV_Pozycje.ClearSelection()
                row.Selected = True
                ' The status is read from the grid cell, so only rows still shown as missing are
                ' added.
                If DGV_Pozycje.SelectedRows.Item(0).Cells("DGV_Pozycje_Status").Value = "brak w OPT" Then
                    DodajTowar(True)
                End If
            Next

            JK_Module_Optima.Wylogowanie(Nothing, False)

            ' The status window is closed only when no error was flagged, so error messages stay
            ' on screen.
            If Form_Status_Status_Blad = False Then
                Form_Status_Zamknij_Okno()
            End If
            Button_DodajTowar.Enabled = True
            Button_DodajTowar_Wiele.Enabled = True
            Button_DodajTowar_Wiele_Opcje.Enabled = True
            ' After a run the add buttons are enabled again, while this menu item stays disabled.
            ToolStripMenuItem2.Enabled = False
        End If

        ' Runs whether or not the login succeeded, reloading the grid.
        Button_Odswiez.PerformClick()
    End Sub

    Private Sub ComboBox_Magazyn_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox_Magazyn.SelectedIndexChanged
        ' Changes made while the form loads or while the company is switching are not stored, so a
        ' selection made by code does not overwrite the saved choice.
        If _load = True Then Return
        If Czy_Zmiana_Firmy = True Then Return
        ' The key includes the selected company's value, so each company keeps its own warehouse
        ' index, stored as text.
        Rejestr_Zapisz("Wybrany magazyn " & ComboBox_Bazy_Wielofirmowosc.SelectedItem.value, ComboBox_Magazyn.SelectedIndex & "", False)
    End Sub

#Region "Windows Form Designer generated code"
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Dispose run even if disposing the components throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the designer-created components that Dispose releases.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

#End Region
End Class
