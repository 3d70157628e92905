<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form31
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form31))
        Me.Button_Zamknij = New System.Windows.Forms.Button()
        Me.TreeView_Grupy = New System.Windows.Forms.TreeView()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.ComboBox_JM = New System.Windows.Forms.ComboBox()
        Me.ComboBox_StawkaVAT = New System.Windows.Forms.ComboBox()
        Me.ComboBox_KNT = New System.Windows.Forms.ComboBox()
        Me.ComboBox_GTU = New System.Windows.Forms.ComboBox()
        Me.Button_Odswiez = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button_Towary_FiltrujKasuj = New System.Windows.Forms.Button()
        Me.Button_Towary_Filtruj = New System.Windows.Forms.Button()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.DGV_Towary = New System.Windows.Forms.DataGridView()
        Me.JK_CheckBox14 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.JK_CheckBox13 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox12 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox11 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox10 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox9 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox8 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox7 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox6 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox5 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox4 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox3 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox2 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.JK_CheckBox1 = New JK_Bibliotekax_4.JK_CheckBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.CheckBox_EditOnGrid = New System.Windows.Forms.CheckBox()
        CType(Me.DGV_Towary, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(1706, 26)
        '
        'Button_Zamknij
        '
        Me.Button_Zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zamknij.BackgroundImage = CType(resources.GetObject("Button_Zamknij.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zamknij.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zamknij.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zamknij.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zamknij.Image = CType(resources.GetObject("Button_Zamknij.Image"), System.Drawing.Image)
        Me.Button_Zamknij.Location = New System.Drawing.Point(1183, 614)
        Me.Button_Zamknij.Name = "Button_Zamknij"
        Me.Button_Zamknij.Size = New System.Drawing.Size(98, 42)
        Me.Button_Zamknij.TabIndex = 20
        Me.Button_Zamknij.Text = "Zamknij"
        Me.Button_Zamknij.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zamknij.UseVisualStyleBackColor = True
        '
        'TreeView_Grupy
        '
        Me.TreeView_Grupy.BackColor = System.Drawing.Color.White
        Me.TreeView_Grupy.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TreeView_Grupy.Enabled = False
        Me.TreeView_Grupy.HideSelection = False
        Me.TreeView_Grupy.Location = New System.Drawing.Point(43, 534)
        Me.TreeView_Grupy.Name = "TreeView_Grupy"
        Me.TreeView_Grupy.Size = New System.Drawing.Size(291, 301)
        Me.TreeView_Grupy.TabIndex = 111
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zapisz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(1021, 614)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(156, 42)
        Me.Button_Zapisz.TabIndex = 113
        Me.Button_Zapisz.Text = "Generuj towary"
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'ComboBox_JM
        '
        Me.ComboBox_JM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_JM.Enabled = False
        Me.ComboBox_JM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_JM.FormattingEnabled = True
        Me.ComboBox_JM.Location = New System.Drawing.Point(43, 333)
        Me.ComboBox_JM.Name = "ComboBox_JM"
        Me.ComboBox_JM.Size = New System.Drawing.Size(291, 21)
        Me.ComboBox_JM.TabIndex = 117
        '
        'ComboBox_StawkaVAT
        '
        Me.ComboBox_StawkaVAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_StawkaVAT.Enabled = False
        Me.ComboBox_StawkaVAT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_StawkaVAT.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.ComboBox_StawkaVAT.FormattingEnabled = True
        Me.ComboBox_StawkaVAT.Location = New System.Drawing.Point(43, 273)
        Me.ComboBox_StawkaVAT.Name = "ComboBox_StawkaVAT"
        Me.ComboBox_StawkaVAT.Size = New System.Drawing.Size(123, 24)
        Me.ComboBox_StawkaVAT.TabIndex = 127
        '
        'ComboBox_KNT
        '
        Me.ComboBox_KNT.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBox_KNT.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox_KNT.Enabled = False
        Me.ComboBox_KNT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_KNT.FormattingEnabled = True
        Me.ComboBox_KNT.Location = New System.Drawing.Point(43, 477)
        Me.ComboBox_KNT.MaxDropDownItems = 25
        Me.ComboBox_KNT.Name = "ComboBox_KNT"
        Me.ComboBox_KNT.Size = New System.Drawing.Size(291, 21)
        Me.ComboBox_KNT.TabIndex = 129
        '
        'ComboBox_GTU
        '
        Me.ComboBox_GTU.AutoCompleteCustomSource.AddRange(New String() {"", "GTU_01", "GTU_02", "GTU_03", "GTU_04", "GTU_05", "GTU_06", "GTU_07", "GTU_08", "GTU_09", "GTU_10", "GTU_11", "GTU_12", "GTU_13", "SW", "EE", "TP", "TT_WNT", "TT_D", "MR_T", "MR_UZ", "I_42", "I_63 ", "B_SPV", "B_SPV_DOSTAWA", "B_MPV_PROWIZJA", "MPP", "IMP", "ZakupVAT_Marza"})
        Me.ComboBox_GTU.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBox_GTU.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox_GTU.Enabled = False
        Me.ComboBox_GTU.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_GTU.FormattingEnabled = True
        Me.ComboBox_GTU.Items.AddRange(New Object() {"", "GTU_01", "GTU_02", "GTU_03", "GTU_04", "GTU_05", "GTU_06", "GTU_07", "GTU_08", "GTU_09", "GTU_10", "GTU_11", "GTU_12", "GTU_13", "SW", "EE", "TP", "TT_WNT", "TT_D", "MR_T", "MR_UZ", "I_42", "I_63 ", "B_SPV", "B_SPV_DOSTAWA", "B_MPV_PROWIZJA", "MPP", "IMP", "ZakupVAT_Marza"})
        Me.ComboBox_GTU.Location = New System.Drawing.Point(43, 420)
        Me.ComboBox_GTU.MaxDropDownItems = 25
        Me.ComboBox_GTU.Name = "ComboBox_GTU"
        Me.ComboBox_GTU.Size = New System.Drawing.Size(291, 21)
        Me.ComboBox_GTU.TabIndex = 132
        '
        'Button_Odswiez
        '
        Me.Button_Odswiez.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button_Odswiez.BackgroundImage = CType(resources.GetObject("Button_Odswiez.BackgroundImage"), System.Drawing.Image)
        Me.Button_Odswiez.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Odswiez.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Odswiez.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Odswiez.Image = CType(resources.GetObject("Button_Odswiez.Image"), System.Drawing.Image)
        Me.Button_Odswiez.Location = New System.Drawing.Point(12, 586)
        Me.Button_Odswiez.Name = "Button_Odswiez"
        Me.Button_Odswiez.Size = New System.Drawing.Size(35, 22)
        Me.Button_Odswiez.TabIndex = 128
        Me.Button_Odswiez.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(9, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(292, 13)
        Me.Label1.TabIndex = 124
        Me.Label1.Text = "Lista towarów odczytanych z pliku, których nie ma w Optimie"
        '
        'Button_Towary_FiltrujKasuj
        '
        Me.Button_Towary_FiltrujKasuj.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Towary_FiltrujKasuj.BackgroundImage = CType(resources.GetObject("Button_Towary_FiltrujKasuj.BackgroundImage"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Towary_FiltrujKasuj.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Towary_FiltrujKasuj.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Towary_FiltrujKasuj.Image = CType(resources.GetObject("Button_Towary_FiltrujKasuj.Image"), System.Drawing.Image)
        Me.Button_Towary_FiltrujKasuj.Location = New System.Drawing.Point(882, 586)
        Me.Button_Towary_FiltrujKasuj.Name = "Button_Towary_FiltrujKasuj"
        Me.Button_Towary_FiltrujKasuj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_FiltrujKasuj.TabIndex = 127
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
        Me.Button_Towary_Filtruj.Location = New System.Drawing.Point(841, 586)
        Me.Button_Towary_Filtruj.Name = "Button_Towary_Filtruj"
        Me.Button_Towary_Filtruj.Size = New System.Drawing.Size(35, 22)
        Me.Button_Towary_Filtruj.TabIndex = 126
        Me.Button_Towary_Filtruj.UseVisualStyleBackColor = True
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Location = New System.Drawing.Point(53, 588)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(782, 20)
        Me.TextBox2.TabIndex = 125
        '
        'DGV_Towary
        '
        Me.DGV_Towary.AllowUserToAddRows = False
        Me.DGV_Towary.AllowUserToDeleteRows = False
        Me.DGV_Towary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_Towary.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV_Towary.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.DGV_Towary.Location = New System.Drawing.Point(12, 45)
        Me.DGV_Towary.Name = "DGV_Towary"
        Me.DGV_Towary.RowHeadersVisible = False
        Me.DGV_Towary.RowTemplate.Height = 16
        Me.DGV_Towary.Size = New System.Drawing.Size(905, 535)
        Me.DGV_Towary.TabIndex = 129
        '
        'JK_CheckBox14
        '
        Me.JK_CheckBox14.AutoSize = True
        Me.JK_CheckBox14.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox14.Checked = False
        Me.JK_CheckBox14.EditMode = False
        Me.JK_CheckBox14.Label_Text = "Przelicz cenę przez jednostkę"
        Me.JK_CheckBox14.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox14.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox14.Location = New System.Drawing.Point(15, 360)
        Me.JK_CheckBox14.Name = "JK_CheckBox14"
        Me.JK_CheckBox14.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox14.TabIndex = 157
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(920, 29)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 13)
        Me.Label3.TabIndex = 143
        Me.Label3.Text = "Działania na liście towarów"
        '
        'JK_CheckBox13
        '
        Me.JK_CheckBox13.AutoSize = True
        Me.JK_CheckBox13.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox13.Checked = False
        Me.JK_CheckBox13.EditMode = False
        Me.JK_CheckBox13.Label_Text = "Kopiuj kod towaru do kodu u dostawcy"
        Me.JK_CheckBox13.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox13.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox13.Location = New System.Drawing.Point(15, 3)
        Me.JK_CheckBox13.Name = "JK_CheckBox13"
        Me.JK_CheckBox13.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox13.TabIndex = 156
        '
        'JK_CheckBox12
        '
        Me.JK_CheckBox12.AutoSize = True
        Me.JK_CheckBox12.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox12.Checked = False
        Me.JK_CheckBox12.EditMode = False
        Me.JK_CheckBox12.Label_Text = "Ustaw jednostkę miary"
        Me.JK_CheckBox12.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox12.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox12.Location = New System.Drawing.Point(15, 303)
        Me.JK_CheckBox12.Name = "JK_CheckBox12"
        Me.JK_CheckBox12.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox12.TabIndex = 155
        '
        'JK_CheckBox11
        '
        Me.JK_CheckBox11.AutoSize = True
        Me.JK_CheckBox11.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox11.Checked = False
        Me.JK_CheckBox11.EditMode = False
        Me.JK_CheckBox11.Label_Text = "Ustaw stawkę VAT"
        Me.JK_CheckBox11.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox11.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox11.Location = New System.Drawing.Point(15, 243)
        Me.JK_CheckBox11.Name = "JK_CheckBox11"
        Me.JK_CheckBox11.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox11.TabIndex = 154
        '
        'JK_CheckBox10
        '
        Me.JK_CheckBox10.AutoSize = True
        Me.JK_CheckBox10.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox10.Checked = False
        Me.JK_CheckBox10.EditMode = False
        Me.JK_CheckBox10.Label_Text = "Ustaw grupę towarową"
        Me.JK_CheckBox10.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox10.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox10.Location = New System.Drawing.Point(15, 504)
        Me.JK_CheckBox10.Name = "JK_CheckBox10"
        Me.JK_CheckBox10.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox10.TabIndex = 153
        '
        'JK_CheckBox9
        '
        Me.JK_CheckBox9.AutoSize = True
        Me.JK_CheckBox9.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox9.Checked = False
        Me.JK_CheckBox9.EditMode = False
        Me.JK_CheckBox9.Label_Text = "Ustaw GTU"
        Me.JK_CheckBox9.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox9.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox9.Location = New System.Drawing.Point(15, 390)
        Me.JK_CheckBox9.Name = "JK_CheckBox9"
        Me.JK_CheckBox9.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox9.TabIndex = 152
        '
        'JK_CheckBox8
        '
        Me.JK_CheckBox8.AutoSize = True
        Me.JK_CheckBox8.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox8.Checked = False
        Me.JK_CheckBox8.EditMode = False
        Me.JK_CheckBox8.Label_Text = "Ustaw dostawcę"
        Me.JK_CheckBox8.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox8.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox8.Location = New System.Drawing.Point(15, 447)
        Me.JK_CheckBox8.Name = "JK_CheckBox8"
        Me.JK_CheckBox8.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox8.TabIndex = 151
        '
        'JK_CheckBox7
        '
        Me.JK_CheckBox7.AutoSize = True
        Me.JK_CheckBox7.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox7.Checked = False
        Me.JK_CheckBox7.EditMode = False
        Me.JK_CheckBox7.Label_Text = "Ustaw MPP - metoda podzielonej płatności"
        Me.JK_CheckBox7.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox7.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox7.Location = New System.Drawing.Point(15, 213)
        Me.JK_CheckBox7.Name = "JK_CheckBox7"
        Me.JK_CheckBox7.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox7.TabIndex = 150
        '
        'JK_CheckBox6
        '
        Me.JK_CheckBox6.AutoSize = True
        Me.JK_CheckBox6.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox6.Checked = False
        Me.JK_CheckBox6.EditMode = False
        Me.JK_CheckBox6.Label_Text = "Ustaw format całkowity"
        Me.JK_CheckBox6.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox6.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox6.Location = New System.Drawing.Point(15, 183)
        Me.JK_CheckBox6.Name = "JK_CheckBox6"
        Me.JK_CheckBox6.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox6.TabIndex = 149
        '
        'JK_CheckBox5
        '
        Me.JK_CheckBox5.AutoSize = True
        Me.JK_CheckBox5.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox5.Checked = False
        Me.JK_CheckBox5.EditMode = False
        Me.JK_CheckBox5.Label_Text = "Generuj EAN"
        Me.JK_CheckBox5.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox5.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox5.Location = New System.Drawing.Point(15, 63)
        Me.JK_CheckBox5.Name = "JK_CheckBox5"
        Me.JK_CheckBox5.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox5.TabIndex = 148
        '
        'JK_CheckBox4
        '
        Me.JK_CheckBox4.AutoSize = True
        Me.JK_CheckBox4.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox4.Checked = False
        Me.JK_CheckBox4.EditMode = False
        Me.JK_CheckBox4.Label_Text = "Kopiuj EAN do nr.katalogowego"
        Me.JK_CheckBox4.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox4.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox4.Location = New System.Drawing.Point(15, 153)
        Me.JK_CheckBox4.Name = "JK_CheckBox4"
        Me.JK_CheckBox4.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox4.TabIndex = 147
        '
        'JK_CheckBox3
        '
        Me.JK_CheckBox3.AutoSize = True
        Me.JK_CheckBox3.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox3.Checked = False
        Me.JK_CheckBox3.EditMode = False
        Me.JK_CheckBox3.Label_Text = "Kopiuj EAN do kodu u dostawcy"
        Me.JK_CheckBox3.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox3.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox3.Location = New System.Drawing.Point(15, 123)
        Me.JK_CheckBox3.Name = "JK_CheckBox3"
        Me.JK_CheckBox3.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox3.TabIndex = 146
        '
        'JK_CheckBox2
        '
        Me.JK_CheckBox2.AutoSize = True
        Me.JK_CheckBox2.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox2.Checked = False
        Me.JK_CheckBox2.EditMode = False
        Me.JK_CheckBox2.Label_Text = "Kopiuj EAN do kodu towaru"
        Me.JK_CheckBox2.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox2.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox2.Location = New System.Drawing.Point(15, 93)
        Me.JK_CheckBox2.Name = "JK_CheckBox2"
        Me.JK_CheckBox2.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox2.TabIndex = 145
        '
        'JK_CheckBox1
        '
        Me.JK_CheckBox1.AutoSize = True
        Me.JK_CheckBox1.BackColor = System.Drawing.Color.Transparent
        Me.JK_CheckBox1.Checked = False
        Me.JK_CheckBox1.EditMode = False
        Me.JK_CheckBox1.Label_Text = "Kopiuj kod towaru do nr.katalogowego"
        Me.JK_CheckBox1.Label_Text_Align = System.Drawing.ContentAlignment.MiddleLeft
        Me.JK_CheckBox1.Label_Text_DataPropertyName = Nothing
        Me.JK_CheckBox1.Location = New System.Drawing.Point(15, 33)
        Me.JK_CheckBox1.Name = "JK_CheckBox1"
        Me.JK_CheckBox1.Size = New System.Drawing.Size(319, 24)
        Me.JK_CheckBox1.TabIndex = 144
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.AutoScroll = True
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.JK_CheckBox14)
        Me.Panel1.Controls.Add(Me.ComboBox_StawkaVAT)
        Me.Panel1.Controls.Add(Me.JK_CheckBox13)
        Me.Panel1.Controls.Add(Me.ComboBox_KNT)
        Me.Panel1.Controls.Add(Me.JK_CheckBox12)
        Me.Panel1.Controls.Add(Me.ComboBox_GTU)
        Me.Panel1.Controls.Add(Me.JK_CheckBox11)
        Me.Panel1.Controls.Add(Me.ComboBox_JM)
        Me.Panel1.Controls.Add(Me.JK_CheckBox10)
        Me.Panel1.Controls.Add(Me.TreeView_Grupy)
        Me.Panel1.Controls.Add(Me.JK_CheckBox9)
        Me.Panel1.Controls.Add(Me.JK_CheckBox1)
        Me.Panel1.Controls.Add(Me.JK_CheckBox8)
        Me.Panel1.Controls.Add(Me.JK_CheckBox2)
        Me.Panel1.Controls.Add(Me.JK_CheckBox7)
        Me.Panel1.Controls.Add(Me.JK_CheckBox3)
        Me.Panel1.Controls.Add(Me.JK_CheckBox6)
        Me.Panel1.Controls.Add(Me.JK_CheckBox4)
        Me.Panel1.Controls.Add(Me.JK_CheckBox5)
        Me.Panel1.Location = New System.Drawing.Point(923, 45)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(358, 563)
        Me.Panel1.TabIndex = 142
        '
        'CheckBox_EditOnGrid
        '
        Me.CheckBox_EditOnGrid.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_EditOnGrid.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox_EditOnGrid.AutoSize = True
        Me.CheckBox_EditOnGrid.BackgroundImage = CType(resources.GetObject("CheckBox_EditOnGrid.BackgroundImage"), System.Drawing.Image)
        Me.CheckBox_EditOnGrid.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox_EditOnGrid.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox_EditOnGrid.Location = New System.Drawing.Point(12, 624)
        Me.CheckBox_EditOnGrid.Name = "CheckBox_EditOnGrid"
        Me.CheckBox_EditOnGrid.Size = New System.Drawing.Size(90, 23)
        Me.CheckBox_EditOnGrid.TabIndex = 144
        Me.CheckBox_EditOnGrid.Text = "Edycja na liście"
        Me.CheckBox_EditOnGrid.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.CheckBox_EditOnGrid.UseVisualStyleBackColor = True
        '
        'Form31
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1293, 668)
        Me.Controls.Add(Me.CheckBox_EditOnGrid)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Button_Odswiez)
        Me.Controls.Add(Me.DGV_Towary)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Button_Towary_FiltrujKasuj)
        Me.Controls.Add(Me.Button_Towary_Filtruj)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Button_Zamknij)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(788, 574)
        Me.Name = "Form31"
        Me.Text = "Edycja pozycji dokumentu"
        Me.Controls.SetChildIndex(Me.Button_Zamknij, 0)
        Me.Controls.SetChildIndex(Me.TextBox2, 0)
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Button_Towary_Filtruj, 0)
        Me.Controls.SetChildIndex(Me.Button_Towary_FiltrujKasuj, 0)
        Me.Controls.SetChildIndex(Me.Panel1, 0)
        Me.Controls.SetChildIndex(Me.DGV_Towary, 0)
        Me.Controls.SetChildIndex(Me.Button_Odswiez, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.CheckBox_EditOnGrid, 0)
        CType(Me.DGV_Towary, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Button_Zamknij As Button
    Friend WithEvents TreeView_Grupy As TreeView
    Friend WithEvents Button_Zapisz As Button
    Public WithEvents ComboBox_JM As ComboBox
    Public WithEvents ComboBox_StawkaVAT As ComboBox
    Friend WithEvents ComboBox_KNT As ComboBox
    Friend WithEvents ComboBox_GTU As ComboBox
    Friend WithEvents DGV_Towary As DataGridView
    Public WithEvents Button_Odswiez As Button
    Friend WithEvents Label1 As Label
    Public WithEvents Button_Towary_FiltrujKasuj As Button
    Public WithEvents Button_Towary_Filtruj As Button
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents JK_CheckBox14 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents JK_CheckBox13 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox12 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox11 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox10 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox9 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox8 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox7 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox6 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox5 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox4 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox3 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox2 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents JK_CheckBox1 As JK_Bibliotekax_4.JK_CheckBox
    Friend WithEvents Panel1 As Panel
    Friend WithEvents CheckBox_EditOnGrid As CheckBox
End Class
