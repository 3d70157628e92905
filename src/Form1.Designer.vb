<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits JK_Bibliotekax_4.Form_Pusta

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle14 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle15 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle16 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle17 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle18 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle19 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle20 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle21 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button_Wczytaj = New System.Windows.Forms.Button()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox_TypPliku = New System.Windows.Forms.ComboBox()
        Me.DGV_Pozycje = New System.Windows.Forms.DataGridView()
        Me.DGV_Pozycje_Kod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_Nazwa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_IloscCena = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_JM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_VAT = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_FormatCalkowity = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_KodUDostawcy = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_MPP = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_GTU = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_Grupa = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_Status = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DGV_Pozycje_Status_Mapowanie = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Button_Mapuj = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button_Towary_Filtruj = New System.Windows.Forms.Button()
        Me.Button_Towary_FiltrujKasuj = New System.Windows.Forms.Button()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.ComboBox_Magazyn = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Button_DodajTowar_Wiele_Opcje = New System.Windows.Forms.Button()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Button_OstatniDokument = New System.Windows.Forms.Button()
        Me.Button_PoprzedniDokument = New System.Windows.Forms.Button()
        Me.Button_PierwszyDokument = New System.Windows.Forms.Button()
        Me.Button_NastępnyDokument = New System.Windows.Forms.Button()
        Me.Button_TestujPlik = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBox_Bazy_Wielofirmowosc = New System.Windows.Forms.ComboBox()
        Me.Button_DodajTowar_Wiele = New System.Windows.Forms.Button()
        Me.CheckBox_brakwOPT = New System.Windows.Forms.CheckBox()
        Me.Label_Nr_z_pliku = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label_Brutto = New System.Windows.Forms.Label()
        Me.Label_VAT = New System.Windows.Forms.Label()
        Me.Label_Netto = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button_MapowanieUsun = New System.Windows.Forms.Button()
        Me.Button_Edytuj = New System.Windows.Forms.Button()
        Me.Button_DodajTowar = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label_KNT_z_pliku = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.DGV_Towary = New System.Windows.Forms.DataGridView()
        Me.Button_Odswiez = New System.Windows.Forms.Button()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel_Dokumenty_Dodatkowe = New System.Windows.Forms.Panel()
        Me.ComboBox_GenerujDokument = New System.Windows.Forms.ComboBox()
        Me.Button_ZapiszDokumeny = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Button_Porownaj_z_ZD = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ToolTip2 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DGV_Pozycje, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.DGV_Towary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.Panel_Dokumenty_Dodatkowe.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "*.xls"
        Me.OpenFileDialog1.Filter = "Excel 2007|*.xlsx|Excel 97-2003|*.xls"
        '
        'Button_Wczytaj
        '
        Me.Button_Wczytaj.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Wczytaj.BackgroundImage = CType(resources.GetObject("Button_Wczytaj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Wczytaj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Wczytaj.Image = CType(resources.GetObject("Button_Wczytaj.Image"), System.Drawing.Image)
        Me.Button_Wczytaj.Location = New System.Drawing.Point(3, 57)
        Me.Button_Wczytaj.Name = "Button_Wczytaj"
        Me.Button_Wczytaj.Size = New System.Drawing.Size(556, 58)
        Me.Button_Wczytaj.TabIndex = 79
        Me.Button_Wczytaj.Text = "Otwórz plik faktury"
        Me.Button_Wczytaj.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj.UseVisualStyleBackColor = True
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.Enabled = False
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zapisz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(75, 6)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(167, 78)
        Me.Button_Zapisz.TabIndex = 78
        Me.Button_Zapisz.Text = "Rozpocznij import dokumentu "
        Me.Button_Zapisz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(8, 33)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 13)
        Me.Label1.TabIndex = 89
        Me.Label1.Text = "Typ pliku"
        '
        'ComboBox_TypPliku
        '
        Me.ComboBox_TypPliku.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_TypPliku.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_TypPliku.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_TypPliku.FormattingEnabled = True
        Me.ComboBox_TypPliku.Location = New System.Drawing.Point(114, 30)
        Me.ComboBox_TypPliku.Name = "ComboBox_TypPliku"
        Me.ComboBox_TypPliku.Size = New System.Drawing.Size(445, 21)
        Me.ComboBox_TypPliku.TabIndex = 90
        '
        'DGV_Pozycje
        '
        Me.DGV_Pozycje.AllowUserToAddRows = False
        Me.DGV_Pozycje.AllowUserToDeleteRows = False
        Me.DGV_Pozycje.AllowUserToResizeColumns = False
        Me.DGV_Pozycje.AllowUserToResizeRows = False
        DataGridViewCellStyle1.BackColor = System.Drawing.Color.LightYellow
        Me.DGV_Pozycje.AlternatingRowsDefaultCellStyle = DataGridViewCellStyle1
        Me.DGV_Pozycje.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_Pozycje.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.DGV_Pozycje.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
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
        Me.DGV_Pozycje.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DGV_Pozycje_Kod, Me.DGV_Pozycje_Nazwa, Me.DGV_Pozycje_IloscCena, Me.DGV_Pozycje_JM, Me.DGV_Pozycje_VAT, Me.DGV_Pozycje_FormatCalkowity, Me.DGV_Pozycje_KodUDostawcy, Me.DGV_Pozycje_MPP, Me.DGV_Pozycje_GTU, Me.DGV_Pozycje_Grupa, Me.DGV_Pozycje_Status, Me.DGV_Pozycje_ID, Me.DGV_Pozycje_Status_Mapowanie})
        Me.DGV_Pozycje.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_Pozycje.Location = New System.Drawing.Point(3, 241)
        Me.DGV_Pozycje.MultiSelect = False
        Me.DGV_Pozycje.Name = "DGV_Pozycje"
        Me.DGV_Pozycje.RowHeadersVisible = False
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(128, Byte), Integer))
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.Black
        Me.DGV_Pozycje.RowsDefaultCellStyle = DataGridViewCellStyle3
        Me.DGV_Pozycje.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DGV_Pozycje.Size = New System.Drawing.Size(695, 171)
        Me.DGV_Pozycje.TabIndex = 92
        '
        'DGV_Pozycje_Kod
        '
        Me.DGV_Pozycje_Kod.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Pozycje_Kod.DataPropertyName = "Kod"
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Pozycje_Kod.DefaultCellStyle = DataGridViewCellStyle4
        Me.DGV_Pozycje_Kod.HeaderText = "Kod towaru / EAN / Nr Kat / Nr dostawcy"
        Me.DGV_Pozycje_Kod.Name = "DGV_Pozycje_Kod"
        Me.DGV_Pozycje_Kod.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_Kod.Width = 113
        '
        'DGV_Pozycje_Nazwa
        '
        Me.DGV_Pozycje_Nazwa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DGV_Pozycje_Nazwa.DataPropertyName = "Nazwa"
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Pozycje_Nazwa.DefaultCellStyle = DataGridViewCellStyle5
        Me.DGV_Pozycje_Nazwa.HeaderText = "Nazwa towaru"
        Me.DGV_Pozycje_Nazwa.MinimumWidth = 50
        Me.DGV_Pozycje_Nazwa.Name = "DGV_Pozycje_Nazwa"
        Me.DGV_Pozycje_Nazwa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DGV_Pozycje_IloscCena
        '
        Me.DGV_Pozycje_IloscCena.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Pozycje_IloscCena.DefaultCellStyle = DataGridViewCellStyle6
        Me.DGV_Pozycje_IloscCena.HeaderText = "Ilość / Cena"
        Me.DGV_Pozycje_IloscCena.Name = "DGV_Pozycje_IloscCena"
        Me.DGV_Pozycje_IloscCena.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_IloscCena.Width = 64
        '
        'DGV_Pozycje_JM
        '
        Me.DGV_Pozycje_JM.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Pozycje_JM.DefaultCellStyle = DataGridViewCellStyle7
        Me.DGV_Pozycje_JM.HeaderText = "JM / przelicznik"
        Me.DGV_Pozycje_JM.Name = "DGV_Pozycje_JM"
        Me.DGV_Pozycje_JM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_JM.Width = 78
        '
        'DGV_Pozycje_VAT
        '
        Me.DGV_Pozycje_VAT.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DGV_Pozycje_VAT.DefaultCellStyle = DataGridViewCellStyle8
        Me.DGV_Pozycje_VAT.HeaderText = "Stawka VAT"
        Me.DGV_Pozycje_VAT.Name = "DGV_Pozycje_VAT"
        Me.DGV_Pozycje_VAT.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_VAT.Width = 66
        '
        'DGV_Pozycje_FormatCalkowity
        '
        Me.DGV_Pozycje_FormatCalkowity.HeaderText = "FormatCalkowity"
        Me.DGV_Pozycje_FormatCalkowity.Name = "DGV_Pozycje_FormatCalkowity"
        Me.DGV_Pozycje_FormatCalkowity.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_FormatCalkowity.Visible = False
        Me.DGV_Pozycje_FormatCalkowity.Width = 90
        '
        'DGV_Pozycje_KodUDostawcy
        '
        Me.DGV_Pozycje_KodUDostawcy.HeaderText = "DGV_Pozycje_KodUDostawcy"
        Me.DGV_Pozycje_KodUDostawcy.Name = "DGV_Pozycje_KodUDostawcy"
        Me.DGV_Pozycje_KodUDostawcy.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_KodUDostawcy.Visible = False
        Me.DGV_Pozycje_KodUDostawcy.Width = 159
        '
        'DGV_Pozycje_MPP
        '
        Me.DGV_Pozycje_MPP.HeaderText = "DGV_Pozycje_MPP"
        Me.DGV_Pozycje_MPP.Name = "DGV_Pozycje_MPP"
        Me.DGV_Pozycje_MPP.Visible = False
        Me.DGV_Pozycje_MPP.Width = 127
        '
        'DGV_Pozycje_GTU
        '
        Me.DGV_Pozycje_GTU.HeaderText = "GTU"
        Me.DGV_Pozycje_GTU.Name = "DGV_Pozycje_GTU"
        Me.DGV_Pozycje_GTU.Width = 55
        '
        'DGV_Pozycje_Grupa
        '
        Me.DGV_Pozycje_Grupa.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DGV_Pozycje_Grupa.DefaultCellStyle = DataGridViewCellStyle9
        Me.DGV_Pozycje_Grupa.HeaderText = "Grupa"
        Me.DGV_Pozycje_Grupa.Name = "DGV_Pozycje_Grupa"
        Me.DGV_Pozycje_Grupa.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_Grupa.Width = 80
        '
        'DGV_Pozycje_Status
        '
        Me.DGV_Pozycje_Status.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DGV_Pozycje_Status.DataPropertyName = "Status"
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DGV_Pozycje_Status.DefaultCellStyle = DataGridViewCellStyle10
        Me.DGV_Pozycje_Status.HeaderText = "Status"
        Me.DGV_Pozycje_Status.Name = "DGV_Pozycje_Status"
        Me.DGV_Pozycje_Status.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_Status.Width = 43
        '
        'DGV_Pozycje_ID
        '
        Me.DGV_Pozycje_ID.HeaderText = "ID"
        Me.DGV_Pozycje_ID.Name = "DGV_Pozycje_ID"
        Me.DGV_Pozycje_ID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_ID.Visible = False
        Me.DGV_Pozycje_ID.Width = 24
        '
        'DGV_Pozycje_Status_Mapowanie
        '
        Me.DGV_Pozycje_Status_Mapowanie.HeaderText = "Mapowanie"
        Me.DGV_Pozycje_Status_Mapowanie.Name = "DGV_Pozycje_Status_Mapowanie"
        Me.DGV_Pozycje_Status_Mapowanie.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DGV_Pozycje_Status_Mapowanie.Visible = False
        Me.DGV_Pozycje_Status_Mapowanie.Width = 68
        '
        'Button_Mapuj
        '
        Me.Button_Mapuj.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Mapuj.BackgroundImage = CType(resources.GetObject("Button_Mapuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Mapuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Mapuj.Enabled = False
        Me.Button_Mapuj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Mapuj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Mapuj.Image = CType(resources.GetObject("Button_Mapuj.Image"), System.Drawing.Image)
        Me.Button_Mapuj.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Mapuj.Location = New System.Drawing.Point(3, 418)
        Me.Button_Mapuj.Name = "Button_Mapuj"
        Me.Button_Mapuj.Size = New System.Drawing.Size(327, 58)
        Me.Button_Mapuj.TabIndex = 93
        Me.Button_Mapuj.Text = "Mapuj towary (wskaż poycję po lewej i po prawej)"
        Me.Button_Mapuj.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Mapuj.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(3, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(121, 13)
        Me.Label2.TabIndex = 94
        Me.Label2.Text = "Lista towarów w Optimie"
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Location = New System.Drawing.Point(47, 363)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(368, 20)
        Me.TextBox2.TabIndex = 96
        '
        'Button_Towary_Filtruj
        '
        Me.Button_Towary_Filtruj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_Filtruj.BackgroundImage = CType(resources.GetObject("Button_Towary_Filtruj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_Filtruj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_Filtruj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_Filtruj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_Filtruj.Image = CType(resources.GetObject("Button_Towary_Filtruj.Image"), System.Drawing.Image)
        Me.Button_Towary_Filtruj.Location = New System.Drawing.Point(421, 361)
        Me.Button_Towary_Filtruj.Name = "Button_Towary_Filtruj"
        Me.Button_Towary_Filtruj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_Filtruj.TabIndex = 99
        Me.Button_Towary_Filtruj.UseVisualStyleBackColor = True
        '
        'Button_Towary_FiltrujKasuj
        '
        Me.Button_Towary_FiltrujKasuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_FiltrujKasuj.BackgroundImage = CType(resources.GetObject("Button_Towary_FiltrujKasuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_FiltrujKasuj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_FiltrujKasuj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_FiltrujKasuj.Image = CType(resources.GetObject("Button_Towary_FiltrujKasuj.Image"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.Location = New System.Drawing.Point(462, 361)
        Me.Button_Towary_FiltrujKasuj.Name = "Button_Towary_FiltrujKasuj"
        Me.Button_Towary_FiltrujKasuj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_FiltrujKasuj.TabIndex = 100
        Me.Button_Towary_FiltrujKasuj.UseVisualStyleBackColor = True
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.BackColor = System.Drawing.Color.Transparent
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 28)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ComboBox_Magazyn)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label10)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button_DodajTowar_Wiele_Opcje)
        Me.SplitContainer1.Panel1.Controls.Add(Me.GroupBox1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button_TestujPlik)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label5)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ComboBox_Bazy_Wielofirmowosc)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button_DodajTowar_Wiele)
        Me.SplitContainer1.Panel1.Controls.Add(Me.CheckBox_brakwOPT)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label_Nr_z_pliku)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label11)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label_Brutto)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label_VAT)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label_Netto)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label9)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label8)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label7)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button_MapowanieUsun)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button_Edytuj)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button_DodajTowar)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label6)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label_KNT_z_pliku)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label4)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label3)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button_Wczytaj)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.ComboBox_TypPliku)
        Me.SplitContainer1.Panel1.Controls.Add(Me.DGV_Pozycje)
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button_Mapuj)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.DGV_Towary)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Button_Odswiez)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TableLayoutPanel1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Button1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Button_Towary_FiltrujKasuj)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Button_Towary_Filtruj)
        Me.SplitContainer1.Panel2.Controls.Add(Me.TextBox2)
        Me.SplitContainer1.Size = New System.Drawing.Size(1212, 479)
        Me.SplitContainer1.SplitterDistance = 704
        Me.SplitContainer1.TabIndex = 102
        '
        'ComboBox_Magazyn
        '
        Me.ComboBox_Magazyn.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_Magazyn.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Magazyn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_Magazyn.FormattingEnabled = True
        Me.ComboBox_Magazyn.Location = New System.Drawing.Point(491, 205)
        Me.ComboBox_Magazyn.Name = "ComboBox_Magazyn"
        Me.ComboBox_Magazyn.Size = New System.Drawing.Size(207, 21)
        Me.ComboBox_Magazyn.TabIndex = 122
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(400, 209)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(85, 13)
        Me.Label10.TabIndex = 121
        Me.Label10.Text = "Ustaw magazyn:"
        '
        'Button_DodajTowar_Wiele_Opcje
        '
        Me.Button_DodajTowar_Wiele_Opcje.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_DodajTowar_Wiele_Opcje.BackgroundImage = CType(resources.GetObject("Button_DodajTowar_Wiele_Opcje.BackgroundImage"), System.Drawing.Image)
        Me.Button_DodajTowar_Wiele_Opcje.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_DodajTowar_Wiele_Opcje.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Button_DodajTowar_Wiele_Opcje.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_DodajTowar_Wiele_Opcje.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_DodajTowar_Wiele_Opcje.Image = CType(resources.GetObject("Button_DodajTowar_Wiele_Opcje.Image"), System.Drawing.Image)
        Me.Button_DodajTowar_Wiele_Opcje.Location = New System.Drawing.Point(599, 418)
        Me.Button_DodajTowar_Wiele_Opcje.Margin = New System.Windows.Forms.Padding(0, 3, 3, 3)
        Me.Button_DodajTowar_Wiele_Opcje.Name = "Button_DodajTowar_Wiele_Opcje"
        Me.Button_DodajTowar_Wiele_Opcje.Size = New System.Drawing.Size(19, 58)
        Me.Button_DodajTowar_Wiele_Opcje.TabIndex = 120
        Me.ToolTip2.SetToolTip(Me.Button_DodajTowar_Wiele_Opcje, "Opcje dodawania towarów")
        Me.Button_DodajTowar_Wiele_Opcje.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem1, Me.ToolStripMenuItem2})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(215, 48)
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem1.Text = "Dodaj towary wg listy"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(214, 22)
        Me.ToolStripMenuItem2.Text = "Dodaj towary szczegółowo"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Button_OstatniDokument)
        Me.GroupBox1.Controls.Add(Me.Button_PoprzedniDokument)
        Me.GroupBox1.Controls.Add(Me.Button_PierwszyDokument)
        Me.GroupBox1.Controls.Add(Me.Button_NastępnyDokument)
        Me.GroupBox1.Location = New System.Drawing.Point(566, 57)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(132, 58)
        Me.GroupBox1.TabIndex = 119
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Dokument"
        '
        'Button_OstatniDokument
        '
        Me.Button_OstatniDokument.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_OstatniDokument.BackgroundImage = CType(resources.GetObject("Button_OstatniDokument.BackgroundImage"), System.Drawing.Image)
        Me.Button_OstatniDokument.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_OstatniDokument.Enabled = False
        Me.Button_OstatniDokument.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_OstatniDokument.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OstatniDokument.Image = CType(resources.GetObject("Button_OstatniDokument.Image"), System.Drawing.Image)
        Me.Button_OstatniDokument.Location = New System.Drawing.Point(100, 19)
        Me.Button_OstatniDokument.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.Button_OstatniDokument.Name = "Button_OstatniDokument"
        Me.Button_OstatniDokument.Size = New System.Drawing.Size(28, 35)
        Me.Button_OstatniDokument.TabIndex = 120
        Me.Button_OstatniDokument.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_OstatniDokument.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip2.SetToolTip(Me.Button_OstatniDokument, "Ostatni dokument")
        Me.Button_OstatniDokument.UseVisualStyleBackColor = True
        '
        'Button_PoprzedniDokument
        '
        Me.Button_PoprzedniDokument.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_PoprzedniDokument.BackgroundImage = CType(resources.GetObject("Button_PoprzedniDokument.BackgroundImage"), System.Drawing.Image)
        Me.Button_PoprzedniDokument.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_PoprzedniDokument.Enabled = False
        Me.Button_PoprzedniDokument.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_PoprzedniDokument.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_PoprzedniDokument.Image = CType(resources.GetObject("Button_PoprzedniDokument.Image"), System.Drawing.Image)
        Me.Button_PoprzedniDokument.Location = New System.Drawing.Point(34, 19)
        Me.Button_PoprzedniDokument.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.Button_PoprzedniDokument.Name = "Button_PoprzedniDokument"
        Me.Button_PoprzedniDokument.Size = New System.Drawing.Size(28, 35)
        Me.Button_PoprzedniDokument.TabIndex = 118
        Me.Button_PoprzedniDokument.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_PoprzedniDokument.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip2.SetToolTip(Me.Button_PoprzedniDokument, "Poprzedni dokument")
        Me.Button_PoprzedniDokument.UseVisualStyleBackColor = True
        '
        'Button_PierwszyDokument
        '
        Me.Button_PierwszyDokument.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_PierwszyDokument.BackgroundImage = CType(resources.GetObject("Button_PierwszyDokument.BackgroundImage"), System.Drawing.Image)
        Me.Button_PierwszyDokument.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_PierwszyDokument.Enabled = False
        Me.Button_PierwszyDokument.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_PierwszyDokument.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_PierwszyDokument.Image = CType(resources.GetObject("Button_PierwszyDokument.Image"), System.Drawing.Image)
        Me.Button_PierwszyDokument.Location = New System.Drawing.Point(4, 19)
        Me.Button_PierwszyDokument.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.Button_PierwszyDokument.Name = "Button_PierwszyDokument"
        Me.Button_PierwszyDokument.Size = New System.Drawing.Size(28, 35)
        Me.Button_PierwszyDokument.TabIndex = 119
        Me.Button_PierwszyDokument.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_PierwszyDokument.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.ToolTip2.SetToolTip(Me.Button_PierwszyDokument, "Pierwszy dokument")
        Me.Button_PierwszyDokument.UseVisualStyleBackColor = True
        '
        'Button_NastępnyDokument
        '
        Me.Button_NastępnyDokument.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_NastępnyDokument.BackgroundImage = CType(resources.GetObject("Button_NastępnyDokument.BackgroundImage"), System.Drawing.Image)
        Me.Button_NastępnyDokument.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_NastępnyDokument.Enabled = False
        Me.Button_NastępnyDokument.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_NastępnyDokument.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_NastępnyDokument.Image = CType(resources.GetObject("Button_NastępnyDokument.Image"), System.Drawing.Image)
        Me.Button_NastępnyDokument.Location = New System.Drawing.Point(70, 19)
        Me.Button_NastępnyDokument.Margin = New System.Windows.Forms.Padding(1, 3, 1, 3)
        Me.Button_NastępnyDokument.Name = "Button_NastępnyDokument"
        Me.Button_NastępnyDokument.Size = New System.Drawing.Size(28, 35)
        Me.Button_NastępnyDokument.TabIndex = 117
        Me.Button_NastępnyDokument.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_NastępnyDokument.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.ToolTip2.SetToolTip(Me.Button_NastępnyDokument, "Następny dokument")
        Me.Button_NastępnyDokument.UseVisualStyleBackColor = True
        '
        'Button_TestujPlik
        '
        Me.Button_TestujPlik.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_TestujPlik.BackgroundImage = CType(resources.GetObject("Button_TestujPlik.BackgroundImage"), System.Drawing.Image)
        Me.Button_TestujPlik.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_TestujPlik.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_TestujPlik.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_TestujPlik.Image = CType(resources.GetObject("Button_TestujPlik.Image"), System.Drawing.Image)
        Me.Button_TestujPlik.Location = New System.Drawing.Point(565, 4)
        Me.Button_TestujPlik.Name = "Button_TestujPlik"
        Me.Button_TestujPlik.Size = New System.Drawing.Size(133, 47)
        Me.Button_TestujPlik.TabIndex = 116
        Me.Button_TestujPlik.Text = "Testuj plik"
        Me.Button_TestujPlik.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_TestujPlik.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_TestujPlik.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(8, 7)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(83, 13)
        Me.Label5.TabIndex = 99
        Me.Label5.Text = "Importuj do firmy"
        '
        'ComboBox_Bazy_Wielofirmowosc
        '
        Me.ComboBox_Bazy_Wielofirmowosc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_Bazy_Wielofirmowosc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Bazy_Wielofirmowosc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_Bazy_Wielofirmowosc.FormattingEnabled = True
        Me.ComboBox_Bazy_Wielofirmowosc.Location = New System.Drawing.Point(114, 4)
        Me.ComboBox_Bazy_Wielofirmowosc.MinimumSize = New System.Drawing.Size(299, 0)
        Me.ComboBox_Bazy_Wielofirmowosc.Name = "ComboBox_Bazy_Wielofirmowosc"
        Me.ComboBox_Bazy_Wielofirmowosc.Size = New System.Drawing.Size(445, 21)
        Me.ComboBox_Bazy_Wielofirmowosc.TabIndex = 100
        '
        'Button_DodajTowar_Wiele
        '
        Me.Button_DodajTowar_Wiele.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_DodajTowar_Wiele.BackgroundImage = CType(resources.GetObject("Button_DodajTowar_Wiele.BackgroundImage"), System.Drawing.Image)
        Me.Button_DodajTowar_Wiele.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_DodajTowar_Wiele.Enabled = False
        Me.Button_DodajTowar_Wiele.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_DodajTowar_Wiele.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_DodajTowar_Wiele.Image = CType(resources.GetObject("Button_DodajTowar_Wiele.Image"), System.Drawing.Image)
        Me.Button_DodajTowar_Wiele.Location = New System.Drawing.Point(552, 418)
        Me.Button_DodajTowar_Wiele.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.Button_DodajTowar_Wiele.Name = "Button_DodajTowar_Wiele"
        Me.Button_DodajTowar_Wiele.Size = New System.Drawing.Size(47, 58)
        Me.Button_DodajTowar_Wiele.TabIndex = 115
        Me.ToolTip2.SetToolTip(Me.Button_DodajTowar_Wiele, "Dodaj wszystkie brakujące towary")
        Me.Button_DodajTowar_Wiele.UseVisualStyleBackColor = True
        '
        'CheckBox_brakwOPT
        '
        Me.CheckBox_brakwOPT.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_brakwOPT.Location = New System.Drawing.Point(628, 418)
        Me.CheckBox_brakwOPT.Name = "CheckBox_brakwOPT"
        Me.CheckBox_brakwOPT.Size = New System.Drawing.Size(70, 58)
        Me.CheckBox_brakwOPT.TabIndex = 114
        Me.CheckBox_brakwOPT.Text = "Pokaż tylko brak w OPT"
        Me.CheckBox_brakwOPT.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBox_brakwOPT.UseVisualStyleBackColor = True
        '
        'Label_Nr_z_pliku
        '
        Me.Label_Nr_z_pliku.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Nr_z_pliku.BackColor = System.Drawing.Color.White
        Me.Label_Nr_z_pliku.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_Nr_z_pliku.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label_Nr_z_pliku.Location = New System.Drawing.Point(114, 204)
        Me.Label_Nr_z_pliku.Name = "Label_Nr_z_pliku"
        Me.Label_Nr_z_pliku.Size = New System.Drawing.Size(267, 22)
        Me.Label_Nr_z_pliku.TabIndex = 113
        Me.Label_Nr_z_pliku.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(11, 209)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(97, 13)
        Me.Label11.TabIndex = 112
        Me.Label11.Text = "Numer dokumentu:"
        '
        'Label_Brutto
        '
        Me.Label_Brutto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Brutto.BackColor = System.Drawing.Color.White
        Me.Label_Brutto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_Brutto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label_Brutto.Location = New System.Drawing.Point(624, 173)
        Me.Label_Brutto.Name = "Label_Brutto"
        Me.Label_Brutto.Size = New System.Drawing.Size(74, 22)
        Me.Label_Brutto.TabIndex = 111
        Me.Label_Brutto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label_VAT
        '
        Me.Label_VAT.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_VAT.BackColor = System.Drawing.Color.White
        Me.Label_VAT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_VAT.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label_VAT.Location = New System.Drawing.Point(624, 148)
        Me.Label_VAT.Name = "Label_VAT"
        Me.Label_VAT.Size = New System.Drawing.Size(74, 22)
        Me.Label_VAT.TabIndex = 110
        Me.Label_VAT.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label_Netto
        '
        Me.Label_Netto.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Netto.BackColor = System.Drawing.Color.White
        Me.Label_Netto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_Netto.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label_Netto.Location = New System.Drawing.Point(624, 124)
        Me.Label_Netto.Name = "Label_Netto"
        Me.Label_Netto.Size = New System.Drawing.Size(74, 22)
        Me.Label_Netto.TabIndex = 109
        Me.Label_Netto.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(580, 178)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(38, 13)
        Me.Label9.TabIndex = 108
        Me.Label9.Text = "Brutto:"
        '
        'Label8
        '
        Me.Label8.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(587, 153)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(31, 13)
        Me.Label8.TabIndex = 107
        Me.Label8.Text = "VAT:"
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(582, 129)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(36, 13)
        Me.Label7.TabIndex = 106
        Me.Label7.Text = "Netto:"
        '
        'Button_MapowanieUsun
        '
        Me.Button_MapowanieUsun.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_MapowanieUsun.BackgroundImage = CType(resources.GetObject("Button_MapowanieUsun.BackgroundImage"), System.Drawing.Image)
        Me.Button_MapowanieUsun.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_MapowanieUsun.Enabled = False
        Me.Button_MapowanieUsun.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_MapowanieUsun.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_MapowanieUsun.Image = CType(resources.GetObject("Button_MapowanieUsun.Image"), System.Drawing.Image)
        Me.Button_MapowanieUsun.Location = New System.Drawing.Point(336, 418)
        Me.Button_MapowanieUsun.Name = "Button_MapowanieUsun"
        Me.Button_MapowanieUsun.Size = New System.Drawing.Size(104, 58)
        Me.Button_MapowanieUsun.TabIndex = 105
        Me.Button_MapowanieUsun.Text = "Usuń mapowanie"
        Me.Button_MapowanieUsun.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_MapowanieUsun.UseVisualStyleBackColor = True
        '
        'Button_Edytuj
        '
        Me.Button_Edytuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Edytuj.BackgroundImage = CType(resources.GetObject("Button_Edytuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Edytuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Edytuj.Enabled = False
        Me.Button_Edytuj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Edytuj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Edytuj.Image = CType(resources.GetObject("Button_Edytuj.Image"), System.Drawing.Image)
        Me.Button_Edytuj.Location = New System.Drawing.Point(446, 418)
        Me.Button_Edytuj.Name = "Button_Edytuj"
        Me.Button_Edytuj.Size = New System.Drawing.Size(47, 58)
        Me.Button_Edytuj.TabIndex = 104
        Me.Button_Edytuj.UseVisualStyleBackColor = True
        '
        'Button_DodajTowar
        '
        Me.Button_DodajTowar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_DodajTowar.BackgroundImage = CType(resources.GetObject("Button_DodajTowar.BackgroundImage"), System.Drawing.Image)
        Me.Button_DodajTowar.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_DodajTowar.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_DodajTowar.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_DodajTowar.Image = CType(resources.GetObject("Button_DodajTowar.Image"), System.Drawing.Image)
        Me.Button_DodajTowar.Location = New System.Drawing.Point(499, 418)
        Me.Button_DodajTowar.Name = "Button_DodajTowar"
        Me.Button_DodajTowar.Size = New System.Drawing.Size(47, 58)
        Me.Button_DodajTowar.TabIndex = 103
        Me.Button_DodajTowar.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label6.BackColor = System.Drawing.Color.White
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label6.Location = New System.Drawing.Point(114, 173)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(445, 22)
        Me.Label6.TabIndex = 102
        Me.Label6.Text = "Brak kontrahenta w Optimie, użyję: !NIEOKREŚLONY!"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_KNT_z_pliku
        '
        Me.Label_KNT_z_pliku.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_KNT_z_pliku.BackColor = System.Drawing.Color.White
        Me.Label_KNT_z_pliku.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label_KNT_z_pliku.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label_KNT_z_pliku.Location = New System.Drawing.Point(114, 124)
        Me.Label_KNT_z_pliku.Name = "Label_KNT_z_pliku"
        Me.Label_KNT_z_pliku.Size = New System.Drawing.Size(445, 39)
        Me.Label_KNT_z_pliku.TabIndex = 101
        Me.Label_KNT_z_pliku.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(8, 178)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 13)
        Me.Label4.TabIndex = 100
        Me.Label4.Text = "Status kontrahenta:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(8, 129)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(91, 26)
        Me.Label3.TabIndex = 99
        Me.Label3.Text = "Kontrahent" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "odczytany z pliku:"
        '
        'DGV_Towary
        '
        Me.DGV_Towary.AllowUserToAddRows = False
        Me.DGV_Towary.AllowUserToDeleteRows = False
        Me.DGV_Towary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_Towary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Towary.Location = New System.Drawing.Point(6, 36)
        Me.DGV_Towary.Name = "DGV_Towary"
        Me.DGV_Towary.ReadOnly = True
        Me.DGV_Towary.RowHeadersVisible = False
        Me.DGV_Towary.RowTemplate.Height = 16
        Me.DGV_Towary.Size = New System.Drawing.Size(491, 319)
        Me.DGV_Towary.TabIndex = 123
        '
        'Button_Odswiez
        '
        Me.Button_Odswiez.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Odswiez.BackgroundImage = CType(resources.GetObject("Button_Odswiez.BackgroundImage"), System.Drawing.Image)
        Me.Button_Odswiez.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Odswiez.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Odswiez.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Odswiez.Image = CType(resources.GetObject("Button_Odswiez.Image"), System.Drawing.Image)
        Me.Button_Odswiez.Location = New System.Drawing.Point(6, 361)
        Me.Button_Odswiez.Name = "Button_Odswiez"
        Me.Button_Odswiez.Size = New System.Drawing.Size(35, 22)
        Me.Button_Odswiez.TabIndex = 117
        Me.Button_Odswiez.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Panel_Dokumenty_Dodatkowe, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Panel2, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(6, 389)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(491, 87)
        Me.TableLayoutPanel1.TabIndex = 106
        '
        'Panel_Dokumenty_Dodatkowe
        '
        Me.Panel_Dokumenty_Dodatkowe.Controls.Add(Me.ComboBox_GenerujDokument)
        Me.Panel_Dokumenty_Dodatkowe.Controls.Add(Me.Button_ZapiszDokumeny)
        Me.Panel_Dokumenty_Dodatkowe.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_Dokumenty_Dodatkowe.Location = New System.Drawing.Point(248, 3)
        Me.Panel_Dokumenty_Dodatkowe.Name = "Panel_Dokumenty_Dodatkowe"
        Me.Panel_Dokumenty_Dodatkowe.Size = New System.Drawing.Size(240, 81)
        Me.Panel_Dokumenty_Dodatkowe.TabIndex = 79
        '
        'ComboBox_GenerujDokument
        '
        Me.ComboBox_GenerujDokument.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_GenerujDokument.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_GenerujDokument.FormattingEnabled = True
        Me.ComboBox_GenerujDokument.Location = New System.Drawing.Point(0, 3)
        Me.ComboBox_GenerujDokument.Name = "ComboBox_GenerujDokument"
        Me.ComboBox_GenerujDokument.Size = New System.Drawing.Size(237, 21)
        Me.ComboBox_GenerujDokument.TabIndex = 114
        '
        'Button_ZapiszDokumeny
        '
        Me.Button_ZapiszDokumeny.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_ZapiszDokumeny.BackgroundImage = CType(resources.GetObject("Button_ZapiszDokumeny.BackgroundImage"), System.Drawing.Image)
        Me.Button_ZapiszDokumeny.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_ZapiszDokumeny.Enabled = False
        Me.Button_ZapiszDokumeny.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_ZapiszDokumeny.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_ZapiszDokumeny.Image = My.Resources.Resources.DOKUMENT_do
        Me.Button_ZapiszDokumeny.Location = New System.Drawing.Point(0, 29)
        Me.Button_ZapiszDokumeny.Name = "Button_ZapiszDokumeny"
        Me.Button_ZapiszDokumeny.Size = New System.Drawing.Size(237, 52)
        Me.Button_ZapiszDokumeny.TabIndex = 105
        Me.Button_ZapiszDokumeny.Text = "Generuj TYLKO dokument dodatkowy"
        Me.Button_ZapiszDokumeny.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_ZapiszDokumeny.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_ZapiszDokumeny.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Button_Porownaj_z_ZD)
        Me.Panel2.Controls.Add(Me.Button_Zapisz)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(245, 87)
        Me.Panel2.TabIndex = 80
        '
        'Button_Porownaj_z_ZD
        '
        Me.Button_Porownaj_z_ZD.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Porownaj_z_ZD.BackgroundImage = CType(resources.GetObject("Button_Porownaj_z_ZD.BackgroundImage"), System.Drawing.Image)
        Me.Button_Porownaj_z_ZD.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Porownaj_z_ZD.Enabled = False
        Me.Button_Porownaj_z_ZD.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Porownaj_z_ZD.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Porownaj_z_ZD.Image = CType(resources.GetObject("Button_Porownaj_z_ZD.Image"), System.Drawing.Image)
        Me.Button_Porownaj_z_ZD.Location = New System.Drawing.Point(3, 6)
        Me.Button_Porownaj_z_ZD.Name = "Button_Porownaj_z_ZD"
        Me.Button_Porownaj_z_ZD.Size = New System.Drawing.Size(66, 78)
        Me.Button_Porownaj_z_ZD.TabIndex = 79
        Me.Button_Porownaj_z_ZD.Text = "porównaj z ZD"
        Me.Button_Porownaj_z_ZD.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
        Me.ToolTip2.SetToolTip(Me.Button_Porownaj_z_ZD, "Tylko porównywarka importowanego " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "dokumentu do dostępnych ZD")
        Me.Button_Porownaj_z_ZD.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(208, 7)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(147, 23)
        Me.Button1.TabIndex = 116
        Me.Button1.Text = "Testowa lista towarów"
        Me.Button1.UseVisualStyleBackColor = True
        Me.Button1.Visible = False
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn1.DataPropertyName = "Kod"
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn1.DefaultCellStyle = DataGridViewCellStyle11
        Me.DataGridViewTextBoxColumn1.HeaderText = "Kod towaru / EAN / Nr Kat"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.DataGridViewTextBoxColumn2.DataPropertyName = "Nazwa"
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn2.DefaultCellStyle = DataGridViewCellStyle12
        Me.DataGridViewTextBoxColumn2.HeaderText = "Nazwa towaru"
        Me.DataGridViewTextBoxColumn2.MinimumWidth = 50
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn3
        '
        Me.DataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle13
        Me.DataGridViewTextBoxColumn3.HeaderText = "Ilość / Cena"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn4.DefaultCellStyle = DataGridViewCellStyle14
        Me.DataGridViewTextBoxColumn4.HeaderText = "JM / przelicznik"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn5
        '
        Me.DataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        DataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn5.DefaultCellStyle = DataGridViewCellStyle15
        Me.DataGridViewTextBoxColumn5.HeaderText = "Stawka VAT"
        Me.DataGridViewTextBoxColumn5.Name = "DataGridViewTextBoxColumn5"
        Me.DataGridViewTextBoxColumn5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn6
        '
        Me.DataGridViewTextBoxColumn6.HeaderText = "FormatCalkowity"
        Me.DataGridViewTextBoxColumn6.Name = "DataGridViewTextBoxColumn6"
        Me.DataGridViewTextBoxColumn6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn6.Visible = False
        Me.DataGridViewTextBoxColumn6.Width = 90
        '
        'DataGridViewTextBoxColumn7
        '
        Me.DataGridViewTextBoxColumn7.HeaderText = "DGV_Pozycje_KodUDostawcy"
        Me.DataGridViewTextBoxColumn7.Name = "DataGridViewTextBoxColumn7"
        Me.DataGridViewTextBoxColumn7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn7.Visible = False
        Me.DataGridViewTextBoxColumn7.Width = 159
        '
        'DataGridViewTextBoxColumn8
        '
        Me.DataGridViewTextBoxColumn8.HeaderText = "DGV_Pozycje_MPP"
        Me.DataGridViewTextBoxColumn8.Name = "DataGridViewTextBoxColumn8"
        Me.DataGridViewTextBoxColumn8.Visible = False
        Me.DataGridViewTextBoxColumn8.Width = 127
        '
        'DataGridViewTextBoxColumn9
        '
        Me.DataGridViewTextBoxColumn9.HeaderText = "GTU"
        Me.DataGridViewTextBoxColumn9.Name = "DataGridViewTextBoxColumn9"
        Me.DataGridViewTextBoxColumn9.Width = 55
        '
        'DataGridViewTextBoxColumn10
        '
        Me.DataGridViewTextBoxColumn10.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None
        DataGridViewCellStyle16.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn10.DefaultCellStyle = DataGridViewCellStyle16
        Me.DataGridViewTextBoxColumn10.HeaderText = "Grupa"
        Me.DataGridViewTextBoxColumn10.Name = "DataGridViewTextBoxColumn10"
        Me.DataGridViewTextBoxColumn10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn10.Width = 80
        '
        'DataGridViewTextBoxColumn11
        '
        Me.DataGridViewTextBoxColumn11.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn11.DataPropertyName = "Status"
        DataGridViewCellStyle17.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.DataGridViewTextBoxColumn11.DefaultCellStyle = DataGridViewCellStyle17
        Me.DataGridViewTextBoxColumn11.HeaderText = "Status"
        Me.DataGridViewTextBoxColumn11.Name = "DataGridViewTextBoxColumn11"
        Me.DataGridViewTextBoxColumn11.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'DataGridViewTextBoxColumn12
        '
        Me.DataGridViewTextBoxColumn12.HeaderText = "ID"
        Me.DataGridViewTextBoxColumn12.Name = "DataGridViewTextBoxColumn12"
        Me.DataGridViewTextBoxColumn12.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn12.Visible = False
        Me.DataGridViewTextBoxColumn12.Width = 24
        '
        'DataGridViewTextBoxColumn13
        '
        Me.DataGridViewTextBoxColumn13.HeaderText = "Mapowanie"
        Me.DataGridViewTextBoxColumn13.Name = "DataGridViewTextBoxColumn13"
        Me.DataGridViewTextBoxColumn13.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.DataGridViewTextBoxColumn13.Visible = False
        Me.DataGridViewTextBoxColumn13.Width = 68
        '
        'DataGridViewTextBoxColumn14
        '
        Me.DataGridViewTextBoxColumn14.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn14.DataPropertyName = "Twr_Kod_EAN"
        DataGridViewCellStyle18.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle18.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn14.DefaultCellStyle = DataGridViewCellStyle18
        Me.DataGridViewTextBoxColumn14.HeaderText = "Kod towaru / EAN / Nr Kat"
        Me.DataGridViewTextBoxColumn14.Name = "DataGridViewTextBoxColumn14"
        '
        'DataGridViewTextBoxColumn15
        '
        Me.DataGridViewTextBoxColumn15.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn15.DataPropertyName = "Twr_Nazwa"
        DataGridViewCellStyle19.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle19.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn15.DefaultCellStyle = DataGridViewCellStyle19
        Me.DataGridViewTextBoxColumn15.HeaderText = "Nazwa towaru"
        Me.DataGridViewTextBoxColumn15.Name = "DataGridViewTextBoxColumn15"
        '
        'DataGridViewTextBoxColumn16
        '
        Me.DataGridViewTextBoxColumn16.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.DataGridViewTextBoxColumn16.DataPropertyName = "Twr_KodDostawcy"
        DataGridViewCellStyle20.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn16.DefaultCellStyle = DataGridViewCellStyle20
        Me.DataGridViewTextBoxColumn16.HeaderText = "Kod Dostawcy"
        Me.DataGridViewTextBoxColumn16.Name = "DataGridViewTextBoxColumn16"
        '
        'DataGridViewTextBoxColumn17
        '
        Me.DataGridViewTextBoxColumn17.DataPropertyName = "EANY"
        DataGridViewCellStyle21.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridViewTextBoxColumn17.DefaultCellStyle = DataGridViewCellStyle21
        Me.DataGridViewTextBoxColumn17.HeaderText = "EAN-y dodatkowe"
        Me.DataGridViewTextBoxColumn17.Name = "DataGridViewTextBoxColumn17"
        Me.DataGridViewTextBoxColumn17.Width = 108
        '
        'DataGridViewTextBoxColumn18
        '
        Me.DataGridViewTextBoxColumn18.DataPropertyName = "Twr_TwrID"
        Me.DataGridViewTextBoxColumn18.HeaderText = "TWR_ID"
        Me.DataGridViewTextBoxColumn18.Name = "DataGridViewTextBoxColumn18"
        Me.DataGridViewTextBoxColumn18.Visible = False
        Me.DataGridViewTextBoxColumn18.Width = 75
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1236, 546)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Import PZ z XML"
        Me.Controls.SetChildIndex(Me.SplitContainer1, 0)
        CType(Me.DGV_Pozycje, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.DGV_Towary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.Panel_Dokumenty_Dodatkowe.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
