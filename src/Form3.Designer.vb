<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form3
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox_Nazwa = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox_Kod = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox_EAN = New System.Windows.Forms.TextBox()
        Me.Button_Przenies_EAN_do_Kodu = New System.Windows.Forms.Button()
        Me.Button_GenerujEAN = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox_NrKatalogowy = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox_KodUDostawcy = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.NumericUpDown_Ilosc = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.NumericUpDown_Cena = New System.Windows.Forms.NumericUpDown()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ComboBox_JM = New System.Windows.Forms.ComboBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ComboBox_StawkaVAT = New System.Windows.Forms.ComboBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.ComboBox_GTU = New System.Windows.Forms.ComboBox()
        Me.CheckBox_FormatCalkowity = New System.Windows.Forms.CheckBox()
        Me.CheckBox_MPP = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TreeView_Grupy = New System.Windows.Forms.TreeView()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.Button_Zamknij = New System.Windows.Forms.Button()
        CType(Me.NumericUpDown_Ilosc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown_Cena, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(12, 35)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Nazwa towaru"
        '
        'TextBox_Nazwa
        '
        Me.TextBox_Nazwa.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_Nazwa.Location = New System.Drawing.Point(12, 51)
        Me.TextBox_Nazwa.Name = "TextBox_Nazwa"
        Me.TextBox_Nazwa.Size = New System.Drawing.Size(460, 20)
        Me.TextBox_Nazwa.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(12, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Kod towaru"
        '
        'TextBox_Kod
        '
        Me.TextBox_Kod.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_Kod.Location = New System.Drawing.Point(12, 96)
        Me.TextBox_Kod.Name = "TextBox_Kod"
        Me.TextBox_Kod.Size = New System.Drawing.Size(220, 20)
        Me.TextBox_Kod.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(252, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(29, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "EAN"
        '
        'TextBox_EAN
        '
        Me.TextBox_EAN.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_EAN.Location = New System.Drawing.Point(252, 96)
        Me.TextBox_EAN.Name = "TextBox_EAN"
        Me.TextBox_EAN.Size = New System.Drawing.Size(220, 20)
        Me.TextBox_EAN.TabIndex = 5
        '
        'Button_Przenies_EAN_do_Kodu
        '
        Me.Button_Przenies_EAN_do_Kodu.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Przenies_EAN_do_Kodu.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Przenies_EAN_do_Kodu.Location = New System.Drawing.Point(252, 120)
        Me.Button_Przenies_EAN_do_Kodu.Name = "Button_Przenies_EAN_do_Kodu"
        Me.Button_Przenies_EAN_do_Kodu.Size = New System.Drawing.Size(105, 23)
        Me.Button_Przenies_EAN_do_Kodu.TabIndex = 6
        Me.Button_Przenies_EAN_do_Kodu.Text = "EAN do kodu"
        Me.Button_Przenies_EAN_do_Kodu.UseVisualStyleBackColor = True
        '
        'Button_GenerujEAN
        '
        Me.Button_GenerujEAN.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_GenerujEAN.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_GenerujEAN.Location = New System.Drawing.Point(367, 120)
        Me.Button_GenerujEAN.Name = "Button_GenerujEAN"
        Me.Button_GenerujEAN.Size = New System.Drawing.Size(105, 23)
        Me.Button_GenerujEAN.TabIndex = 7
        Me.Button_GenerujEAN.Text = "Generuj EAN"
        Me.Button_GenerujEAN.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(12, 150)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(73, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Nr katalogowy"
        '
        'TextBox_NrKatalogowy
        '
        Me.TextBox_NrKatalogowy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_NrKatalogowy.Location = New System.Drawing.Point(12, 166)
        Me.TextBox_NrKatalogowy.Name = "TextBox_NrKatalogowy"
        Me.TextBox_NrKatalogowy.Size = New System.Drawing.Size(220, 20)
        Me.TextBox_NrKatalogowy.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Location = New System.Drawing.Point(252, 150)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 13)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Kod u dostawcy"
        '
        'TextBox_KodUDostawcy
        '
        Me.TextBox_KodUDostawcy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox_KodUDostawcy.Location = New System.Drawing.Point(252, 166)
        Me.TextBox_KodUDostawcy.Name = "TextBox_KodUDostawcy"
        Me.TextBox_KodUDostawcy.Size = New System.Drawing.Size(220, 20)
        Me.TextBox_KodUDostawcy.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(12, 196)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(29, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Ilość"
        '
        'NumericUpDown_Ilosc
        '
        Me.NumericUpDown_Ilosc.DecimalPlaces = 3
        Me.NumericUpDown_Ilosc.Location = New System.Drawing.Point(12, 212)
        Me.NumericUpDown_Ilosc.Maximum = New Decimal(New Integer() {999999999, 0, 0, 0})
        Me.NumericUpDown_Ilosc.Minimum = New Decimal(New Integer() {999999999, 0, 0, -2147483648})
        Me.NumericUpDown_Ilosc.Name = "NumericUpDown_Ilosc"
        Me.NumericUpDown_Ilosc.Size = New System.Drawing.Size(140, 20)
        Me.NumericUpDown_Ilosc.TabIndex = 13
        Me.NumericUpDown_Ilosc.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(166, 196)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 13)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Cena"
        '
        'NumericUpDown_Cena
        '
        Me.NumericUpDown_Cena.DecimalPlaces = 2
        Me.NumericUpDown_Cena.Location = New System.Drawing.Point(166, 212)
        Me.NumericUpDown_Cena.Maximum = New Decimal(New Integer() {999999999, 0, 0, 0})
        Me.NumericUpDown_Cena.Minimum = New Decimal(New Integer() {999999999, 0, 0, -2147483648})
        Me.NumericUpDown_Cena.Name = "NumericUpDown_Cena"
        Me.NumericUpDown_Cena.Size = New System.Drawing.Size(140, 20)
        Me.NumericUpDown_Cena.TabIndex = 15
        Me.NumericUpDown_Cena.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(320, 196)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(83, 13)
        Me.Label8.TabIndex = 16
        Me.Label8.Text = "Jednostka miary"
        '
        'ComboBox_JM
        '
        Me.ComboBox_JM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_JM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_JM.FormattingEnabled = True
        Me.ComboBox_JM.Location = New System.Drawing.Point(320, 212)
        Me.ComboBox_JM.Name = "ComboBox_JM"
        Me.ComboBox_JM.Size = New System.Drawing.Size(152, 21)
        Me.ComboBox_JM.TabIndex = 17
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(12, 242)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(62, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Stawka VAT"
        '
        'ComboBox_StawkaVAT
        '
        Me.ComboBox_StawkaVAT.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_StawkaVAT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_StawkaVAT.FormattingEnabled = True
        Me.ComboBox_StawkaVAT.Location = New System.Drawing.Point(12, 258)
        Me.ComboBox_StawkaVAT.Name = "ComboBox_StawkaVAT"
        Me.ComboBox_StawkaVAT.Size = New System.Drawing.Size(140, 21)
        Me.ComboBox_StawkaVAT.TabIndex = 19
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Location = New System.Drawing.Point(166, 242)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(30, 13)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "GTU"
        '
        'ComboBox_GTU
        '
        Me.ComboBox_GTU.AutoCompleteCustomSource.AddRange(New String() {"", "GTU_01", "GTU_02", "GTU_03", "GTU_04", "GTU_05", "GTU_06", "GTU_07", "GTU_08", "GTU_09", "GTU_10", "GTU_11", "GTU_12", "GTU_13", "SW", "EE", "TP", "TT_WNT", "TT_D", "MR_T", "MR_UZ", "I_42", "I_63 ", "B_SPV", "B_SPV_DOSTAWA", "B_MPV_PROWIZJA", "MPP", "IMP", "ZakupVAT_Marza"})
        Me.ComboBox_GTU.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.ComboBox_GTU.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.ComboBox_GTU.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_GTU.FormattingEnabled = True
        Me.ComboBox_GTU.Items.AddRange(New Object() {"", "GTU_01", "GTU_02", "GTU_03", "GTU_04", "GTU_05", "GTU_06", "GTU_07", "GTU_08", "GTU_09", "GTU_10", "GTU_11", "GTU_12", "GTU_13", "SW", "EE", "TP", "TT_WNT", "TT_D", "MR_T", "MR_UZ", "I_42", "I_63 ", "B_SPV", "B_SPV_DOSTAWA", "B_MPV_PROWIZJA", "MPP", "IMP", "ZakupVAT_Marza"})
        Me.ComboBox_GTU.Location = New System.Drawing.Point(166, 258)
        Me.ComboBox_GTU.MaxDropDownItems = 25
        Me.ComboBox_GTU.Name = "ComboBox_GTU"
        Me.ComboBox_GTU.Size = New System.Drawing.Size(140, 21)
        Me.ComboBox_GTU.TabIndex = 21
        '
        'CheckBox_FormatCalkowity
        '
        Me.CheckBox_FormatCalkowity.AutoSize = True
        Me.CheckBox_FormatCalkowity.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_FormatCalkowity.Location = New System.Drawing.Point(12, 292)
        Me.CheckBox_FormatCalkowity.Name = "CheckBox_FormatCalkowity"
        Me.CheckBox_FormatCalkowity.Size = New System.Drawing.Size(103, 17)
        Me.CheckBox_FormatCalkowity.TabIndex = 22
        Me.CheckBox_FormatCalkowity.Text = "Format całkowity"
        Me.CheckBox_FormatCalkowity.UseVisualStyleBackColor = False
        '
        'CheckBox_MPP
        '
        Me.CheckBox_MPP.AutoSize = True
        Me.CheckBox_MPP.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_MPP.Location = New System.Drawing.Point(12, 316)
        Me.CheckBox_MPP.Name = "CheckBox_MPP"
        Me.CheckBox_MPP.Size = New System.Drawing.Size(196, 17)
        Me.CheckBox_MPP.TabIndex = 23
        Me.CheckBox_MPP.Text = "MPP - metoda podzielonej płatności"
        Me.CheckBox_MPP.UseVisualStyleBackColor = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Location = New System.Drawing.Point(490, 35)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(83, 13)
        Me.Label11.TabIndex = 24
        Me.Label11.Text = "Grupa towarowa"
        '
        'TreeView_Grupy
        '
        Me.TreeView_Grupy.BackColor = System.Drawing.Color.White
        Me.TreeView_Grupy.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TreeView_Grupy.HideSelection = False
        Me.TreeView_Grupy.Location = New System.Drawing.Point(490, 51)
        Me.TreeView_Grupy.Name = "TreeView_Grupy"
        Me.TreeView_Grupy.Size = New System.Drawing.Size(258, 330)
        Me.TreeView_Grupy.TabIndex = 25
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zapisz.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zapisz.Location = New System.Drawing.Point(560, 395)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(90, 32)
        Me.Button_Zapisz.TabIndex = 26
        Me.Button_Zapisz.Text = "OK"
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'Button_Zamknij
        '
        Me.Button_Zamknij.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zamknij.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Button_Zamknij.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Zamknij.Location = New System.Drawing.Point(658, 395)
        Me.Button_Zamknij.Name = "Button_Zamknij"
        Me.Button_Zamknij.Size = New System.Drawing.Size(90, 32)
        Me.Button_Zamknij.TabIndex = 27
        Me.Button_Zamknij.Text = "Anuluj"
        Me.Button_Zamknij.UseVisualStyleBackColor = True
        '
        'Form3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 440)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TextBox_Nazwa)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox_Kod)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox_EAN)
        Me.Controls.Add(Me.Button_Przenies_EAN_do_Kodu)
        Me.Controls.Add(Me.Button_GenerujEAN)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBox_NrKatalogowy)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TextBox_KodUDostawcy)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.NumericUpDown_Ilosc)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.NumericUpDown_Cena)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.ComboBox_JM)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.ComboBox_StawkaVAT)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.ComboBox_GTU)
        Me.Controls.Add(Me.CheckBox_FormatCalkowity)
        Me.Controls.Add(Me.CheckBox_MPP)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TreeView_Grupy)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Controls.Add(Me.Button_Zamknij)
        Me.MinimumSize = New System.Drawing.Size(776, 479)
        Me.Name = "Form3"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Edycja pozycji dokumentu"
        CType(Me.NumericUpDown_Ilosc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown_Cena, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Windows.Forms.Label
    Friend WithEvents TextBox_Nazwa As Windows.Forms.TextBox
    Friend WithEvents Label2 As Windows.Forms.Label
    Friend WithEvents TextBox_Kod As Windows.Forms.TextBox
    Friend WithEvents Label3 As Windows.Forms.Label
    Friend WithEvents TextBox_EAN As Windows.Forms.TextBox
    Friend WithEvents Button_Przenies_EAN_do_Kodu As Windows.Forms.Button
    Friend WithEvents Button_GenerujEAN As Windows.Forms.Button
    Friend WithEvents Label4 As Windows.Forms.Label
    Friend WithEvents TextBox_NrKatalogowy As Windows.Forms.TextBox
    Friend WithEvents Label5 As Windows.Forms.Label
    Friend WithEvents TextBox_KodUDostawcy As Windows.Forms.TextBox
    Friend WithEvents Label6 As Windows.Forms.Label
    Friend WithEvents NumericUpDown_Ilosc As Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As Windows.Forms.Label
    Friend WithEvents NumericUpDown_Cena As Windows.Forms.NumericUpDown
    Friend WithEvents Label8 As Windows.Forms.Label
    Friend WithEvents ComboBox_JM As Windows.Forms.ComboBox
    Friend WithEvents Label9 As Windows.Forms.Label
    Friend WithEvents ComboBox_StawkaVAT As Windows.Forms.ComboBox
    Friend WithEvents Label10 As Windows.Forms.Label
    Friend WithEvents ComboBox_GTU As Windows.Forms.ComboBox
    Friend WithEvents CheckBox_FormatCalkowity As Windows.Forms.CheckBox
    Friend WithEvents CheckBox_MPP As Windows.Forms.CheckBox
    Friend WithEvents Label11 As Windows.Forms.Label
    Friend WithEvents TreeView_Grupy As Windows.Forms.TreeView
    Friend WithEvents Button_Zapisz As Windows.Forms.Button
    Friend WithEvents Button_Zamknij As Windows.Forms.Button
End Class
