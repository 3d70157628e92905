''' <summary>The list of company databases for the form's company combo.</summary>
Public Module JK_Wielofirmowosc_Module

    ''' <summary>One company database in the combo: Value holds the SQL database name, the text is "acronym;database".</summary>
    Public Class Baza_Item
        Public Akronim As String
        Public Value As String

        Public Overrides Function ToString() As String
            Return Akronim & ";" & Value
        End Function
    End Class

    ''' <summary>
    ''' Fills the form's ComboBox_Bazy_Wielofirmowosc with the active company databases of Optima's configuration
    ''' database (CDN.Bazy with Baz_Nieaktywna = 0, by Baz_Nazwa) and selects the database of the current connection,
    ''' or the first one when it is not listed. A form without that combo is left as it is. The Boolean is passed as
    ''' False by every caller and changes nothing.
    ''' </summary>
    Public Sub JK_OPT_Wielofirmowosc(Forma As Form, Opcja As Boolean)
        Dim znalezione As Control() = Forma.Controls.Find("ComboBox_Bazy_Wielofirmowosc", True)
        If znalezione.Length = 0 OrElse Not TypeOf znalezione(0) Is ComboBox Then Exit Sub
        Dim combo As ComboBox = CType(znalezione(0), ComboBox)

        Dim bazy As DataTable = Module_JK_Tabele.Tabela_Select("Baz_Nazwa, Baz_NazwaBazy", "CDN_KNF_Konfiguracja.CDN.Bazy", "Baz_Nieaktywna = 0", "Baz_Nazwa", False, 0)
        Dim biezaca As String = ""
        If Not IsNothing(Module_JK_Tabele.Connection_Baza) Then biezaca = Module_JK_Tabele.Connection_Baza.Database

        combo.BeginUpdate()
        combo.Items.Clear()
        Dim wybrana As Integer = -1
        For Each r As DataRow In bazy.Rows
            Dim item As New Baza_Item With {.Akronim = CStr(JK_Nothing(r("Baz_Nazwa"), "")).Trim, .Value = CStr(JK_Nothing(r("Baz_NazwaBazy"), "")).Trim}
            Dim i As Integer = combo.Items.Add(item)
            If wybrana < 0 AndAlso String.Equals(item.Value, biezaca, StringComparison.OrdinalIgnoreCase) Then wybrana = i
        Next
        combo.EndUpdate()
        If wybrana < 0 AndAlso combo.Items.Count > 0 Then wybrana = 0
        combo.SelectedIndex = wybrana
    End Sub

End Module
