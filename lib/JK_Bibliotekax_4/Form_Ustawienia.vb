''' <summary>
''' Okno ustawień: parametry zarejestrowane przez JK_Module1.MyApp_Par_Dodatkowe.AddNew, po jednej zakładce na grupę.
''' Parametr typu Tekst edytuje pole tekstowe, typu Przelacznik lista jego dozwolonych wartości. "Zapisz" zapisuje
''' każdą zmienioną wartość przez Rejestr_Zapisz. Edytor każdego parametru ma w Tag nazwę parametru.
''' </summary>
Public Class Form_Ustawienia
    Inherits Form

    ''' <summary>
    ''' Parameters whose group is Nothing, empty or only spaces go to a tab with this name.
    ''' </summary>
    Private Const Grupa_Bez_Nazwy As String = "Ogólne"

    Private ReadOnly TabControl_Grupy As New TabControl With {.Name = "TabControl_Grupy", .Dock = DockStyle.Fill}
    ''' <summary>Edytor parametru i wartość pokazana przy otwarciu okna.</summary>
    Private ReadOnly Edytory As New Dictionary(Of Control, String)
    ''' <summary>
    ''' Clicking this button closes the modal window only because its handler sets DialogResult.
    ''' </summary>
    Private WithEvents Button_Zapisz As New Button With {.Name = "Button_Zapisz", .Text = "Zapisz", .Size = New Size(100, 30)}
    ''' <summary>
    ''' Together with CancelButton, this button and Esc close the window with Cancel and nothing is
    ''' saved.
    ''' </summary>
    Private WithEvents Button_Anuluj As New Button With {.Name = "Button_Anuluj", .Text = "Anuluj", .Size = New Size(100, 30), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Name = "Form_Ustawienia"
        Text = "Konfiguracja"
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(760, 520)
        MinimizeBox = False
        ShowInTaskbar = False

        ' The width is set by hand before docking, so the button positions computed below already
        ' sit at the right edge, and the Right anchors keep them there.
        Dim dol As New Panel With {.Dock = DockStyle.Bottom, .Height = 46, .Width = ClientSize.Width}
        Button_Zapisz.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Button_Anuluj.Anchor = AnchorStyles.Top Or AnchorStyles.Right
        Button_Anuluj.Location = New Point(dol.Width - Button_Anuluj.Width - 12, 8)
        Button_Zapisz.Location = New Point(Button_Anuluj.Left - Button_Zapisz.Width - 8, 8)
        dol.Controls.Add(Button_Zapisz)
        dol.Controls.Add(Button_Anuluj)
        Controls.Add(TabControl_Grupy)
        ' The panel is added after the Fill tab control, so it docks first and the tab area ends
        ' above the buttons.
        Controls.Add(dol)
        CancelButton = Button_Anuluj

        ' Editors are built once in the constructor, so each value shown is the value read when
        ' the window opened.
        Wypelnij()
    End Sub

    ''' <summary>
    ''' The first pass keeps groups in order of first appearance; for example, parameters in groups
    ''' A, blank, A, B give the tabs A, Ogólne, B.
    ''' </summary>
    Private Sub Wypelnij()
        Dim grupy As New List(Of String)
        For Each p In JK_Module1.MyApp_Par_Dodatkowe.Parametry
            Dim g As String = Nazwa_Grupy(p)
            If Not grupy.Contains(g) Then grupy.Add(g)
        Next
        For Each g As String In grupy
            Dim strona As New TabPage(g) With {.Name = "TabPage_" & g}
            Dim panel As New Panel With {.Dock = DockStyle.Fill, .AutoScroll = True}
            Dim y As Integer = 8
            ' Each tab goes over the whole parameter list again, so parameters keep their list
            ' order within a group.
            For Each p In JK_Module1.MyApp_Par_Dodatkowe.Parametry
                If Nazwa_Grupy(p) <> g Then Continue For
                Dim wartosc As String = JK_Rejestry.Rejestr_Odczytaj(p.Nazwa, False)
                Dim edytor As Control
                If p.Typ_Elementow = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przelacznik Then
                    Dim lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                    If p.Wartosci IsNot Nothing Then lista.Items.AddRange(p.Wartosci)
                    ' wartość zapisana spoza listy też jest pokazana, żeby okno jej nie zmieniło po cichu
                    If Not lista.Items.Contains(wartosc) Then lista.Items.Add(wartosc)
                    lista.SelectedItem = wartosc
                    edytor = lista
                Else
                    edytor = New TextBox With {.Text = wartosc}
                End If
                edytor.Tag = p.Nazwa
                ' The value shown at open is stored per editor, and Button_Zapisz_Click compares
                ' against it later.
                Edytory.Add(edytor, wartosc)
                ' The label height is the parameter name measured with word wrap at the 340-pixel
                ' label width, plus 4, so long names take several lines.
                Dim wys_etykiety As Integer = TextRenderer.MeasureText(p.Nazwa, Font, New Size(340, Integer.MaxValue), TextFormatFlags.WordBreak).Height + 4
                Dim etykieta As New Label With {.Text = p.Nazwa, .AutoSize = False, .Bounds = New Rectangle(8, y + 3, 340, wys_etykiety)}
                edytor.SetBounds(360, y, 360, edytor.Height)
                panel.Controls.Add(etykieta)
                panel.Controls.Add(edytor)
                ' The next row starts below the taller of label and editor plus 8; a 21-pixel
                ' label and a 20-pixel text box give 21 + 6 = 27, so y grows by 35.
                y += Math.Max(wys_etykiety + 6, edytor.Height) + 8
            Next
            strona.Controls.Add(panel)
            TabControl_Grupy.TabPages.Add(strona)
        Next
    End Sub

    Private Shared Function Nazwa_Grupy(p As JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy) As String
        ' Appending "" turns Nothing into an empty string before Trim; a non-blank group name is
        ' returned untrimmed, so "A" and " A" make two tabs.
        Return If((p.Grupa & "").Trim = "", Grupa_Bez_Nazwy, p.Grupa)
    End Function

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        ' zapisuje tylko zmienione wartości: niezmieniony parametr dalej bierze domyślną wartość programu
        For Each para In Edytory
            ' Text of a drop-down list is its selected item, so text boxes and lists are compared
            ' the same way; the registry key is the parameter name kept in Tag.
            If para.Key.Text <> para.Value Then JK_Rejestry.Rejestr_Zapisz(CStr(para.Key.Tag), para.Key.Text, False)
        Next
        ' Setting DialogResult on a modal form closes it with OK.
        DialogResult = DialogResult.OK
    End Sub

End Class
