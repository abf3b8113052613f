<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me.Button_Wczytaj = New System.Windows.Forms.Button()
        Me.Button_Zapisz = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox_Importuj_Dokument_RK = New System.Windows.Forms.CheckBox()
        Me.Label_Rejestr = New System.Windows.Forms.Label()
        Me.ComboBox_Rejestr = New System.Windows.Forms.ComboBox()
        Me.Label_Raport = New System.Windows.Forms.Label()
        Me.ComboBox_Raport = New System.Windows.Forms.ComboBox()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TSL_Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button_Wczytaj
        '
        Me.Button_Wczytaj.Location = New System.Drawing.Point(12, 12)
        Me.Button_Wczytaj.Size = New System.Drawing.Size(200, 30)
        Me.Button_Wczytaj.Text = "Wczytaj plik"
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(230, 12)
        Me.CheckBox1.Size = New System.Drawing.Size(300, 20)
        Me.CheckBox1.Text = "Wczytaj wszystkie pliki .txt z folderu"
        '
        'CheckBox_Importuj_Dokument_RK
        '
        Me.CheckBox_Importuj_Dokument_RK.Location = New System.Drawing.Point(230, 36)
        Me.CheckBox_Importuj_Dokument_RK.Size = New System.Drawing.Size(300, 20)
        Me.CheckBox_Importuj_Dokument_RK.Text = "Importuj też bloki Dokument{"
        '
        'Label_Rejestr
        '
        Me.Label_Rejestr.Location = New System.Drawing.Point(12, 70)
        Me.Label_Rejestr.Size = New System.Drawing.Size(80, 20)
        Me.Label_Rejestr.Text = "Rejestr:"
        '
        'ComboBox_Rejestr
        '
        Me.ComboBox_Rejestr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Rejestr.Location = New System.Drawing.Point(100, 67)
        Me.ComboBox_Rejestr.Size = New System.Drawing.Size(430, 21)
        '
        'Label_Raport
        '
        Me.Label_Raport.Location = New System.Drawing.Point(12, 100)
        Me.Label_Raport.Size = New System.Drawing.Size(80, 20)
        Me.Label_Raport.Text = "Raport:"
        '
        'ComboBox_Raport
        '
        Me.ComboBox_Raport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Raport.Location = New System.Drawing.Point(100, 97)
        Me.ComboBox_Raport.Size = New System.Drawing.Size(430, 21)
        '
        'Button_Zapisz
        '
        Me.Button_Zapisz.Enabled = False
        Me.Button_Zapisz.Location = New System.Drawing.Point(12, 135)
        Me.Button_Zapisz.Size = New System.Drawing.Size(518, 30)
        Me.Button_Zapisz.Text = "Rozpocznij import"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSL_Status})
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(544, 200)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Button_Wczytaj, Me.CheckBox1, Me.CheckBox_Importuj_Dokument_RK, Me.Label_Rejestr, Me.ComboBox_Rejestr, Me.Label_Raport, Me.ComboBox_Raport, Me.Button_Zapisz, Me.StatusStrip1})
        Me.Text = "Import zapisów KB z plików TXT"
        Me.StatusStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Public WithEvents Button_Wczytaj As System.Windows.Forms.Button
    Public WithEvents Button_Zapisz As System.Windows.Forms.Button
    Public WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Public WithEvents CheckBox_Importuj_Dokument_RK As System.Windows.Forms.CheckBox
    Public WithEvents Label_Rejestr As System.Windows.Forms.Label
    Public WithEvents ComboBox_Rejestr As System.Windows.Forms.ComboBox
    Public WithEvents Label_Raport As System.Windows.Forms.Label
    Public WithEvents ComboBox_Raport As System.Windows.Forms.ComboBox
    Public WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Public WithEvents TSL_Status As System.Windows.Forms.ToolStripStatusLabel
End Class
