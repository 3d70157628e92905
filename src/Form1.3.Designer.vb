Partial Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    Friend WithEvents DGV_Pozycje_IloscCena As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_JM As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_VAT As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_FormatCalkowity As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_KodUDostawcy As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_MPP As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_GTU As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_Grupa As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_Status As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_ID As DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_Status_Mapowanie As DataGridViewTextBoxColumn
    Public WithEvents Button_TestujPlik As Button
    Public WithEvents Button_NastępnyDokument As Button
    Public WithEvents Button_PoprzedniDokument As Button
    Public WithEvents DGV_Pozycje As DataGridView
    Public WithEvents Button_OstatniDokument As Button
    Public WithEvents Button_PierwszyDokument As Button
    Friend WithEvents GroupBox1 As GroupBox
    Public WithEvents Button_DodajTowar_Wiele_Opcje As Button
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As ToolStripMenuItem
    Friend WithEvents ComboBox_Magazyn As ComboBox
    Friend WithEvents Label10 As Label
End Class
