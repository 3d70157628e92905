''' <summary>
''' Formatka bazowa programów: górny pasek SS_Gorny z menu opcji formatki (_Form_Opcje, w nim TSMI_Konfiguracja,
''' która otwiera okno ustawień) i dolny pasek SS_Dolny z TSL_Status i TS_ProgressBar.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public WithEvents SS_Gorny As StatusStrip
    Private TSDDB_Opcje As ToolStripDropDownButton
    ''' <summary>
    ''' The same menu is the drop-down of TSDDB_Opcje and the form's right-click menu, so
    ''' Konfiguracja can be reached even while SS_Gorny stays hidden.
    ''' </summary>
    Public WithEvents _Form_Opcje As ContextMenuStrip
    Public WithEvents TSMI_Konfiguracja As ToolStripMenuItem
    Public WithEvents SS_Dolny As StatusStrip
    Public WithEvents TSL_Status As ToolStripStatusLabel
    Public WithEvents TS_ProgressBar As ToolStripProgressBar

    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components owns _Form_Opcje, because the menu was created with Me.components, so
            ' disposing it here releases that menu.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SS_Gorny = New System.Windows.Forms.StatusStrip()
        Me.TSDDB_Opcje = New System.Windows.Forms.ToolStripDropDownButton()
        Me._Form_Opcje = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TSMI_Konfiguracja = New System.Windows.Forms.ToolStripMenuItem()
        Me.SS_Dolny = New System.Windows.Forms.StatusStrip()
        Me.TSL_Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TS_ProgressBar = New System.Windows.Forms.ToolStripProgressBar()
        Me.SS_Gorny.SuspendLayout()
        Me._Form_Opcje.SuspendLayout()
        Me.SS_Dolny.SuspendLayout()
        Me.SuspendLayout()
        '
        'SS_Gorny
        '
        Me.SS_Gorny.Dock = System.Windows.Forms.DockStyle.Top
        Me.SS_Gorny.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSDDB_Opcje})
        Me.SS_Gorny.Name = "SS_Gorny"
        Me.SS_Gorny.SizingGrip = False
        Me.SS_Gorny.Visible = False
        '
        'TSDDB_Opcje
        '
        Me.TSDDB_Opcje.DropDown = Me._Form_Opcje
        Me.TSDDB_Opcje.Name = "TSDDB_Opcje"
        Me.TSDDB_Opcje.Text = "Opcje"
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSMI_Konfiguracja})
        Me._Form_Opcje.Name = "_Form_Opcje"
        '
        'TSMI_Konfiguracja
        '
        Me.TSMI_Konfiguracja.Name = "TSMI_Konfiguracja"
        Me.TSMI_Konfiguracja.Text = "Konfiguracja"
        '
        'SS_Dolny
        '
        Me.SS_Dolny.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SS_Dolny.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSL_Status, Me.TS_ProgressBar})
        Me.SS_Dolny.Name = "SS_Dolny"
        '
        'TSL_Status
        '
        Me.TSL_Status.Name = "TSL_Status"
        Me.TSL_Status.Spring = True
        Me.TSL_Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TS_ProgressBar
        '
        Me.TS_ProgressBar.Name = "TS_ProgressBar"
        Me.TS_ProgressBar.Size = New System.Drawing.Size(150, 16)
        Me.TS_ProgressBar.Visible = False
        '
        'Form_Pusta
        '
        Me.ClientSize = New System.Drawing.Size(600, 400)
        Me.ContextMenuStrip = Me._Form_Opcje
        Me.Controls.Add(Me.SS_Gorny)
        Me.Controls.Add(Me.SS_Dolny)
        Me.Name = "Form_Pusta"
        Me.SS_Gorny.ResumeLayout(False)
        Me.SS_Gorny.PerformLayout()
        Me._Form_Opcje.ResumeLayout(False)
        Me.SS_Dolny.ResumeLayout(False)
        Me.SS_Dolny.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    ''' <summary>Paski dokują się przed kontrolkami formatki pochodnej, więc wypełniająca kontrolka ich nie zakrywa.</summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        SS_Gorny.SendToBack()
        ' SS_Dolny is sent back last, so it is the first strip to dock.
        SS_Dolny.SendToBack()
        MyBase.OnLoad(e)
    End Sub

    Private Sub TSMI_Konfiguracja_Click(sender As Object, e As EventArgs) Handles TSMI_Konfiguracja.Click
        ' The settings window is modal, owned by this form, and disposed by Using after it closes,
        ' whichever button closed it.
        Using okno As New Form_Ustawienia
            okno.ShowDialog(Me)
        End Using
    End Sub

End Class
