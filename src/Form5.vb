Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.JK_Module_Optima
''' <summary>
''' Dialog that saves one more document in Optima (a sales document after the PZ, or the additional
''' FA, WZ or RO chosen on the main form) of the kind, type and symbol the caller gives, for the
''' chosen contractor. The lines are shown with their prices raised by NumericUpDown_Procent per
''' cent plus the amount in NumericUpDown1. It runs inside the caller's Optima login. OK means the
''' document was saved, Cancel means none was made.
''' </summary>
Public Class Form5

    ''' <summary>
    ''' True: the caller fills the dates, the contractor code and the lines (additional document).
    ''' False: all of them are read from the saved document DokumentID (the PZ just imported).
    ''' </summary>
    Public Czy_Dokument_Dodatkowy As Boolean = False
    Public DokumentID As Integer = -1
    Public DokumentTypDokumentu As Integer = -1
    Public DokumentRodzaj As String = ""
    Public DokumentTyp As String = ""
    Public DokumentSymbol As String = ""
    ''' <summary>Knt_Kod of the contractor chosen when the window opens.</summary>
    Public ComboBox_KNT_Text As String = ""

    Dim MagazynID As Integer = 0

    Private Sub Form5_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SS_Dolny.Visible = False
        SS_Gorny.Visible = True
        Me.Text = "Generowanie dokumentu " & DokumentSymbol

        ComboBox_KNT.DataSource = Module_JK_Tabele.Tabela_Select("Knt_KntId, Knt_Kod, '[' + Knt_Kod +'] ' + Knt_nazwa1 as nazwa", "CDN.Kontrahenci", "Knt_Nieaktywny = 0", "Knt_Kod", False, 0)
        ComboBox_KNT.DisplayMember = "nazwa"
        ComboBox_KNT.ValueMember = "Knt_KntId"

        If Czy_Dokument_Dodatkowy = False Then
            Wczytaj_Dokument()
        Else
            ' The additional document goes out of the warehouse chosen on the main form.
            MagazynID = My.Forms.Form1.ComboBox_Magazyn.SelectedValue
        End If

        ' No contractor is chosen when the code is not on the list.
        ComboBox_KNT.SelectedIndex = -1
        For i As Integer = 0 To ComboBox_KNT.Items.Count - 1
            If CType(ComboBox_KNT.Items(i), DataRowView)("Knt_Kod").ToString = ComboBox_KNT_Text Then
                ComboBox_KNT.SelectedIndex = i
                Exit For
            End If
        Next

        Przelicz_Ceny()
    End Sub

    ''' <summary>
    ''' Takes the dates, the warehouse and the lines of the saved document DokumentID. The
    ''' contractor is its recipient when it has one, otherwise its supplier.
    ''' </summary>
    Private Sub Wczytaj_Dokument()
        Try
            JK_OPT_Sesja = JK_OPT_Login.CreateSession()
            Dim Dokument As CDNHlmn.DokumentHaMag = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").Item(DokumentID)
            DateTimePicker_DataWys.Value = Dokument.DataWys
            DateTimePicker_DataOpe.Value = Dokument.DataSprzedazy
            MagazynID = Dokument.MagazynZrodlowyID
            If Not IsNothing(Dokument.Odbiorca) Then
                ComboBox_KNT_Text = Dokument.Odbiorca.Kod
            Else
                ComboBox_KNT_Text = Dokument.Podmiot.Kod
            End If

            For Each Element As CDNHlmn.ElementHaMag In Dokument.Elementy
                Dim NumerWiersza As Integer = DGV_Pozycje.Rows.Add(1)
                With DGV_Pozycje.Rows.Item(NumerWiersza)
                    .Cells("DGV_Pozycje_Kod").Value = Element.TowarKod
                    .Cells("DGV_Pozycje_Nazwa").Value = CType(Element, CDNHlmn.ElementHaMagClass).TowarNazwa
                    .Cells("DGV_Pozycje_JM").Value = Element.JM
                    .Cells("DGV_Pozycje_Cena").Value = Element.CenaT
                    .Cells("DGV_Pozycje_Ilosc").Value = Element.IloscJM
                End With
            Next
        Catch ex As Exception
            Form_Status_Dodaj_Opis("#CBłąd odczytu dokumentu (TrnID = " & DokumentID & "): " & ex.Message, False, "", False, False)
        End Try
    End Sub

    ''' <summary>Price on the new document = price * (100 + per cent) / 100 + amount, rounded to 2 places.</summary>
    Private Sub Przelicz_Ceny()
        For Each Wiersz As DataGridViewRow In DGV_Pozycje.Rows
            Dim Cena As Decimal = CDec(If(Wiersz.Cells("DGV_Pozycje_Cena").Value, 0))
            Wiersz.Cells("DGV_Pozycje_Cena_Sprzedazy").Value = Math.Round(Cena * (100 + NumericUpDown_Procent.Value) / 100 + NumericUpDown1.Value, 2, MidpointRounding.AwayFromZero)
        Next
    End Sub

    Private Sub NumericUpDown_Procent_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown_Procent.ValueChanged, NumericUpDown1.ValueChanged
        Przelicz_Ceny()
    End Sub

    Private Sub Button_Zamknij_Click(sender As Object, e As EventArgs) Handles Button_Zamknij.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        Try
            JK_OPT_Sesja = JK_OPT_Login.CreateSession()
            Dim JK_Dok As CDNHlmn.DokumentHaMag = JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag").AddNew
            JK_Dok.Rodzaj = DokumentRodzaj
            JK_Dok.TypDokumentu = DokumentTyp
            ' Only an active document definition with this symbol numbers the document.
            Dim pom_DefinicjaDokumentu = JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and DDf_Symbol='" & Replace(DokumentSymbol, "'", "''") & "'")
            Dim JK_NR As OP_KASBOLib.Numerator = JK_Dok.Numerator
            JK_NR.DefinicjaDokumentu = pom_DefinicjaDokumentu

            JK_Dok.Podmiot = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item(CInt(ComboBox_KNT.SelectedValue))
            JK_Dok.MagazynZrodlowyID = MagazynID
            JK_Dok.DataDok = DateTimePicker_DataWys.Value.Date
            JK_Dok.DataWys = DateTimePicker_DataWys.Value.Date
            JK_Dok.DataSprzedazy = DateTimePicker_DataOpe.Value.Date

            For Each Wiersz As DataGridViewRow In DGV_Pozycje.Rows
                Dim JK_Element As CDNHlmn.ElementHaMag = JK_Dok.Elementy.AddNew
                JK_Element.TowarKod = Wiersz.Cells("DGV_Pozycje_Kod").Value.ToString
                ' The unit is set only when it differs from the product's default unit.
                Dim pom_JM As String = (Wiersz.Cells("DGV_Pozycje_JM").Value & "").Trim
                If pom_JM <> "" AndAlso JK_Element.JM.ToUpper <> pom_JM.ToUpper Then JK_Element.JM = pom_JM
                JK_Element.IloscJM = CDbl(Wiersz.Cells("DGV_Pozycje_Ilosc").Value)
                JK_Element.CenaT = CDbl(Wiersz.Cells("DGV_Pozycje_Cena_Sprzedazy").Value)
            Next

            JK_OPT_Sesja.Save()
            Form_Status_Dodaj_Opis("#ZZapisano dokument " & JK_Dok.NumerPelny & " do bazy.", False, "", False, False)

            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' The window stays open, so the contractor or the lines can be corrected and saved again.
            Form_Status_Dodaj_Opis("#CBłąd generowania dokumentu " & DokumentSymbol & "! " & vbCrLf & ex.Message, False, "", False, False)
        End Try
    End Sub

End Class
