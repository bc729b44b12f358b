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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Nieokreslony = New System.Windows.Forms.RadioButton()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboBox_Bazy_Wielofirmowosc = New System.Windows.Forms.ComboBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButton_KNT_AKRONIM = New System.Windows.Forms.RadioButton()
        Me.RadioButton_KNT_NIP = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.DTP_Od = New System.Windows.Forms.DateTimePicker()
        Me.DTP_Do = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.DGV = New System.Windows.Forms.DataGridView()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.DGV, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        '_Form_Opcje
        '
        Me._Form_Opcje.Location = New System.Drawing.Point(88, 88)
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "*.csv"
        Me.OpenFileDialog1.Filter = "Plik CSV|*.csv"
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.BackgroundImage = CType(resources.GetObject("Button_Zapisz.BackgroundImage"),System.Drawing.Image)
        Me.Button_Zapisz.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Zapisz.FlatAppearance.BorderColor = System.Drawing.Color.Blue
        Me.Button_Zapisz.Image = CType(resources.GetObject("Button_Zapisz.Image"),System.Drawing.Image)
        Me.Button_Zapisz.Location = New System.Drawing.Point(12, 302)
        Me.Button_Zapisz.Name = "Button_Zapisz"
        Me.Button_Zapisz.Size = New System.Drawing.Size(398, 58)
        Me.Button_Zapisz.TabIndex = 78
        Me.Button_Zapisz.Text = "Rozpocznij import"
        Me.Button_Zapisz.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Button_Zapisz.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.Button_Zapisz.UseVisualStyleBackColor = true
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = true
        Me.RadioButton1.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton1.Checked = true
        Me.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton1.Location = New System.Drawing.Point(29, 15)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(196, 17)
        Me.RadioButton1.TabIndex = 86
        Me.RadioButton1.TabStop = true
        Me.RadioButton1.Text = "Zakładaj brakujących kontrahentów"
        Me.RadioButton1.UseVisualStyleBackColor = false
        '
        'RadioButton_Nieokreslony
        '
        Me.RadioButton_Nieokreslony.AutoSize = true
        Me.RadioButton_Nieokreslony.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_Nieokreslony.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_Nieokreslony.Location = New System.Drawing.Point(29, 38)
        Me.RadioButton_Nieokreslony.Name = "RadioButton_Nieokreslony"
        Me.RadioButton_Nieokreslony.Size = New System.Drawing.Size(343, 17)
        Me.RadioButton_Nieokreslony.TabIndex = 87
        Me.RadioButton_Nieokreslony.Text = "Dla brakujących kontrahentów użyj kontrahenta !NIEOKREŚLONY!"
        Me.RadioButton_Nieokreslony.UseVisualStyleBackColor = false
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(17, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 89
        Me.Label1.Text = "Importuj do firmy"
        '
        'ComboBox_Bazy_Wielofirmowosc
        '
        Me.ComboBox_Bazy_Wielofirmowosc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Bazy_Wielofirmowosc.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox_Bazy_Wielofirmowosc.FormattingEnabled = true
        Me.ComboBox_Bazy_Wielofirmowosc.Location = New System.Drawing.Point(107, 38)
        Me.ComboBox_Bazy_Wielofirmowosc.MinimumSize = New System.Drawing.Size(299, 0)
        Me.ComboBox_Bazy_Wielofirmowosc.Name = "ComboBox_Bazy_Wielofirmowosc"
        Me.ComboBox_Bazy_Wielofirmowosc.Size = New System.Drawing.Size(303, 21)
        Me.ComboBox_Bazy_Wielofirmowosc.TabIndex = 90
        '
        'GroupBox1
        '
        Me.GroupBox1.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox1.Controls.Add(Me.RadioButton_KNT_AKRONIM)
        Me.GroupBox1.Controls.Add(Me.RadioButton_KNT_NIP)
        Me.GroupBox1.Enabled = false
        Me.GroupBox1.Location = New System.Drawing.Point(12, 160)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(397, 66)
        Me.GroupBox1.TabIndex = 94
        Me.GroupBox1.TabStop = false
        '
        'RadioButton_KNT_AKRONIM
        '
        Me.RadioButton_KNT_AKRONIM.AutoSize = true
        Me.RadioButton_KNT_AKRONIM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_KNT_AKRONIM.Location = New System.Drawing.Point(29, 42)
        Me.RadioButton_KNT_AKRONIM.Name = "RadioButton_KNT_AKRONIM"
        Me.RadioButton_KNT_AKRONIM.Size = New System.Drawing.Size(199, 17)
        Me.RadioButton_KNT_AKRONIM.TabIndex = 90
        Me.RadioButton_KNT_AKRONIM.Text = "Odszukuj kontrahentów po akronimie"
        Me.RadioButton_KNT_AKRONIM.UseVisualStyleBackColor = true
        '
        'RadioButton_KNT_NIP
        '
        Me.RadioButton_KNT_NIP.AutoSize = true
        Me.RadioButton_KNT_NIP.Checked = true
        Me.RadioButton_KNT_NIP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton_KNT_NIP.Location = New System.Drawing.Point(29, 19)
        Me.RadioButton_KNT_NIP.Name = "RadioButton_KNT_NIP"
        Me.RadioButton_KNT_NIP.Size = New System.Drawing.Size(183, 17)
        Me.RadioButton_KNT_NIP.TabIndex = 89
        Me.RadioButton_KNT_NIP.TabStop = true
        Me.RadioButton_KNT_NIP.Text = "Odszukuj kontrahentów po NIP-ie"
        Me.RadioButton_KNT_NIP.UseVisualStyleBackColor = true
        '
        'GroupBox2
        '
        Me.GroupBox2.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox2.Controls.Add(Me.RadioButton_Nieokreslony)
        Me.GroupBox2.Controls.Add(Me.RadioButton1)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 232)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(397, 64)
        Me.GroupBox2.TabIndex = 95
        Me.GroupBox2.TabStop = false
        '
        'DTP_Od
        '
        Me.DTP_Od.CustomFormat = "yyyy-MM-dd"
        Me.DTP_Od.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTP_Od.Location = New System.Drawing.Point(81, 19)
        Me.DTP_Od.Name = "DTP_Od"
        Me.DTP_Od.Size = New System.Drawing.Size(98, 20)
        Me.DTP_Od.TabIndex = 96
        '
        'DTP_Do
        '
        Me.DTP_Do.CustomFormat = "yyyy-MM-dd"
        Me.DTP_Do.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DTP_Do.Location = New System.Drawing.Point(279, 19)
        Me.DTP_Do.Name = "DTP_Do"
        Me.DTP_Do.Size = New System.Drawing.Size(98, 20)
        Me.DTP_Do.TabIndex = 97
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(10, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 98
        Me.Label2.Text = "Data od:"
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(225, 25)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 99
        Me.Label3.Text = "Data do:"
        '
        'GroupBox3
        '
        Me.GroupBox3.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox3.Controls.Add(Me.CheckBox1)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Controls.Add(Me.DTP_Do)
        Me.GroupBox3.Controls.Add(Me.DTP_Od)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 72)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(397, 82)
        Me.GroupBox3.TabIndex = 100
        Me.GroupBox3.TabStop = false
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = true
        Me.CheckBox1.Location = New System.Drawing.Point(95, 54)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(249, 17)
        Me.CheckBox1.TabIndex = 100
        Me.CheckBox1.Text = "Pobieraj również wcześniej pobrane dokumenty"
        Me.ToolTip1.SetToolTip(Me.CheckBox1, resources.GetString("CheckBox1.ToolTip"))
        Me.CheckBox1.UseVisualStyleBackColor = true
        '
        'ToolTip1
        '
        Me.ToolTip1.IsBalloon = true
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom)  _
            Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox4.Controls.Add(Me.DGV)
        Me.GroupBox4.Location = New System.Drawing.Point(416, 38)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(0, 322)
        Me.GroupBox4.TabIndex = 125
        Me.GroupBox4.TabStop = false
        Me.GroupBox4.Text = "Wczytane dokumenty"
        Me.GroupBox4.Visible = false
        '
        'DGV
        '
        Me.DGV.AllowUserToAddRows = false
        Me.DGV.AllowUserToDeleteRows = false
        Me.DGV.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGV.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGV.Location = New System.Drawing.Point(3, 16)
        Me.DGV.Name = "DGV"
        Me.DGV.ReadOnly = true
        Me.DGV.RowHeadersVisible = false
        Me.DGV.RowTemplate.Height = 16
        Me.DGV.Size = New System.Drawing.Size(0, 303)
        Me.DGV.TabIndex = 123
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(416, 404)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ComboBox_Bazy_Wielofirmowosc)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button_Zapisz)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.MaximizeBox = false
        Me.MaximumSize = New System.Drawing.Size(430, 418)
        Me.MinimumSize = New System.Drawing.Size(430, 418)
        Me.Name = "Form1"
        Me.Text = "Import VAT z Wflow"
        Me.Controls.SetChildIndex(Me.Button_Zapisz, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.ComboBox_Bazy_Wielofirmowosc, 0)
        Me.Controls.SetChildIndex(Me.GroupBox1, 0)
        Me.Controls.SetChildIndex(Me.GroupBox2, 0)
        Me.Controls.SetChildIndex(Me.GroupBox3, 0)
        Me.Controls.SetChildIndex(Me.GroupBox4, 0)
        Me.GroupBox1.ResumeLayout(false)
        Me.GroupBox1.PerformLayout
        Me.GroupBox2.ResumeLayout(false)
        Me.GroupBox2.PerformLayout
        Me.GroupBox3.ResumeLayout(false)
        Me.GroupBox3.PerformLayout
        Me.GroupBox4.ResumeLayout(false)
        CType(Me.DGV,System.ComponentModel.ISupportInitialize).EndInit
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Public WithEvents Button_Zapisz As System.Windows.Forms.Button
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_Nieokreslony As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Public WithEvents ComboBox_Bazy_Wielofirmowosc As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_KNT_AKRONIM As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_KNT_NIP As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents DTP_Od As System.Windows.Forms.DateTimePicker
    Friend WithEvents DTP_Do As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents DGV As System.Windows.Forms.DataGridView
    Public WithEvents CheckBox1 As System.Windows.Forms.CheckBox

End Class
