<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form8
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form8))
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.Button_Odswiez = New System.Windows.Forms.Button()
        Me.Button_Towary_FiltrujKasuj = New System.Windows.Forms.Button()
        Me.Button_Towary_Filtruj = New System.Windows.Forms.Button()
        Me.TextBox_Filtruj = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = False
        Me.DGV.AllowUserToDeleteRows = False
        Me.DGV.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Location = New System.Drawing.Point(24, 42)
        Me.DGV.Name = "DGV"
        Me.DGV.ReadOnly = True
        Me.DGV.RowHeadersVisible = False
        Me.DGV.RowTemplate.Height = 16
        Me.DGV.Size = New System.Drawing.Size(777, 354)
        Me.DGV.TabIndex = 23
        '
        'Button_Odswiez
        '
        Me.Button_Odswiez.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Odswiez.BackgroundImage = CType(resources.GetObject("Button_Odswiez.BackgroundImage"), System.Drawing.Image)
        Me.Button_Odswiez.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Odswiez.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Odswiez.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Odswiez.Image = CType(resources.GetObject("Button_Odswiez.Image"), System.Drawing.Image)
        Me.Button_Odswiez.Location = New System.Drawing.Point(24, 401)
        Me.Button_Odswiez.Name = "Button_Odswiez"
        Me.Button_Odswiez.Size = New System.Drawing.Size(35, 22)
        Me.Button_Odswiez.TabIndex = 105
        Me.Button_Odswiez.UseVisualStyleBackColor = True
        '
        'Button_Towary_FiltrujKasuj
        '
        Me.Button_Towary_FiltrujKasuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_FiltrujKasuj.BackgroundImage = CType(resources.GetObject("Button_Towary_FiltrujKasuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_FiltrujKasuj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_FiltrujKasuj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_FiltrujKasuj.Image = CType(resources.GetObject("Button_Towary_FiltrujKasuj.Image"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.Location = New System.Drawing.Point(766, 402)
        Me.Button_Towary_FiltrujKasuj.Name = "Button_Towary_FiltrujKasuj"
        Me.Button_Towary_FiltrujKasuj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_FiltrujKasuj.TabIndex = 112
        Me.Button_Towary_FiltrujKasuj.UseVisualStyleBackColor = True
        '
        'Button_Towary_Filtruj
        '
        Me.Button_Towary_Filtruj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_Filtruj.BackgroundImage = CType(resources.GetObject("Button_Towary_Filtruj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_Filtruj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_Filtruj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_Filtruj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_Filtruj.Image = CType(resources.GetObject("Button_Towary_Filtruj.Image"), System.Drawing.Image)
        Me.Button_Towary_Filtruj.Location = New System.Drawing.Point(725, 402)
        Me.Button_Towary_Filtruj.Name = "Button_Towary_Filtruj"
        Me.Button_Towary_Filtruj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_Filtruj.TabIndex = 111
        Me.Button_Towary_Filtruj.UseVisualStyleBackColor = True
        '
        'TextBox_Filtruj
        '
        Me.TextBox_Filtruj.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox_Filtruj.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_Filtruj.Location = New System.Drawing.Point(449, 404)
        Me.TextBox_Filtruj.Name = "TextBox_Filtruj"
        Me.TextBox_Filtruj.Size = New System.Drawing.Size(270, 20)
        Me.TextBox_Filtruj.TabIndex = 110
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(827, 76)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(54, 73)
        Me.Button1.TabIndex = 113
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Form8
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(881, 462)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button_Towary_FiltrujKasuj)
        Me.Controls.Add(Me.Button_Towary_Filtruj)
        Me.Controls.Add(Me.TextBox_Filtruj)
        Me.Controls.Add(Me.Button_Odswiez)
        Me.Controls.Add(Me.DGV)
        Me.Name = "Form8"
        Me.Text = "Form8"
        Me.Controls.SetChildIndex(Me.DGV, 0)
        Me.Controls.SetChildIndex(Me.Button_Odswiez, 0)
        Me.Controls.SetChildIndex(Me.TextBox_Filtruj, 0)
        Me.Controls.SetChildIndex(Me.Button_Towary_Filtruj, 0)
        Me.Controls.SetChildIndex(Me.Button_Towary_FiltrujKasuj, 0)
        Me.Controls.SetChildIndex(Me.Button1, 0)
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Public WithEvents Button_Odswiez As System.Windows.Forms.Button
    Public WithEvents Button_Towary_FiltrujKasuj As System.Windows.Forms.Button
    Public WithEvents Button_Towary_Filtruj As System.Windows.Forms.Button
    Friend WithEvents TextBox_Filtruj As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As Button
End Class
