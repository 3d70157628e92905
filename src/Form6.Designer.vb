<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form6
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
        Dim DataGridViewCellStyle26 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form6))
        Dim DataGridViewCellStyle22 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle24 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle23 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.DGV_DOK = New System.Windows.Forms.DataGridView()
        Me.DGV_DOK_Check = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.DGV_DOK_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_DOK_Kontrahent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_DOK_Dokument = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_DOK_Data = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button_Zamknij = New System.Windows.Forms.Button()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.DGV_Elem = New System.Windows.Forms.DataGridView()
        Me.DGV_Elem_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_TrnID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_NrPelnyZD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_Pozycja_XML = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_TwrKod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_EAN = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_NrKat = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_KodDostawcy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_TwrNazwa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_Cena_ZD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_Cena_XML = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_Roznica_Cen = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_IloscZD = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Elem_IloscJM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button_Przerwij_Import = New System.Windows.Forms.Button()
        Me.CheckBox_Kasowanie = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Dodawanie = New System.Windows.Forms.CheckBox()
        CType(Me.DGV_DOK, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.DGV_Elem, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGV_DOK
        '
        Me.DGV_DOK.AllowUserToAddRows = False
        Me.DGV_DOK.AllowUserToDeleteRows = False
        Me.DGV_DOK.AllowUserToResizeColumns = False
        Me.DGV_DOK.AllowUserToResizeRows = False
        DataGridViewCellStyle26.BackColor = System.Drawing.Color.LightYellow
        Me.DGV_DOK.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle26
        Me.DGV_DOK.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DGV_DOK.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DGV_DOK.BackgroundColor = System.Drawing.Color.White
        Me.DGV_DOK.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle19.BackColor = System.Drawing.Color.LightBlue
        DataGridViewCellStyle19.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle19.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle19.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle19.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_DOK.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle19
        Me.DGV_DOK.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_DOK.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_DOK_Check, Me.DGV_DOK_ID, Me.DGV_DOK_Kontrahent, Me.DGV_DOK_Dokument, Me.DGV_DOK_Data})
        Me.DGV_DOK.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_DOK.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_DOK.Location = New System.Drawing.Point(0, 0)
        Me.DGV_DOK.MultiSelect = False
        Me.DGV_DOK.Name = "DGV_DOK"
        Me.DGV_DOK.ReadOnly = True
        Me.DGV_DOK.RowHeadersVisible = False
        DataGridViewCellStyle20.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle20.SelectionForeColor = System.Drawing.Color.Black
        Me.DGV_DOK.RowsDefaultCellStyle = DataGridViewCellStyle20
        Me.DGV_DOK.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_DOK.Size = New System.Drawing.Size(349, 266)
        Me.DGV_DOK.TabIndex = 21
        '
        'DGV_DOK_Check
        '
        Me.DGV_DOK_Check.HeaderText = " "
        Me.DGV_DOK_Check.Name = "DGV_DOK_Check"
        Me.DGV_DOK_Check.ReadOnly = True
        Me.DGV_DOK_Check.Visible = False
        Me.DGV_DOK_Check.Width = 16
        '
        'DGV_DOK_ID
        '
        Me.DGV_DOK_ID.DataPropertyName = "Trn_TrnID"
        Me.DGV_DOK_ID.HeaderText = "DGV_DOK_ID"
        Me.DGV_DOK_ID.Name = "DGV_DOK_ID"
        Me.DGV_DOK_ID.ReadOnly = True
        Me.DGV_DOK_ID.Visible = False
        Me.DGV_DOK_ID.Width = 82
        '
        'DGV_DOK_Kontrahent
        '
        Me.DGV_DOK_Kontrahent.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_DOK_Kontrahent.DataPropertyName = "Podmiot"
        Me.DGV_DOK_Kontrahent.HeaderText = "Kontrahent"
        Me.DGV_DOK_Kontrahent.Name = "DGV_DOK_Kontrahent"
        Me.DGV_DOK_Kontrahent.ReadOnly = True
        '
        'DGV_DOK_Dokument
        '
        Me.DGV_DOK_Dokument.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_DOK_Dokument.DataPropertyName = "Trn_NumerPelny"
        Me.DGV_DOK_Dokument.HeaderText = "Dokument ZD"
        Me.DGV_DOK_Dokument.Name = "DGV_DOK_Dokument"
        Me.DGV_DOK_Dokument.ReadOnly = True
        '
        'DGV_DOK_Data
        '
        Me.DGV_DOK_Data.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_DOK_Data.DataPropertyName = "TrN_DataDok"
        DataGridViewCellStyle22.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle22.Format = "d"
        DataGridViewCellStyle22.NullValue = Nothing
        DataGridViewCellStyle22.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_DOK_Data.DefaultCellStyle = DataGridViewCellStyle22
        Me.DGV_DOK_Data.HeaderText = "Data"
        Me.DGV_DOK_Data.Name = "DGV_DOK_Data"
        Me.DGV_DOK_Data.ReadOnly = True
        Me.DGV_DOK_Data.Width = 55
        '
        'Button_Zamknij
        '
        Me.Button_Zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zamknij.BackgroundImage = CType(resources.GetObject("Button_Zamknij.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zamknij.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zamknij.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zamknij.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zamknij.Image = CType(resources.GetObject("Button_Zamknij.Image"), System.Drawing.Image)
        Me.Button_Zamknij.Location = New System.Drawing.Point(583, 354)
        Me.Button_Zamknij.Name = "Button_Zamknij"
        Me.Button_Zamknij.Size = New System.Drawing.Size(334, 42)
        Me.Button_Zamknij.TabIndex = 20
        Me.Button_Zamknij.Text = "Bez wyboru ZD (generowanie PZ bez porównania z ZD)"
        Me.Button_Zamknij.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zamknij.UseVisualStyleBackColor = True
        '
        'Button_OK
        '
        Me.Button_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_OK.BackgroundImage = CType(resources.GetObject("Button_OK.BackgroundImage"), System.Drawing.Image)
        Me.Button_OK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_OK.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OK.Image = CType(resources.GetObject("Button_OK.Image"), System.Drawing.Image)
        Me.Button_OK.Location = New System.Drawing.Point(11, 354)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(327, 42)
        Me.Button_OK.TabIndex = 22
        Me.Button_OK.Text = "Wybierz ZD (przekształć ZD do PZ i skoryguj pozycje)"
        Me.Button_OK.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 36)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.DGV_DOK)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.DGV_Elem)
        Me.SplitContainer1.Size = New System.Drawing.Size(1052, 266)
        Me.SplitContainer1.SplitterDistance = 349
        Me.SplitContainer1.TabIndex = 23
        '
        'DGV_Elem
        '
        Me.DGV_Elem.AllowUserToAddRows = False
        Me.DGV_Elem.AllowUserToDeleteRows = False
        Me.DGV_Elem.AllowUserToResizeColumns = False
        Me.DGV_Elem.AllowUserToResizeRows = False
        DataGridViewCellStyle21.BackColor = System.Drawing.Color.LightYellow
        Me.DGV_Elem.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle21
        Me.DGV_Elem.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DGV_Elem.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.DisplayedCells
        Me.DGV_Elem.BackgroundColor = System.Drawing.Color.White
        Me.DGV_Elem.BorderStyle = System.Windows.Forms.BorderStyle.None
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.Color.LightBlue
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Elem.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.DGV_Elem.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Elem.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_Elem_ID, Me.DGV_Elem_TrnID, Me.DGV_Elem_NrPelnyZD, Me.DGV_Elem_Pozycja_XML, Me.DGV_Elem_TwrKod, Me.DGV_Elem_EAN, Me.DGV_Elem_NrKat, Me.DGV_Elem_KodDostawcy, Me.DGV_Elem_TwrNazwa, Me.DGV_Elem_Cena_ZD, Me.DGV_Elem_Cena_XML, Me.DGV_Elem_Roznica_Cen, Me.DGV_Elem_IloscZD, Me.DGV_Elem_IloscJM})
        Me.DGV_Elem.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV_Elem.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_Elem.Location = New System.Drawing.Point(0, 0)
        Me.DGV_Elem.MultiSelect = False
        Me.DGV_Elem.Name = "DGV_Elem"
        Me.DGV_Elem.ReadOnly = True
        Me.DGV_Elem.RowHeadersVisible = False
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.Color.Black
        Me.DGV_Elem.RowsDefaultCellStyle = DataGridViewCellStyle11
        Me.DGV_Elem.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_Elem.Size = New System.Drawing.Size(699, 266)
        Me.DGV_Elem.TabIndex = 24
        '
        'DGV_Elem_ID
        '
        Me.DGV_Elem_ID.DataPropertyName = "Tre_TreID"
        Me.DGV_Elem_ID.HeaderText = "DGV_Elem_ID"
        Me.DGV_Elem_ID.Name = "DGV_Elem_ID"
        Me.DGV_Elem_ID.ReadOnly = True
        Me.DGV_Elem_ID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_ID.Visible = False
        Me.DGV_Elem_ID.Width = 82
        '
        'DGV_Elem_TrnID
        '
        Me.DGV_Elem_TrnID.DataPropertyName = "Tre_TrnID"
        Me.DGV_Elem_TrnID.HeaderText = "DGV_Elem_TrnID"
        Me.DGV_Elem_TrnID.Name = "DGV_Elem_TrnID"
        Me.DGV_Elem_TrnID.ReadOnly = True
        Me.DGV_Elem_TrnID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_TrnID.Visible = False
        Me.DGV_Elem_TrnID.Width = 98
        '
        'DGV_Elem_NrPelnyZD
        '
        Me.DGV_Elem_NrPelnyZD.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Elem_NrPelnyZD.DataPropertyName = "Trn_NumerPelny"
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Elem_NrPelnyZD.DefaultCellStyle = DataGridViewCellStyle2
        Me.DGV_Elem_NrPelnyZD.HeaderText = "Numer ZD"
        Me.DGV_Elem_NrPelnyZD.Name = "DGV_Elem_NrPelnyZD"
        Me.DGV_Elem_NrPelnyZD.ReadOnly = True
        Me.DGV_Elem_NrPelnyZD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_NrPelnyZD.Width = 56
        '
        'DGV_Elem_Pozycja_XML
        '
        Me.DGV_Elem_Pozycja_XML.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle24.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle24.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Elem_Pozycja_XML.DefaultCellStyle = DataGridViewCellStyle24
        Me.DGV_Elem_Pozycja_XML.HeaderText = "Lp. XML"
        Me.DGV_Elem_Pozycja_XML.Name = "DGV_Elem_Pozycja_XML"
        Me.DGV_Elem_Pozycja_XML.ReadOnly = True
        Me.DGV_Elem_Pozycja_XML.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_Pozycja_XML.Width = 48
        '
        'DGV_Elem_TwrKod
        '
        Me.DGV_Elem_TwrKod.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Elem_TwrKod.DataPropertyName = "TrE_TwrKod"
        Me.DGV_Elem_TwrKod.HeaderText = "Kod"
        Me.DGV_Elem_TwrKod.Name = "DGV_Elem_TwrKod"
        Me.DGV_Elem_TwrKod.ReadOnly = True
        Me.DGV_Elem_TwrKod.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_TwrKod.Width = 32
        '
        'DGV_Elem_EAN
        '
        Me.DGV_Elem_EAN.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Elem_EAN.DataPropertyName = "TrE_TwrEAN"
        Me.DGV_Elem_EAN.HeaderText = "EAN"
        Me.DGV_Elem_EAN.Name = "DGV_Elem_EAN"
        Me.DGV_Elem_EAN.ReadOnly = True
        Me.DGV_Elem_EAN.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_EAN.Width = 35
        '
        'DGV_Elem_NrKat
        '
        Me.DGV_Elem_NrKat.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Elem_NrKat.DataPropertyName = "TrE_TwrNumerKat"
        Me.DGV_Elem_NrKat.HeaderText = "Nr. Katalogowy"
        Me.DGV_Elem_NrKat.Name = "DGV_Elem_NrKat"
        Me.DGV_Elem_NrKat.ReadOnly = True
        Me.DGV_Elem_NrKat.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_NrKat.Width = 77
        '
        'DGV_Elem_KodDostawcy
        '
        Me.DGV_Elem_KodDostawcy.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Elem_KodDostawcy.HeaderText = "Nr Dostawcy"
        Me.DGV_Elem_KodDostawcy.Name = "DGV_Elem_KodDostawcy"
        Me.DGV_Elem_KodDostawcy.ReadOnly = True
        Me.DGV_Elem_KodDostawcy.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_KodDostawcy.Width = 67
        '
        'DGV_Elem_TwrNazwa
        '
        Me.DGV_Elem_TwrNazwa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Elem_TwrNazwa.DataPropertyName = "TrE_TwrNazwa"
        Me.DGV_Elem_TwrNazwa.HeaderText = "Nazwa"
        Me.DGV_Elem_TwrNazwa.Name = "DGV_Elem_TwrNazwa"
        Me.DGV_Elem_TwrNazwa.ReadOnly = True
        Me.DGV_Elem_TwrNazwa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DGV_Elem_Cena_ZD
        '
        Me.DGV_Elem_Cena_ZD.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Elem_Cena_ZD.DataPropertyName = "TrE_CenaW"
        DataGridViewCellStyle23.Alignment = System.Windows.Forms.DataGridViewContentAlignment.TopRight
        DataGridViewCellStyle23.Format = "N2"
        DataGridViewCellStyle23.NullValue = Nothing
        DataGridViewCellStyle23.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Elem_Cena_ZD.DefaultCellStyle = DataGridViewCellStyle23
        Me.DGV_Elem_Cena_ZD.HeaderText = "Cena ZD"
        Me.DGV_Elem_Cena_ZD.Name = "DGV_Elem_Cena_ZD"
        Me.DGV_Elem_Cena_ZD.ReadOnly = True
        Me.DGV_Elem_Cena_ZD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_Cena_ZD.Width = 50
        '
        'DGV_Elem_Cena_XML
        '
        Me.DGV_Elem_Cena_XML.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle18.Format = "N2"
        DataGridViewCellStyle18.NullValue = Nothing
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Elem_Cena_XML.DefaultCellStyle = DataGridViewCellStyle18
        Me.DGV_Elem_Cena_XML.HeaderText = "Cena XML"
        Me.DGV_Elem_Cena_XML.Name = "DGV_Elem_Cena_XML"
        Me.DGV_Elem_Cena_XML.ReadOnly = True
        Me.DGV_Elem_Cena_XML.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_Cena_XML.Width = 57
        '
        'DGV_Elem_Roznica_Cen
        '
        Me.DGV_Elem_Roznica_Cen.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle1.Format = "N2"
        DataGridViewCellStyle1.NullValue = Nothing
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Elem_Roznica_Cen.DefaultCellStyle = DataGridViewCellStyle1
        Me.DGV_Elem_Roznica_Cen.HeaderText = "różnica cen %"
        Me.DGV_Elem_Roznica_Cen.Name = "DGV_Elem_Roznica_Cen"
        Me.DGV_Elem_Roznica_Cen.ReadOnly = True
        Me.DGV_Elem_Roznica_Cen.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_Roznica_Cen.Width = 64
        '
        'DGV_Elem_IloscZD
        '
        Me.DGV_Elem_IloscZD.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Elem_IloscZD.DataPropertyName = "TrE_IloscJM"
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle13.Format = "N2"
        DataGridViewCellStyle13.NullValue = Nothing
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Elem_IloscZD.DefaultCellStyle = DataGridViewCellStyle13
        Me.DGV_Elem_IloscZD.HeaderText = "Ilość ZD"
        Me.DGV_Elem_IloscZD.Name = "DGV_Elem_IloscZD"
        Me.DGV_Elem_IloscZD.ReadOnly = True
        Me.DGV_Elem_IloscZD.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Elem_IloscZD.Width = 48
        '
        'DGV_Elem_IloscJM
        '
        Me.DGV_Elem_IloscJM.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle15.Format = "N2"
        DataGridViewCellStyle15.NullValue = "0"
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Elem_IloscJM.DefaultCellStyle = DataGridViewCellStyle15
        Me.DGV_Elem_IloscJM.HeaderText = "Ilość na dokumencie"
        Me.DGV_Elem_IloscJM.Name = "DGV_Elem_IloscJM"
        Me.DGV_Elem_IloscJM.ReadOnly = True
        Me.DGV_Elem_IloscJM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'Button_Przerwij_Import
        '
        Me.Button_Przerwij_Import.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Przerwij_Import.BackgroundImage = CType(resources.GetObject("Button_Przerwij_Import.BackgroundImage"), System.Drawing.Image)
        Me.Button_Przerwij_Import.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Przerwij_Import.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Przerwij_Import.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Przerwij_Import.Image = CType(resources.GetObject("Button_Przerwij_Import.Image"), System.Drawing.Image)
        Me.Button_Przerwij_Import.Location = New System.Drawing.Point(923, 354)
        Me.Button_Przerwij_Import.Name = "Button_Przerwij_Import"
        Me.Button_Przerwij_Import.Size = New System.Drawing.Size(141, 42)
        Me.Button_Przerwij_Import.TabIndex = 24
        Me.Button_Przerwij_Import.Text = "Przerwij import"
        Me.Button_Przerwij_Import.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Przerwij_Import.UseVisualStyleBackColor = True
        '
        'CheckBox_Kasowanie
        '
        Me.CheckBox_Kasowanie.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_Kasowanie.AutoSize = True
        Me.CheckBox_Kasowanie.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Kasowanie.Checked = True
        Me.CheckBox_Kasowanie.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Kasowanie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_Kasowanie.Location = New System.Drawing.Point(12, 308)
        Me.CheckBox_Kasowanie.Name = "CheckBox_Kasowanie"
        Me.CheckBox_Kasowanie.Size = New System.Drawing.Size(413, 17)
        Me.CheckBox_Kasowanie.TabIndex = 25
        Me.CheckBox_Kasowanie.Text = "Podczas importu usuń z ZD pozycje, których nie ma na importowanym dokumencie"
        Me.CheckBox_Kasowanie.UseVisualStyleBackColor = False
        '
        'CheckBox_Dodawanie
        '
        Me.CheckBox_Dodawanie.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_Dodawanie.AutoSize = True
        Me.CheckBox_Dodawanie.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_Dodawanie.Checked = True
        Me.CheckBox_Dodawanie.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Dodawanie.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_Dodawanie.Location = New System.Drawing.Point(12, 331)
        Me.CheckBox_Dodawanie.Name = "CheckBox_Dodawanie"
        Me.CheckBox_Dodawanie.Size = New System.Drawing.Size(454, 17)
        Me.CheckBox_Dodawanie.TabIndex = 26
        Me.CheckBox_Dodawanie.Text = "Podczas importu dodaj pozycje, których nie ma na ZD ale są na importowanym dokume" & _
    "ncie"
        Me.CheckBox_Dodawanie.UseVisualStyleBackColor = False
        '
        'Form6
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1076, 408)
        Me.Controls.Add(Me.CheckBox_Dodawanie)
        Me.Controls.Add(Me.CheckBox_Kasowanie)
        Me.Controls.Add(Me.Button_Przerwij_Import)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.Button_Zamknij)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(843, 414)
        Me.Name = "Form6"
        Me.Text = "Lista dokumentów ZD"
        Me.Controls.SetChildIndex(Me.Button_Zamknij, 0)
        Me.Controls.SetChildIndex(Me.Button_OK, 0)
        Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
        Me.Controls.SetChildIndex(Me.Button_Przerwij_Import, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Kasowanie, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_Dodawanie, 0)
        CType(Me.DGV_DOK, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        CType(Me.DGV_Elem, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DGV_DOK As Windows.Forms.DataGridView
    Friend WithEvents Button_Zamknij As Windows.Forms.Button

    Friend WithEvents Button_OK As Windows.Forms.Button
    Friend WithEvents SplitContainer1 As Windows.Forms.SplitContainer
    Friend WithEvents DGV_Elem As Windows.Forms.DataGridView
    Friend WithEvents Button_Przerwij_Import As Windows.Forms.Button

    Friend WithEvents CheckBox_Kasowanie As Windows.Forms.CheckBox

    Friend WithEvents CheckBox_Dodawanie As Windows.Forms.CheckBox
    Friend WithEvents DGV_DOK_Check As Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents DGV_DOK_ID As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_DOK_Kontrahent As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_DOK_Dokument As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_DOK_Data As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_ID As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_TrnID As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_NrPelnyZD As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_Pozycja_XML As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_TwrKod As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_EAN As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_NrKat As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_KodDostawcy As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_TwrNazwa As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_Cena_ZD As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_Cena_XML As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_Roznica_Cen As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_IloscZD As Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DGV_Elem_IloscJM As Windows.Forms.DataGridViewTextBoxColumn
End Class
