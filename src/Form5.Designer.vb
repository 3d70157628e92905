<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form5
    Inherits JK_Bibliotekax_4.Form_Pusta

    'Formularz przesłania metodę dispose, aby wyczyścić listę składników.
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

    'Wymagane przez Projektanta formularzy systemu Windows
    Private components As System.ComponentModel.IContainer

    'UWAGA: następująca procedura jest wymagana przez Projektanta formularzy systemu Windows
    'Możesz to modyfikować, używając Projektanta formularzy systemu Windows. 
    'Nie należy modyfikować za pomocą edytora kodu.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox_KNT = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DateTimePicker_DataWys = New System.Windows.Forms.DateTimePicker()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DateTimePicker_DataOpe = New System.Windows.Forms.DateTimePicker()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.NumericUpDown_Procent = New System.Windows.Forms.NumericUpDown()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.DGV_Pozycje = New System.Windows.Forms.DataGridView()
        Me.DGV_Pozycje_Kod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_Nazwa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_JM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_Ilosc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_Cena = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_Cena_Sprzedazy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.Button_Zamknij = New System.Windows.Forms.Button()
        CType(Me.NumericUpDown_Procent, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DGV_Pozycje, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(12, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Kontrahent"
        '
        'ComboBox_KNT
        '
        Me.ComboBox_KNT.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBox_KNT.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox_KNT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_KNT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_KNT.FormattingEnabled = True
        Me.ComboBox_KNT.Location = New System.Drawing.Point(120, 30)
        Me.ComboBox_KNT.MaxDropDownItems = 25
        Me.ComboBox_KNT.Name = "ComboBox_KNT"
        Me.ComboBox_KNT.Size = New System.Drawing.Size(400, 21)
        Me.ComboBox_KNT.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(12, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Data wystawienia"
        '
        'DateTimePicker_DataWys
        '
        Me.DateTimePicker_DataWys.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker_DataWys.Location = New System.Drawing.Point(120, 58)
        Me.DateTimePicker_DataWys.Name = "DateTimePicker_DataWys"
        Me.DateTimePicker_DataWys.Size = New System.Drawing.Size(100, 20)
        Me.DateTimePicker_DataWys.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(240, 62)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Data operacji"
        '
        'DateTimePicker_DataOpe
        '
        Me.DateTimePicker_DataOpe.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.DateTimePicker_DataOpe.Location = New System.Drawing.Point(320, 58)
        Me.DateTimePicker_DataOpe.Name = "DateTimePicker_DataOpe"
        Me.DateTimePicker_DataOpe.Size = New System.Drawing.Size(100, 20)
        Me.DateTimePicker_DataOpe.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(12, 90)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(102, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Podnieś ceny o [%]"
        '
        'NumericUpDown_Procent
        '
        Me.NumericUpDown_Procent.DecimalPlaces = 2
        Me.NumericUpDown_Procent.Location = New System.Drawing.Point(120, 86)
        Me.NumericUpDown_Procent.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDown_Procent.Name = "NumericUpDown_Procent"
        Me.NumericUpDown_Procent.Size = New System.Drawing.Size(100, 20)
        Me.NumericUpDown_Procent.TabIndex = 7
        Me.NumericUpDown_Procent.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(240, 90)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(76, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Dodaj do ceny"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.DecimalPlaces = 2
        Me.NumericUpDown1.Location = New System.Drawing.Point(320, 86)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(100, 20)
        Me.NumericUpDown1.TabIndex = 9
        Me.NumericUpDown1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DGV_Pozycje
        '
        Me.DGV_Pozycje.AllowUserToAddRows = False
        Me.DGV_Pozycje.AllowUserToDeleteRows = False
        Me.DGV_Pozycje.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightYellow
        Me.DGV_Pozycje.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV_Pozycje.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_Pozycje.BackgroundColor = System.Drawing.Color.White
        Me.DGV_Pozycje.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.Color.LightBlue
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Pozycje.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.DGV_Pozycje.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Pozycje.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_Pozycje_Kod, Me.DGV_Pozycje_Nazwa, Me.DGV_Pozycje_JM, Me.DGV_Pozycje_Ilosc, Me.DGV_Pozycje_Cena, Me.DGV_Pozycje_Cena_Sprzedazy})
        Me.DGV_Pozycje.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_Pozycje.Location = New System.Drawing.Point(12, 116)
        Me.DGV_Pozycje.MultiSelect = False
        Me.DGV_Pozycje.Name = "DGV_Pozycje"
        Me.DGV_Pozycje.ReadOnly = True
        Me.DGV_Pozycje.RowHeadersVisible = False
        Me.DGV_Pozycje.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_Pozycje.Size = New System.Drawing.Size(760, 260)
        Me.DGV_Pozycje.TabIndex = 10
        '
        'DGV_Pozycje_Kod
        '
        Me.DGV_Pozycje_Kod.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Pozycje_Kod.HeaderText = "Kod"
        Me.DGV_Pozycje_Kod.Name = "DGV_Pozycje_Kod"
        Me.DGV_Pozycje_Kod.ReadOnly = True
        Me.DGV_Pozycje_Kod.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DGV_Pozycje_Nazwa
        '
        Me.DGV_Pozycje_Nazwa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Pozycje_Nazwa.HeaderText = "Nazwa"
        Me.DGV_Pozycje_Nazwa.Name = "DGV_Pozycje_Nazwa"
        Me.DGV_Pozycje_Nazwa.ReadOnly = True
        Me.DGV_Pozycje_Nazwa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DGV_Pozycje_JM
        '
        Me.DGV_Pozycje_JM.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Pozycje_JM.HeaderText = "JM"
        Me.DGV_Pozycje_JM.Name = "DGV_Pozycje_JM"
        Me.DGV_Pozycje_JM.ReadOnly = True
        Me.DGV_Pozycje_JM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DGV_Pozycje_Ilosc
        '
        Me.DGV_Pozycje_Ilosc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle3.Format = "N2"
        DataGridViewCellStyle3.NullValue = Nothing
        Me.DGV_Pozycje_Ilosc.DefaultCellStyle = DataGridViewCellStyle3
        Me.DGV_Pozycje_Ilosc.HeaderText = "Ilość"
        Me.DGV_Pozycje_Ilosc.Name = "DGV_Pozycje_Ilosc"
        Me.DGV_Pozycje_Ilosc.ReadOnly = True
        Me.DGV_Pozycje_Ilosc.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DGV_Pozycje_Cena
        '
        Me.DGV_Pozycje_Cena.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.Format = "N2"
        DataGridViewCellStyle4.NullValue = Nothing
        Me.DGV_Pozycje_Cena.DefaultCellStyle = DataGridViewCellStyle4
        Me.DGV_Pozycje_Cena.HeaderText = "Cena"
        Me.DGV_Pozycje_Cena.Name = "DGV_Pozycje_Cena"
        Me.DGV_Pozycje_Cena.ReadOnly = True
        Me.DGV_Pozycje_Cena.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DGV_Pozycje_Cena_Sprzedazy
        '
        Me.DGV_Pozycje_Cena_Sprzedazy.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle5.BackColor = System.Drawing.Color.Honeydew
        DataGridViewCellStyle5.Format = "N2"
        DataGridViewCellStyle5.NullValue = Nothing
        Me.DGV_Pozycje_Cena_Sprzedazy.DefaultCellStyle = DataGridViewCellStyle5
        Me.DGV_Pozycje_Cena_Sprzedazy.HeaderText = "Cena na dokumencie"
        Me.DGV_Pozycje_Cena_Sprzedazy.Name = "DGV_Pozycje_Cena_Sprzedazy"
        Me.DGV_Pozycje_Cena_Sprzedazy.ReadOnly = True
        Me.DGV_Pozycje_Cena_Sprzedazy.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zapisz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zapisz.Location = New System.Drawing.Point(12, 386)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(200, 42)
        Me.Button_Zapisz.TabIndex = 11
        Me.Button_Zapisz.Text = "Zapisz dokument w Optimie"
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'Button_Zamknij
        '
        Me.Button_Zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zamknij.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zamknij.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zamknij.Location = New System.Drawing.Point(632, 386)
        Me.Button_Zamknij.Name = "Button_Zamknij"
        Me.Button_Zamknij.Size = New System.Drawing.Size(140, 42)
        Me.Button_Zamknij.TabIndex = 12
        Me.Button_Zamknij.Text = "Bez dokumentu"
        Me.Button_Zamknij.UseVisualStyleBackColor = True
        '
        'Form5
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 440)
        Me.Controls.Add(Me.Button_Zamknij)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Controls.Add(Me.DGV_Pozycje)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.NumericUpDown_Procent)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.DateTimePicker_DataOpe)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DateTimePicker_DataWys)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ComboBox_KNT)
        Me.Controls.Add(Me.Label1)
        Me.MinimumSize = New System.Drawing.Size(700, 400)
        Me.Name = "Form5"
        Me.Text = "Generowanie dokumentu"
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.ComboBox_KNT, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.DateTimePicker_DataWys, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.DateTimePicker_DataOpe, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.NumericUpDown_Procent, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.NumericUpDown1, 0)
        Me.Controls.SetChildIndex(Me.DGV_Pozycje, 0)
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Button_Zamknij, 0)
        CType(Me.NumericUpDown_Procent, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DGV_Pozycje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents ComboBox_KNT As Windows.Forms.ComboBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents DateTimePicker_DataWys As Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents DateTimePicker_DataOpe As Windows.Forms.DateTimePicker
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents NumericUpDown_Procent As Windows.Forms.NumericUpDown
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As Windows.Forms.NumericUpDown
    Friend WithEvents DGV_Pozycje As Windows.Forms.DataGridView
    Friend WithEvents DGV_Pozycje_Kod As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_Nazwa As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_JM As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_Ilosc As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_Cena As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Pozycje_Cena_Sprzedazy As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Button_Zapisz As Windows.Forms.Button
    Friend WithEvents Button_Zamknij As Windows.Forms.Button
End Class
