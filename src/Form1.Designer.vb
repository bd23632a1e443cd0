<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button_Wczytaj_rVAT = New System.Windows.Forms.Button()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Nieokreslony = New System.Windows.Forms.RadioButton()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ComboBox_Rejestr_Zakupu = New System.Windows.Forms.ComboBox()
        Me.Label_Koszty = New System.Windows.Forms.Label()
        Me.Button_Kat_Koszty = New System.Windows.Forms.Button()
        Me.Button_Kat_Przychody = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CheckBox_Przychody_Kat_Pozycje = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Koszty_Kat_Pozycje = New System.Windows.Forms.CheckBox()
        Me.Label_Przychody = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ComboBox_Rejestr_Sprzedazy = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button_Wczytaj_XLS_KSeF = New System.Windows.Forms.Button()
        Me.Button_Zapisz_XLS_KSeF = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(176, 232)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "*.txt"
        Me.OpenFileDialog1.Filter = "plik rVAT|*.txt"
        '
        'Button_Wczytaj_rVAT
        '
        Me.Button_Wczytaj_rVAT.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Wczytaj_rVAT.BackgroundImage = CType(resources.GetObject("Button_Wczytaj_rVAT.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj_rVAT.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj_rVAT.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Wczytaj_rVAT.Image = CType(resources.GetObject("Button_Wczytaj_rVAT.Image"), System.Drawing.Image)
        Me.Button_Wczytaj_rVAT.Location = New System.Drawing.Point(12, 37)
        Me.Button_Wczytaj_rVAT.Name = "Button_Wczytaj_rVAT"
        Me.Button_Wczytaj_rVAT.Size = New System.Drawing.Size(498, 58)
        Me.Button_Wczytaj_rVAT.TabIndex = 79
        Me.Button_Wczytaj_rVAT.Text = "Otwórz plik rVAT"
        Me.Button_Wczytaj_rVAT.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj_rVAT.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj_rVAT.UseVisualStyleBackColor = True
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.Enabled = False
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"), System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(12, 363)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(246, 58)
        Me.Button_Zapisz.TabIndex = 78
        Me.Button_Zapisz.Text = "Rozpocznij import" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "rVAT + XLS KSeF"
        Me.Button_Zapisz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton1.Checked = True
        Me.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton1.Location = New System.Drawing.Point(8, 32)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(196, 17)
        Me.RadioButton1.TabIndex = 86
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Zakładaj brakujących kontrahentów"
        Me.RadioButton1.UseVisualStyleBackColor = False
        '
        'RadioButton_Nieokreslony
        '
        Me.RadioButton_Nieokreslony.AutoSize = True
        Me.RadioButton_Nieokreslony.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Nieokreslony.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Nieokreslony.Location = New System.Drawing.Point(8, 55)
        Me.RadioButton_Nieokreslony.Name = "RadioButton_Nieokreslony"
        Me.RadioButton_Nieokreslony.Size = New System.Drawing.Size(343, 17)
        Me.RadioButton_Nieokreslony.TabIndex = 87
        Me.RadioButton_Nieokreslony.Text = "Dla brakujących kontrahentów użyj kontrahenta !NIEOKREŚLONY!"
        Me.RadioButton_Nieokreslony.UseVisualStyleBackColor = False
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Enabled = False
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox1.Location = New System.Drawing.Point(8, 9)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(182, 17)
        Me.CheckBox1.TabIndex = 88
        Me.CheckBox1.Text = "Odszukuj kontrahentów po NIP-ie"
        Me.CheckBox1.UseVisualStyleBackColor = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.RadioButton_Nieokreslony)
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Location = New System.Drawing.Point(12, 279)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(498, 79)
        Me.GroupBox1.TabIndex = 91
        Me.GroupBox1.TabStop = False
        '
        'ComboBox_Rejestr_Zakupu
        '
        Me.ComboBox_Rejestr_Zakupu.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_Rejestr_Zakupu.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Rejestr_Zakupu.FormattingEnabled = True
        Me.ComboBox_Rejestr_Zakupu.Location = New System.Drawing.Point(104, 19)
        Me.ComboBox_Rejestr_Zakupu.Name = "ComboBox_Rejestr_Zakupu"
        Me.ComboBox_Rejestr_Zakupu.Size = New System.Drawing.Size(385, 21)
        Me.ComboBox_Rejestr_Zakupu.TabIndex = 92
        '
        'Label_Koszty
        '
        Me.Label_Koszty.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Koszty.BackColor = System.Drawing.Color.White
        Me.Label_Koszty.Location = New System.Drawing.Point(107, 23)
        Me.Label_Koszty.Name = "Label_Koszty"
        Me.Label_Koszty.Size = New System.Drawing.Size(264, 20)
        Me.Label_Koszty.TabIndex = 95
        Me.Label_Koszty.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button_Kat_Koszty
        '
        Me.Button_Kat_Koszty.BackgroundImage = CType(resources.GetObject("Button_Kat_Koszty.BackgroundImage"), System.Drawing.Image)
        Me.Button_Kat_Koszty.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Kat_Koszty.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Kat_Koszty.Location = New System.Drawing.Point(6, 19)
        Me.Button_Kat_Koszty.Name = "Button_Kat_Koszty"
        Me.Button_Kat_Koszty.Size = New System.Drawing.Size(95, 29)
        Me.Button_Kat_Koszty.TabIndex = 96
        Me.Button_Kat_Koszty.Text = "Koszty"
        Me.Button_Kat_Koszty.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Kat_Koszty.UseVisualStyleBackColor = True
        '
        'Button_Kat_Przychody
        '
        Me.Button_Kat_Przychody.BackgroundImage = CType(resources.GetObject("Button_Kat_Przychody.BackgroundImage"), System.Drawing.Image)
        Me.Button_Kat_Przychody.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Kat_Przychody.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Kat_Przychody.Location = New System.Drawing.Point(6, 47)
        Me.Button_Kat_Przychody.Name = "Button_Kat_Przychody"
        Me.Button_Kat_Przychody.Size = New System.Drawing.Size(95, 29)
        Me.Button_Kat_Przychody.TabIndex = 97
        Me.Button_Kat_Przychody.Text = "Przychody"
        Me.Button_Kat_Przychody.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Kat_Przychody.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.CheckBox_Przychody_Kat_Pozycje)
        Me.GroupBox2.Controls.Add(Me.CheckBox_Koszty_Kat_Pozycje)
        Me.GroupBox2.Controls.Add(Me.Label_Przychody)
        Me.GroupBox2.Controls.Add(Me.Button_Kat_Koszty)
        Me.GroupBox2.Controls.Add(Me.Label_Koszty)
        Me.GroupBox2.Controls.Add(Me.Button_Kat_Przychody)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 237)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(498, 82)
        Me.GroupBox2.TabIndex = 98
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Ustaw kategorię dokumentu:"
        '
        'CheckBox_Przychody_Kat_Pozycje
        '
        Me.CheckBox_Przychody_Kat_Pozycje.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_Przychody_Kat_Pozycje.AutoSize = True
        Me.CheckBox_Przychody_Kat_Pozycje.Checked = True
        Me.CheckBox_Przychody_Kat_Pozycje.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Przychody_Kat_Pozycje.Location = New System.Drawing.Point(377, 54)
        Me.CheckBox_Przychody_Kat_Pozycje.Name = "CheckBox_Przychody_Kat_Pozycje"
        Me.CheckBox_Przychody_Kat_Pozycje.Size = New System.Drawing.Size(115, 17)
        Me.CheckBox_Przychody_Kat_Pozycje.TabIndex = 100
        Me.CheckBox_Przychody_Kat_Pozycje.Text = "oraz na pozycjach "
        Me.CheckBox_Przychody_Kat_Pozycje.UseVisualStyleBackColor = True
        '
        'CheckBox_Koszty_Kat_Pozycje
        '
        Me.CheckBox_Koszty_Kat_Pozycje.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBox_Koszty_Kat_Pozycje.AutoSize = True
        Me.CheckBox_Koszty_Kat_Pozycje.Checked = True
        Me.CheckBox_Koszty_Kat_Pozycje.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox_Koszty_Kat_Pozycje.Location = New System.Drawing.Point(377, 26)
        Me.CheckBox_Koszty_Kat_Pozycje.Name = "CheckBox_Koszty_Kat_Pozycje"
        Me.CheckBox_Koszty_Kat_Pozycje.Size = New System.Drawing.Size(115, 17)
        Me.CheckBox_Koszty_Kat_Pozycje.TabIndex = 99
        Me.CheckBox_Koszty_Kat_Pozycje.Text = "oraz na pozycjach "
        Me.CheckBox_Koszty_Kat_Pozycje.UseVisualStyleBackColor = True
        '
        'Label_Przychody
        '
        Me.Label_Przychody.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Przychody.BackColor = System.Drawing.Color.White
        Me.Label_Przychody.Location = New System.Drawing.Point(107, 51)
        Me.Label_Przychody.Name = "Label_Przychody"
        Me.Label_Przychody.Size = New System.Drawing.Size(264, 20)
        Me.Label_Przychody.TabIndex = 98
        Me.Label_Przychody.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.ComboBox_Rejestr_Sprzedazy)
        Me.GroupBox3.Controls.Add(Me.Label8)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Controls.Add(Me.ComboBox_Rejestr_Zakupu)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 160)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(498, 71)
        Me.GroupBox3.TabIndex = 99
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Importuj do rejestru:"
        '
        'ComboBox_Rejestr_Sprzedazy
        '
        Me.ComboBox_Rejestr_Sprzedazy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_Rejestr_Sprzedazy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Rejestr_Sprzedazy.FormattingEnabled = True
        Me.ComboBox_Rejestr_Sprzedazy.Location = New System.Drawing.Point(104, 43)
        Me.ComboBox_Rejestr_Sprzedazy.Name = "ComboBox_Rejestr_Sprzedazy"
        Me.ComboBox_Rejestr_Sprzedazy.Size = New System.Drawing.Size(385, 21)
        Me.ComboBox_Rejestr_Sprzedazy.TabIndex = 101
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Location = New System.Drawing.Point(39, 46)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(59, 13)
        Me.Label8.TabIndex = 100
        Me.Label8.Text = "Sprzedaży:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(51, 22)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 13)
        Me.Label7.TabIndex = 99
        Me.Label7.Text = "Zakupu:"
        '
        'Button_Wczytaj_XLS_KSeF
        '
        Me.Button_Wczytaj_XLS_KSeF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Wczytaj_XLS_KSeF.BackgroundImage = CType(resources.GetObject("Button_Wczytaj_XLS_KSeF.BackgroundImage"), System.Drawing.Image)
        Me.Button_Wczytaj_XLS_KSeF.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Wczytaj_XLS_KSeF.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Wczytaj_XLS_KSeF.Image = CType(resources.GetObject("Button_Wczytaj_XLS_KSeF.Image"), System.Drawing.Image)
        Me.Button_Wczytaj_XLS_KSeF.Location = New System.Drawing.Point(12, 96)
        Me.Button_Wczytaj_XLS_KSeF.Name = "Button_Wczytaj_XLS_KSeF"
        Me.Button_Wczytaj_XLS_KSeF.Size = New System.Drawing.Size(498, 58)
        Me.Button_Wczytaj_XLS_KSeF.TabIndex = 100
        Me.Button_Wczytaj_XLS_KSeF.Text = "Otwórz plik XLS KSeF"
        Me.Button_Wczytaj_XLS_KSeF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Wczytaj_XLS_KSeF.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Wczytaj_XLS_KSeF.UseVisualStyleBackColor = True
        '
        'Button_Zapisz_XLS_KSeF
        '
        Me.Button_Zapisz_XLS_KSeF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Zapisz_XLS_KSeF.BackgroundImage = CType(resources.GetObject("Button_Zapisz_XLS_KSeF.BackgroundImage"), System.Drawing.Image)
        Me.Button_Zapisz_XLS_KSeF.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz_XLS_KSeF.Enabled = False
        Me.Button_Zapisz_XLS_KSeF.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Zapisz_XLS_KSeF.Image = CType(resources.GetObject("Button_Zapisz_XLS_KSeF.Image"), System.Drawing.Image)
        Me.Button_Zapisz_XLS_KSeF.Location = New System.Drawing.Point(264, 363)
        Me.Button_Zapisz_XLS_KSeF.Name = "Button_Zapisz_XLS_KSeF"
        Me.Button_Zapisz_XLS_KSeF.Size = New System.Drawing.Size(246, 58)
        Me.Button_Zapisz_XLS_KSeF.TabIndex = 101
        Me.Button_Zapisz_XLS_KSeF.Text = "Rozpocznij import" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "tylko XLS KSeF"
        Me.Button_Zapisz_XLS_KSeF.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Zapisz_XLS_KSeF.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz_XLS_KSeF.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 485)
        Me.Controls.Add(Me.Button_Zapisz_XLS_KSeF)
        Me.Controls.Add(Me.Button_Wczytaj_XLS_KSeF)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button_Wczytaj_rVAT)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(536, 524)
        Me.MinimumSize = New System.Drawing.Size(536, 524)
        Me.Name = "Form1"
        Me.Text = "Import VAT z rVAT"
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Button_Wczytaj_rVAT, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        Me.Controls.SetChildIndex(Me.GroupBox3, 0)
        Me.Controls.SetChildIndex(Me.Button_Wczytaj_XLS_KSeF, 0)
        Me.Controls.SetChildIndex(Me.Button_Zapisz_XLS_KSeF, 0)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Public WithEvents Button_Wczytaj_rVAT As System.Windows.Forms.Button
    Public WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Nieokreslony As System.Windows.Forms.RadioButton
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox_Rejestr_Zakupu As System.Windows.Forms.ComboBox
    Friend WithEvents Label_Koszty As System.Windows.Forms.Label
    Public WithEvents Button_Kat_Koszty As System.Windows.Forms.Button
    Public WithEvents Button_Kat_Przychody As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox_Przychody_Kat_Pozycje As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox_Koszty_Kat_Pozycje As System.Windows.Forms.CheckBox
    Friend WithEvents Label_Przychody As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox_Rejestr_Sprzedazy As System.Windows.Forms.ComboBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Public WithEvents Button_Wczytaj_XLS_KSeF As System.Windows.Forms.Button
    Public WithEvents Button_Zapisz_XLS_KSeF As System.Windows.Forms.Button

End Class
