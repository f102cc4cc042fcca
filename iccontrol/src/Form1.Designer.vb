<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ListBox4 = New System.Windows.Forms.ListBox()
        Me.button1 = New System.Windows.Forms.Button()
        Me.Button19 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.listBox2 = New System.Windows.Forms.ListBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.listBox3 = New System.Windows.Forms.ListBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.listBox1 = New System.Windows.Forms.ListBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.dataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.satirnotex = New System.Windows.Forms.TextBox()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.barkodcek = New System.Windows.Forms.CheckBox()
        Me.button2 = New System.Windows.Forms.Button()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.GroupBox7 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.button3 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.textBox2 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.button4 = New System.Windows.Forms.Button()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tahsilattutartex = New System.Windows.Forms.TextBox()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.GroupBox9 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TextBox14 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TextBox15 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.dataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(250, 190)
        Me.GroupBox1.Text = "Cihaz"
        Me.Controls.Add(Me.GroupBox1)
        '
        'ListBox4
        '
        Me.ListBox4.Location = New System.Drawing.Point(10, 20)
        Me.ListBox4.Name = "ListBox4"
        Me.ListBox4.Size = New System.Drawing.Size(230, 95)
        Me.GroupBox1.Controls.Add(Me.ListBox4)
        '
        'button1
        '
        Me.button1.Location = New System.Drawing.Point(10, 120)
        Me.button1.Name = "button1"
        Me.button1.Size = New System.Drawing.Size(110, 28)
        Me.button1.Text = "Eşleme Yap"
        Me.GroupBox1.Controls.Add(Me.button1)
        '
        'Button19
        '
        Me.Button19.Location = New System.Drawing.Point(130, 120)
        Me.Button19.Name = "Button19"
        Me.Button19.Size = New System.Drawing.Size(110, 28)
        Me.Button19.Text = "Ping"
        Me.GroupBox1.Controls.Add(Me.Button19)
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(10, 152)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(110, 28)
        Me.Button10.Text = "Çekmece Aç"
        Me.GroupBox1.Controls.Add(Me.Button10)
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(8, 202)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(250, 150)
        Me.GroupBox2.Text = "Departman KDV Listesi"
        Me.Controls.Add(Me.GroupBox2)
        '
        'listBox2
        '
        Me.listBox2.Location = New System.Drawing.Point(10, 20)
        Me.listBox2.Name = "listBox2"
        Me.listBox2.Size = New System.Drawing.Size(230, 121)
        Me.GroupBox2.Controls.Add(Me.listBox2)
        '
        'GroupBox3
        '
        Me.GroupBox3.Location = New System.Drawing.Point(8, 356)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(250, 125)
        Me.GroupBox3.Text = "Banka Listesi"
        Me.Controls.Add(Me.GroupBox3)
        '
        'listBox3
        '
        Me.listBox3.Location = New System.Drawing.Point(10, 20)
        Me.listBox3.Name = "listBox3"
        Me.listBox3.Size = New System.Drawing.Size(230, 95)
        Me.GroupBox3.Controls.Add(Me.listBox3)
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(8, 485)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(250, 62)
        Me.GroupBox4.Text = "Raporlar"
        Me.Controls.Add(Me.GroupBox4)
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(10, 22)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(110, 28)
        Me.Button8.Text = "Z Raporu"
        Me.GroupBox4.Controls.Add(Me.Button8)
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(130, 22)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(110, 28)
        Me.Button9.Text = "Fiş Kopyası"
        Me.GroupBox4.Controls.Add(Me.Button9)
        '
        'GroupBox5
        '
        Me.GroupBox5.Location = New System.Drawing.Point(8, 551)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(250, 160)
        Me.GroupBox5.Text = "Mesajlar"
        Me.Controls.Add(Me.GroupBox5)
        '
        'listBox1
        '
        Me.listBox1.Location = New System.Drawing.Point(10, 20)
        Me.listBox1.Name = "listBox1"
        Me.listBox1.Size = New System.Drawing.Size(230, 134)
        Me.GroupBox5.Controls.Add(Me.listBox1)
        '
        'GroupBox6
        '
        Me.GroupBox6.Location = New System.Drawing.Point(266, 8)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(500, 300)
        Me.GroupBox6.Text = "Satış Satırları"
        Me.Controls.Add(Me.GroupBox6)
        '
        'dataGridView1
        '
        Me.dataGridView1.Location = New System.Drawing.Point(10, 20)
        Me.dataGridView1.Name = "dataGridView1"
        Me.dataGridView1.Size = New System.Drawing.Size(480, 170)
        Me.dataGridView1.AllowUserToAddRows = False
        Me.dataGridView1.RowHeadersWidth = 24
        Me.dataGridView1.Columns.Add("Column1", "Barkod")
        Me.dataGridView1.Columns(0).Width = 95
        Me.dataGridView1.Columns.Add("Column2", "Ürün Adı")
        Me.dataGridView1.Columns(1).Width = 60
        Me.dataGridView1.Columns.Add("Column3", "Departman")
        Me.dataGridView1.Columns(2).Width = 45
        Me.dataGridView1.Columns.Add("Column4", "-")
        Me.dataGridView1.Columns(3).Width = 25
        Me.dataGridView1.Columns.Add("Column5", "Miktar")
        Me.dataGridView1.Columns(4).Width = 40
        Me.dataGridView1.Columns.Add("Column6", "Birim")
        Me.dataGridView1.Columns(5).Width = 40
        Me.dataGridView1.Columns.Add("Column7", "Fiyat")
        Me.dataGridView1.Columns(6).Width = 45
        Me.dataGridView1.Columns.Add("Column8", "İndirim")
        Me.dataGridView1.Columns(7).Width = 45
        Me.dataGridView1.Columns.Add("Column9", "İndirim Açıklaması")
        Me.dataGridView1.Columns(8).Width = 60
        Me.GroupBox6.Controls.Add(Me.dataGridView1)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(10, 201)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 17)
        Me.Label1.Text = "Fiyat"
        Me.GroupBox6.Controls.Add(Me.Label1)
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(50, 198)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(60, 20)
        Me.TextBox9.Text = "10"
        Me.GroupBox6.Controls.Add(Me.TextBox9)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(118, 201)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(50, 17)
        Me.Label2.Text = "İndirim"
        Me.GroupBox6.Controls.Add(Me.Label2)
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(170, 198)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(50, 20)
        Me.TextBox10.Text = "0"
        Me.GroupBox6.Controls.Add(Me.TextBox10)
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(228, 201)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 17)
        Me.Label3.Text = "İndirim Açk."
        Me.GroupBox6.Controls.Add(Me.Label3)
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(308, 198)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(80, 20)
        Me.TextBox11.Text = ""
        Me.GroupBox6.Controls.Add(Me.TextBox11)
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(396, 195)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(94, 26)
        Me.Button5.Text = "Satır Ekle"
        Me.GroupBox6.Controls.Add(Me.Button5)
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(10, 228)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(110, 26)
        Me.Button7.Text = "Satırları Temizle"
        Me.GroupBox6.Controls.Add(Me.Button7)
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(128, 234)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(55, 17)
        Me.Label16.Text = "Satır No"
        Me.GroupBox6.Controls.Add(Me.Label16)
        '
        'satirnotex
        '
        Me.satirnotex.Location = New System.Drawing.Point(185, 231)
        Me.satirnotex.Name = "satirnotex"
        Me.satirnotex.Size = New System.Drawing.Size(40, 20)
        Me.satirnotex.Text = "1"
        Me.GroupBox6.Controls.Add(Me.satirnotex)
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(232, 228)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(90, 26)
        Me.Button12.Text = "Satır İptal"
        Me.GroupBox6.Controls.Add(Me.Button12)
        '
        'barkodcek
        '
        Me.barkodcek.Location = New System.Drawing.Point(332, 231)
        Me.barkodcek.Name = "barkodcek"
        Me.barkodcek.Size = New System.Drawing.Size(160, 20)
        Me.barkodcek.Text = "Ürün Barkodu Yazdır"
        Me.GroupBox6.Controls.Add(Me.barkodcek)
        '
        'button2
        '
        Me.button2.Location = New System.Drawing.Point(10, 262)
        Me.button2.Name = "button2"
        Me.button2.Size = New System.Drawing.Size(150, 28)
        Me.button2.Text = "Fiş Satış Gönder"
        Me.GroupBox6.Controls.Add(Me.button2)
        '
        'Button14
        '
        Me.Button14.Location = New System.Drawing.Point(170, 262)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(150, 28)
        Me.Button14.Text = "Faturalı Satış"
        Me.GroupBox6.Controls.Add(Me.Button14)
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(330, 262)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(160, 28)
        Me.Button6.Text = "Fiş İptal"
        Me.GroupBox6.Controls.Add(Me.Button6)
        '
        'GroupBox7
        '
        Me.GroupBox7.Location = New System.Drawing.Point(266, 312)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(500, 200)
        Me.GroupBox7.Text = "Ödeme"
        Me.Controls.Add(Me.GroupBox7)
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(10, 27)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 17)
        Me.Label4.Text = "Nakit Tutar"
        Me.GroupBox7.Controls.Add(Me.Label4)
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(95, 24)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(80, 20)
        Me.TextBox12.Text = "0"
        Me.GroupBox7.Controls.Add(Me.TextBox12)
        '
        'button3
        '
        Me.button3.Location = New System.Drawing.Point(185, 21)
        Me.button3.Name = "button3"
        Me.button3.Size = New System.Drawing.Size(120, 26)
        Me.button3.Text = "Nakit Öde"
        Me.GroupBox7.Controls.Add(Me.button3)
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(10, 59)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 17)
        Me.Label5.Text = "Kart Tutar"
        Me.GroupBox7.Controls.Add(Me.Label5)
        '
        'textBox2
        '
        Me.textBox2.Location = New System.Drawing.Point(95, 56)
        Me.textBox2.Name = "textBox2"
        Me.textBox2.Size = New System.Drawing.Size(80, 20)
        Me.textBox2.Text = "0"
        Me.GroupBox7.Controls.Add(Me.textBox2)
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(185, 59)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 17)
        Me.Label6.Text = "Taksit"
        Me.GroupBox7.Controls.Add(Me.Label6)
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(232, 56)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(40, 20)
        Me.TextBox3.Text = "4"
        Me.GroupBox7.Controls.Add(Me.TextBox3)
        '
        'button4
        '
        Me.button4.Location = New System.Drawing.Point(290, 53)
        Me.button4.Name = "button4"
        Me.button4.Size = New System.Drawing.Size(140, 26)
        Me.button4.Text = "Kredi Kartı Öde"
        Me.GroupBox7.Controls.Add(Me.button4)
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(10, 86)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(110, 20)
        Me.RadioButton1.Text = "Tek Çekim Satış"
        Me.RadioButton1.Checked = True
        Me.GroupBox7.Controls.Add(Me.RadioButton1)
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(125, 86)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(110, 20)
        Me.RadioButton2.Text = "Taksitli Satış"
        Me.GroupBox7.Controls.Add(Me.RadioButton2)
        '
        'RadioButton3
        '
        Me.RadioButton3.Location = New System.Drawing.Point(240, 86)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(120, 20)
        Me.RadioButton3.Text = "Cihaz Tanımlı"
        Me.GroupBox7.Controls.Add(Me.RadioButton3)
        '
        'RadioButton4
        '
        Me.RadioButton4.Location = New System.Drawing.Point(365, 86)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(110, 20)
        Me.RadioButton4.Text = "Puanlı Satış"
        Me.GroupBox7.Controls.Add(Me.RadioButton4)
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(10, 116)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(150, 26)
        Me.Button15.Text = "Çek ile Öde"
        Me.GroupBox7.Controls.Add(Me.Button15)
        '
        'Button16
        '
        Me.Button16.Location = New System.Drawing.Point(170, 116)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(150, 26)
        Me.Button16.Text = "Yemek Çeki ile Öde"
        Me.GroupBox7.Controls.Add(Me.Button16)
        '
        'Button17
        '
        Me.Button17.Location = New System.Drawing.Point(330, 116)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(160, 26)
        Me.Button17.Text = "Açık Hesap ile Öde"
        Me.GroupBox7.Controls.Add(Me.Button17)
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(10, 159)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 17)
        Me.Label7.Text = "Tahsilat Tutarı"
        Me.GroupBox7.Controls.Add(Me.Label7)
        '
        'tahsilattutartex
        '
        Me.tahsilattutartex.Location = New System.Drawing.Point(110, 156)
        Me.tahsilattutartex.Name = "tahsilattutartex"
        Me.tahsilattutartex.Size = New System.Drawing.Size(80, 20)
        Me.tahsilattutartex.Text = "0"
        Me.GroupBox7.Controls.Add(Me.tahsilattutartex)
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(200, 153)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(170, 26)
        Me.Button11.Text = "Cari Hesap Tahsilat"
        Me.GroupBox7.Controls.Add(Me.Button11)
        '
        'GroupBox8
        '
        Me.GroupBox8.Location = New System.Drawing.Point(266, 516)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(500, 195)
        Me.GroupBox8.Text = "Ödeme Listesi"
        Me.Controls.Add(Me.GroupBox8)
        '
        'ListView1
        '
        Me.ListView1.Location = New System.Drawing.Point(10, 20)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(480, 130)
        Me.ListView1.View = System.Windows.Forms.View.Details
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HideSelection = False
        Me.ListView1.Columns.Add("No", 80)
        Me.ListView1.Columns.Add("Ödeme Tipi", 80)
        Me.ListView1.Columns.Add("Açıklama", 80)
        Me.ListView1.Columns.Add("Flag", 80)
        Me.ListView1.Columns.Add("Tarih", 80)
        Me.ListView1.Columns.Add("Gerçek Tutar", 80)
        Me.ListView1.Columns.Add("İşlem Tutarı", 80)
        Me.ListView1.Columns.Add("Döviz", 80)
        Me.ListView1.Columns.Add("Banka", 80)
        Me.ListView1.Columns.Add("Kart", 80)
        Me.ListView1.Columns.Add("Banka ID", 80)
        Me.ListView1.Columns.Add("Batch No", 80)
        Me.ListView1.Columns.Add("Stan No", 80)
        Me.ListView1.Columns.Add("Terminal ID", 80)
        Me.ListView1.Columns.Add("İşyeri No", 80)
        Me.GroupBox8.Controls.Add(Me.ListView1)
        '
        'Button13
        '
        Me.Button13.Location = New System.Drawing.Point(10, 158)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(200, 28)
        Me.Button13.Text = "Seçili Ödemeyi İptal Et"
        Me.GroupBox8.Controls.Add(Me.Button13)
        '
        'Button18
        '
        Me.Button18.Location = New System.Drawing.Point(220, 158)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(200, 28)
        Me.Button18.Text = "Tüm Ödemeleri İptal Et"
        Me.GroupBox8.Controls.Add(Me.Button18)
        '
        'GroupBox9
        '
        Me.GroupBox9.Location = New System.Drawing.Point(774, 8)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(230, 300)
        Me.GroupBox9.Text = "Fiş Bilgileri"
        Me.Controls.Add(Me.GroupBox9)
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(10, 27)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(70, 17)
        Me.Label8.Text = "Fiş No"
        Me.GroupBox9.Controls.Add(Me.Label8)
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(85, 24)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(135, 20)
        Me.TextBox4.Text = ""
        Me.GroupBox9.Controls.Add(Me.TextBox4)
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(10, 57)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(70, 17)
        Me.Label9.Text = "Z No"
        Me.GroupBox9.Controls.Add(Me.Label9)
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(85, 54)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(135, 20)
        Me.TextBox5.Text = ""
        Me.GroupBox9.Controls.Add(Me.TextBox5)
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(10, 87)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(70, 17)
        Me.Label10.Text = "EJ No"
        Me.GroupBox9.Controls.Add(Me.Label10)
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(85, 84)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(135, 20)
        Me.TextBox6.Text = ""
        Me.GroupBox9.Controls.Add(Me.TextBox6)
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(10, 117)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(70, 17)
        Me.Label11.Text = "Tarih"
        Me.GroupBox9.Controls.Add(Me.Label11)
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(85, 114)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(135, 20)
        Me.TextBox7.Text = ""
        Me.GroupBox9.Controls.Add(Me.TextBox7)
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(10, 147)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(70, 17)
        Me.Label12.Text = "Saat"
        Me.GroupBox9.Controls.Add(Me.Label12)
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(85, 144)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(135, 20)
        Me.TextBox8.Text = ""
        Me.GroupBox9.Controls.Add(Me.TextBox8)
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(10, 177)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(70, 17)
        Me.Label13.Text = "Toplam"
        Me.GroupBox9.Controls.Add(Me.Label13)
        '
        'TextBox14
        '
        Me.TextBox14.Location = New System.Drawing.Point(85, 174)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(135, 20)
        Me.TextBox14.Text = "0"
        Me.GroupBox9.Controls.Add(Me.TextBox14)
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(10, 207)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(70, 17)
        Me.Label14.Text = "Ödenen"
        Me.GroupBox9.Controls.Add(Me.Label14)
        '
        'TextBox15
        '
        Me.TextBox15.Location = New System.Drawing.Point(85, 204)
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Size = New System.Drawing.Size(135, 20)
        Me.TextBox15.Text = "0"
        Me.GroupBox9.Controls.Add(Me.TextBox15)
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(10, 238)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(210, 30)
        Me.Label17.Text = ""
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.GroupBox9.Controls.Add(Me.Label17)
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Text = "iccontrol"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.Add(Me.ToolStripMenuItem1)
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Text = "Çıkış"
        '
        'Form1
        '
        Me.ClientSize = New System.Drawing.Size(1012, 720)
        Me.Name = "Form1"
        Me.Text = "iccontrol - Yazar Kasa Kontrol"
        AddHandler Me.button1.Click, AddressOf Me.button1_Click
        AddHandler Me.button2.Click, AddressOf Me.button2_Click
        AddHandler Me.button3.Click, AddressOf Me.button3_Click
        AddHandler Me.button4.Click, AddressOf Me.button4_Click
        AddHandler Me.Button5.Click, AddressOf Me.Button5_Click
        AddHandler Me.Button6.Click, AddressOf Me.Button6_Click
        AddHandler Me.Button7.Click, AddressOf Me.Button7_Click
        AddHandler Me.Button8.Click, AddressOf Me.Button8_Click
        AddHandler Me.Button9.Click, AddressOf Me.Button9_Click
        AddHandler Me.Button10.Click, AddressOf Me.Button10_Click
        AddHandler Me.Button13.Click, AddressOf Me.Button13_Click
        AddHandler Me.dataGridView1.MouseClick, AddressOf Me.dataGridView1_MouseClick
        AddHandler Me.Label16.Click, AddressOf Me.Label16_Click
        AddHandler Me.TextBox12.TextChanged, AddressOf Me.TextBox12_TextChanged
        AddHandler Me.TextBox12.KeyUp, AddressOf Me.TextBox12_KeyUp
        AddHandler Me.TextBox12.Click, AddressOf Me.TextBox12_Click
        AddHandler Me.textBox2.TextChanged, AddressOf Me.textBox2_TextChanged
        AddHandler Me.textBox2.KeyUp, AddressOf Me.textBox2_KeyUp
        AddHandler Me.textBox2.Click, AddressOf Me.textBox2_Click
        AddHandler Me.TextBox9.TextChanged, AddressOf Me.TextBox9_TextChanged
        AddHandler Me.TextBox9.KeyPress, AddressOf Me.TextBox9_KeyPress
        AddHandler Me.TextBox9.KeyUp, AddressOf Me.TextBox9_KeyUp
        AddHandler Me.TextBox9.Click, AddressOf Me.TextBox9_Click
        AddHandler Me.TextBox10.TextChanged, AddressOf Me.TextBox10_TextChanged
        AddHandler Me.TextBox10.KeyPress, AddressOf Me.TextBox10_KeyPress
        AddHandler Me.TextBox10.KeyUp, AddressOf Me.TextBox10_KeyUp
        AddHandler Me.TextBox10.Click, AddressOf Me.TextBox10_Click
        AddHandler Me.TextBox3.TextChanged, AddressOf Me.TextBox3_TextChanged
        AddHandler Me.TextBox3.KeyPress, AddressOf Me.TextBox3_KeyPress
        AddHandler Me.TextBox3.KeyUp, AddressOf Me.TextBox3_KeyUp
        AddHandler Me.TextBox3.Click, AddressOf Me.TextBox3_Click
        CType(Me.dataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
    End Sub

    Friend GroupBox1 As System.Windows.Forms.GroupBox
    Friend button1 As System.Windows.Forms.Button
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend Button10 As System.Windows.Forms.Button
    Friend GroupBox2 As System.Windows.Forms.GroupBox
    Friend GroupBox3 As System.Windows.Forms.GroupBox
    Friend GroupBox4 As System.Windows.Forms.GroupBox
    Friend Button8 As System.Windows.Forms.Button
    Friend Button9 As System.Windows.Forms.Button
    Friend GroupBox5 As System.Windows.Forms.GroupBox
    Friend GroupBox6 As System.Windows.Forms.GroupBox
    Friend Label1 As System.Windows.Forms.Label
    Friend Label2 As System.Windows.Forms.Label
    Friend Label3 As System.Windows.Forms.Label
    Friend Button5 As System.Windows.Forms.Button
    Friend Button7 As System.Windows.Forms.Button
    Friend Label16 As System.Windows.Forms.Label
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend button2 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend Button6 As System.Windows.Forms.Button
    Friend GroupBox7 As System.Windows.Forms.GroupBox
    Friend Label4 As System.Windows.Forms.Label
    Friend button3 As System.Windows.Forms.Button
    Friend Label5 As System.Windows.Forms.Label
    Friend Label6 As System.Windows.Forms.Label
    Friend button4 As System.Windows.Forms.Button
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend Label7 As System.Windows.Forms.Label
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend GroupBox8 As System.Windows.Forms.GroupBox
    Friend Button13 As System.Windows.Forms.Button
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend GroupBox9 As System.Windows.Forms.GroupBox
    Friend Label8 As System.Windows.Forms.Label
    Friend Label9 As System.Windows.Forms.Label
    Friend Label10 As System.Windows.Forms.Label
    Friend Label11 As System.Windows.Forms.Label
    Friend Label12 As System.Windows.Forms.Label
    Friend Label13 As System.Windows.Forms.Label
    Friend Label14 As System.Windows.Forms.Label
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
End Class
