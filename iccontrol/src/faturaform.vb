''' <summary>
''' The invoice dialog. OK sets the module's invoice values and faturatamam = 1; Cancel or closing
''' the window leaves faturatamam = 0, so the caller stops.
''' </summary>
Public Class faturaform
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' DropDownList with SelectedIndex 0 means SelectedItem starts as KAGITFATURA and holds only
    ''' the three FaturaTuru values added.
    ''' </summary>
    Friend ComboBox1 As System.Windows.Forms.ComboBox
    Friend TextBox1 As System.Windows.Forms.TextBox
    Friend TextBox2 As System.Windows.Forms.TextBox
    Friend TextBox3 As System.Windows.Forms.TextBox
    Friend DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Dim captions As String() = {"Fatura Türü", "Fatura No", "TC Kimlik No", "Vergi No", "Fatura Tarihi"}
        Dim inputs As Control() = {Me.ComboBox1, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.DateTimePicker1}
        For i As Integer = 0 To inputs.Length - 1
            Dim caption As New System.Windows.Forms.Label()
            caption.Text = captions(i)
            caption.Location = New System.Drawing.Point(12, 15 + i * 32)
            caption.Size = New System.Drawing.Size(100, 20)
            inputs(i).Location = New System.Drawing.Point(115, 12 + i * 32)
            inputs(i).Size = New System.Drawing.Size(200, 20)
            Me.Controls.Add(caption)
            Me.Controls.Add(inputs(i))
        Next
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.Items.AddRange(New Object() {RstPairingClass.FaturaTuru.KAGITFATURA, RstPairingClass.FaturaTuru.EFATURA, RstPairingClass.FaturaTuru.EARSIV})
        Me.ComboBox1.SelectedIndex = 0
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox3.Name = "TextBox3"
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.Button1.Name = "Button1"
        Me.Button1.Text = "Tamam"
        Me.Button1.Location = New System.Drawing.Point(115, 175)
        Me.Button1.Size = New System.Drawing.Size(95, 28)
        Me.Button2.Name = "Button2"
        Me.Button2.Text = "İptal"
        Me.Button2.Location = New System.Drawing.Point(220, 175)
        Me.Button2.Size = New System.Drawing.Size(95, 28)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.AcceptButton = Me.Button1
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(330, 215)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "faturaform"
        Me.Text = "Fatura Bilgileri"
    End Sub

    Private Sub faturaform_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Resetting on each Load means a reused dialog counts as unconfirmed until Button1 runs.
        faturatamam = 0
    End Sub

    Private Sub Button1_Click(sender As Object, e As System.EventArgs) Handles Button1.Click
        ' SelectedItem is an Object holding a FaturaTuru, and the assignment converts it back.
        faturaturu = ComboBox1.SelectedItem
        ' FaturaSatisGonder reads the number from the second "<1>"-separated field.
        faturano = "<1>" & TextBox1.Text
        fatturatcno = TextBox2.Text
        fatturavrgno = TextBox3.Text
        faturatarihi = DateTimePicker1.Value
        faturatamam = 1
        ' On a modal dialog, setting DialogResult closes it and makes ShowDialog return this
        ' value.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button2_Click(sender As Object, e As System.EventArgs) Handles Button2.Click
        faturatamam = 0
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
End Class
