Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Xml.XPath
Imports System.ComponentModel
Imports System.Linq
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports SuperWebSocket
Imports SuperSocket.SocketBase

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Filled by Esleme from rstclass.BankaListe. The selected index, not the text, is what
    ''' button4_Click passes to rstclass.kredi as the bank.
    ''' </summary>
    Private WithEvents listBox3 As System.Windows.Forms.ListBox
    Private WithEvents textBox2 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Column layout shared by every method here: 0 barcode, 1 name, 2, 3, 4 quantity, 5 unit type,
    ''' 6 unit price, 7 deduction, 8 free text. Cell 3 is filled but never passed to SatisEkle.
    ''' </summary>
    Private WithEvents dataGridView1 As System.Windows.Forms.DataGridView
    Private WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Private WithEvents TextBox4 As System.Windows.Forms.TextBox
    Private WithEvents TextBox5 As System.Windows.Forms.TextBox
    Private WithEvents TextBox9 As System.Windows.Forms.TextBox
    Private WithEvents TextBox10 As System.Windows.Forms.TextBox
    Private WithEvents TextBox11 As System.Windows.Forms.TextBox
    Private WithEvents TextBox12 As System.Windows.Forms.TextBox
    Private WithEvents TextBox14 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Holds the 1-based grid line number that Button12_Click cancels on the device.
    ''' </summary>
    Private WithEvents satirnotex As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Its check state is copied into rstclass.urunbarkoduyazdir on every change and again before
    ''' each sale is sent.
    ''' </summary>
    Friend WithEvents barkodcek As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Adds one test row from the price (TextBox9), the deduction (TextBox10) and the free text
    ''' (TextBox11). The texts are converted to Double implicitly, so they are parsed in the current
    ''' culture.
    ''' </summary>
    Public Sub urunekle()
        Dim tutar As Double = TextBox9.Text
        Dim kdv As Double = TextBox10.Text
        ' The string is converted to the Double 20, which goes into cell 2.
        Dim miktar As Double = "20"
        Dim addnum As Integer = dataGridView1.Rows.Add()
        dataGridView1.Rows(addnum).Cells(0).Value = "1234567891234"
        ' Rows.Count is read after Add, so the count already includes the new row.
        dataGridView1.Rows(addnum).Cells(1).Value = "Urun" + dataGridView1.Rows.Count.ToString
        dataGridView1.Rows(addnum).Cells(2).Value = miktar
        dataGridView1.Rows(addnum).Cells(3).Value = "1"
        dataGridView1.Rows(addnum).Cells(4).Value = "1"
        dataGridView1.Rows(addnum).Cells(5).Value = EItemUnitTypes.Adet
        dataGridView1.Rows(addnum).Cells(6).Value = tutar
        dataGridView1.Rows(addnum).Cells(7).Value = kdv
        dataGridView1.Rows(addnum).Cells(8).Value = TextBox11.Text
    End Sub
    ''' <summary>
    ''' Seeds the grid with two sample rows when the form loads. In a comma-decimal culture their
    ''' totals are 1 × 1,5 − 0 = 1,5 and 2 × 2,5 − 0 = 5, for 6,5 in all.
    ''' </summary>
    Public Sub urunekleilk()
        Dim addnum As Integer = dataGridView1.Rows.Add()
        dataGridView1.Rows(addnum).Cells(0).Value = "1234567891234"
        dataGridView1.Rows(addnum).Cells(1).Value = "Urun1"
        dataGridView1.Rows(addnum).Cells(2).Value = "10"
        dataGridView1.Rows(addnum).Cells(3).Value = "1"
        dataGridView1.Rows(addnum).Cells(4).Value = "1"
        dataGridView1.Rows(addnum).Cells(5).Value = EItemUnitTypes.Adet
        dataGridView1.Rows(addnum).Cells(6).Value = "1,5"
        dataGridView1.Rows(addnum).Cells(7).Value = "0"
        dataGridView1.Rows(addnum).Cells(8).Value = ""
        addnum = dataGridView1.Rows.Add()
        dataGridView1.Rows(addnum).Cells(0).Value = "1234567891234"
        dataGridView1.Rows(addnum).Cells(1).Value = "Urun2"
        dataGridView1.Rows(addnum).Cells(2).Value = "24"
        dataGridView1.Rows(addnum).Cells(3).Value = "7"
        dataGridView1.Rows(addnum).Cells(4).Value = "2"
        dataGridView1.Rows(addnum).Cells(5).Value = EItemUnitTypes.Adet
        dataGridView1.Rows(addnum).Cells(6).Value = "2,5"
        dataGridView1.Rows(addnum).Cells(7).Value = "0"
        dataGridView1.Rows(addnum).Cells(8).Value = ""
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        dataGridView1.Rows.Clear()       'fiş ürünlerini sil
        ' Resets the running total that the send handlers add to, so the next sale starts from
        ' zero.
        toplamtutar = 0
        textBox2.Text = "0"
        textBox2.Text = "0"
        TextBox14.Text = "0"
        TextBox12.Text = "0"

    End Sub

    ''' <summary>
    ''' Sends the grid to the device as a receipt. If not paired, it tries Esleme first and stops if
    ''' pairing fails.
    ''' </summary>
    Private Sub button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            If Esleme() = False Then
                Exit Sub
            End If
        End If
        rstclass.urunbarkoduyazdir = barkodcek.CheckState
        rstclass.SatisClear()
        For i As Integer = 0 To dataGridView1.RowCount - 1 Step 1
            ' Rows with an empty or unset name are skipped, both here and in the total loop below.
            If dataGridView1.Rows(i).Cells(1).Value <> "" Then
                rstclass.SatisEkle(dataGridView1.Rows(i).Cells(0).Value, dataGridView1.Rows(i).Cells(1).Value, dataGridView1.Rows(i).Cells(2).Value, dataGridView1.Rows(i).Cells(4).Value, dataGridView1.Rows(i).Cells(5).Value, dataGridView1.Rows(i).Cells(6).Value, dataGridView1.Rows(i).Cells(7).Value, dataGridView1.Rows(i).Cells(8).Value)
            End If
        Next

        Dim temp As String = ""
        ' SatisGonder returns "" on success, and any other text is an error to show.
        temp = rstclass.SatisGonder()
        If temp <> "" Then

            MsgBox(temp)
        Else
            For i As Integer = 0 To dataGridView1.RowCount - 1 Step 1
                If dataGridView1.Rows(i).Cells(1).Value <> "" Then
                    ' Each line adds quantity × unit price − deduction (cells 4, 6 and 7),
                    ' accumulating onto toplamtutar rather than replacing it.
                    toplamtutar = toplamtutar + (dataGridView1.Rows(i).Cells(4).Value * dataGridView1.Rows(i).Cells(6).Value - dataGridView1.Rows(i).Cells(7).Value)
                End If
            Next

        End If

    End Sub
    ''' <summary>
    ''' Invoice path: it builds the sale the same way as button2_Click, then asks for the invoice
    ''' fields in faturaform before sending with FaturaSatisGonder.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            If Esleme() = False Then
                Exit Sub
            End If
        End If
        rstclass.SatisClear()
        For i As Integer = 0 To dataGridView1.RowCount - 1 Step 1
            If dataGridView1.Rows(i).Cells(1).Value <> "" Then
                rstclass.SatisEkle(dataGridView1.Rows(i).Cells(0).Value, dataGridView1.Rows(i).Cells(1).Value, dataGridView1.Rows(i).Cells(2).Value, dataGridView1.Rows(i).Cells(4).Value, dataGridView1.Rows(i).Cells(5).Value, dataGridView1.Rows(i).Cells(6).Value, dataGridView1.Rows(i).Cells(7).Value, dataGridView1.Rows(i).Cells(8).Value)
            End If
        Next
        faturaform.ShowDialog()
        faturaform.Dispose()
        Dim temp As String = ""
        ' With faturatamam at 0 nothing is sent, and the lines loaded into rstclass above stay
        ' there.
        If faturatamam = 0 Then Exit Sub
        temp = rstclass.FaturaSatisGonder(faturaturu, faturano, fatturatcno, fatturavrgno, faturatarihi)
        If temp <> "" Then
            MsgBox(temp)
        Else
            For i As Integer = 0 To dataGridView1.RowCount - 1 Step 1
                If dataGridView1.Rows(i).Cells(1).Value <> "" Then
                    toplamtutar = toplamtutar + (dataGridView1.Rows(i).Cells(4).Value * dataGridView1.Rows(i).Cells(6).Value - dataGridView1.Rows(i).Cells(7).Value)
                End If
            Next
            ' The new total is written to all three amount boxes, so the cash, other-payment and
            ' card buttons start from it.
            textBox2.Text = toplamtutar
            TextBox14.Text = toplamtutar
            TextBox12.Text = toplamtutar
        End If

    End Sub

    Private Sub button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        ' Pays the TextBox12 amount in cash. The outcome arrives through rstclass events, not
        ' here.
        If rstclass.Nakit(TextBox12.Text) Then

        End If

    End Sub

    Private Sub button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        ' Index -1 means no bank is selected. The socket path uses the same -1 check in
        ' kreditutar.
        If listBox3.SelectedIndex = -1 Then
            MsgBox("Banka Seçiniz.")
        Else
            ' The checked radio button picks the charge kind, with textBox2 as the amount and
            ' TextBox3 as the last argument.
            If RadioButton1.Checked Then
                rstclass.kredi(listBox3.SelectedIndex, textBox2.Text, cekimturu.Satıs, TextBox3.Text)
            End If
            If RadioButton2.Checked Then
                rstclass.kredi(listBox3.SelectedIndex, textBox2.Text, cekimturu.TaksitliSatis, TextBox3.Text)
            End If
            If RadioButton3.Checked Then
                rstclass.kredi(listBox3.SelectedIndex, textBox2.Text, cekimturu.CihazTanimli, TextBox3.Text)

            End If
            If RadioButton4.Checked Then
                rstclass.kredi(listBox3.SelectedIndex, textBox2.Text, cekimturu.Puan, TextBox3.Text)

            End If
        End If

    End Sub

    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        If rstclass.Satisiptal Then
        End If

    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        ' Runs the named ECR operation with the password from inc_sys.ini, or "0000" by default.
        rstclass.Okcislem(ecrpassword, "ZRapor", "")
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        ' The argument is built as "(#)" + ZNo + "(#)" + FNo from the boxes FisBilgileriEvent
        ' fills. For example, Z 12 and F 34 give "(#)12(#)34".
        rstclass.Okcislem(ecrpassword, "SonFisKopya", "(#)" & TextBox5.Text & "(#)" & TextBox4.Text)
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        rstclass.CekmeceAc()
    End Sub

    ''' <summary>
    ''' Cancels the payment whose number is in the first column of the selected ListView1 row. Any
    ''' exception is swallowed, including having no row selected.
    ''' </summary>
    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            If rstclass.odemeiptali(ListView1.SelectedItems.Item(0).Text) Then

            End If
        Catch
        End Try

    End Sub

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        Try
            ' Iterates over a copied list, so if ListView1 is cleared or refilled during the loop
            ' the items iterated do not change. The first exception ends the loop.
            For Each item As ListViewItem In ListView1.Items.Cast(Of ListViewItem)().ToList()
                If rstclass.odemeiptali(item.Text) Then

                End If
            Next
        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Buttons 15–17 differ only in the DigerOdeme kind, and each pays the TextBox14 amount.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        If rstclass.DigerOdeme(TextBox14.Text, DigerOdemeTuru.PAYMENT_CEK, "") Then

        End If
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        If rstclass.DigerOdeme(TextBox14.Text, DigerOdemeTuru.PAYMENT_YEMEKCEKI, "") Then
        End If

    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        If rstclass.DigerOdeme(TextBox14.Text, DigerOdemeTuru.PAYMENT_ACIK_HESAP, "") Then
        End If
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        If rstclass.CihazEsleme = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            Exit Sub
        End If
        satirnotex.Text = dataGridView1.SelectedCells(0).RowIndex + 1
        If satirnotex.Text = 0 Or satirnotex.Text = "" Then Exit Sub
        If IsNumeric(satirnotex.Text) = False Then Exit Sub
        ' The line number comes from the first selected cell, so selecting a row is what chooses
        ' the line to cancel.
        rstclass.Satiriptal(CInt(satirnotex.Text))
    End Sub

    Private Sub dataGridView1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        satirnotex.Text = dataGridView1.SelectedCells(0).RowIndex + 1
    End Sub

    ''' <summary>
    ''' Keeps the device flag in step with the check box as soon as it changes.
    ''' </summary>
    Private Sub barkodcek_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles barkodcek.CheckedChanged
        rstclass.urunbarkoduyazdir = barkodcek.CheckState
    End Sub

    Private Sub Label16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub TextBox12_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' An emptied box is reset to "0" so later numeric conversions do not meet "".
    ''' </summary>
    Private Sub TextBox12_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If TextBox12.Text = "" Then TextBox12.Text = "0"
    End Sub

    Private Sub textBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TextBox9_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TextBox9_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' And binds tighter than Or. A key is rejected if it is neither backspace, a digit nor a
        ' comma, or if it is a comma while the text already has one at an index above 0.
        If (e.KeyChar <> ChrW(Keys.Back)) And "0123456789,".IndexOf(e.KeyChar) = -1 Or (e.KeyChar = "," And TextBox9.Text.IndexOf(",") > 0) Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox10_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TextBox10_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If (e.KeyChar <> ChrW(Keys.Back)) And "0123456789,".IndexOf(e.KeyChar) = -1 Or (e.KeyChar = "," And TextBox10.Text.IndexOf(",") > 0) Then
            e.Handled = True
        End If
    End Sub

    Private Sub satirnotex_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles satirnotex.TextChanged

    End Sub

    Private Sub satirnotex_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles satirnotex.KeyPress
        ' Accepts only the digits 1–9 and backspace, and refuses anything else once the text is
        ' three characters long. Line numbers therefore run from 1 to 999.
        If (e.KeyChar <> ChrW(Keys.Back)) And "123456789".IndexOf(e.KeyChar) = -1 Or (satirnotex.Text.Length = 3 And e.KeyChar <> ChrW(Keys.Back)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub TextBox3_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub TextBox3_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Same rule as satirnotex with a two-character cap, so the value stays between 1 and 99.
        If (e.KeyChar <> ChrW(Keys.Back)) And "123456789".IndexOf(e.KeyChar) = -1 Or (TextBox3.Text.Length = 2 And e.KeyChar <> ChrW(Keys.Back)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub textBox2_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If textBox2.Text = "" Then textBox2.Text = "0"
    End Sub

    Private Sub TextBox9_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If TextBox9.Text = "" Then TextBox9.Text = "0"
    End Sub

    Private Sub TextBox3_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Unlike the amount boxes, an emptied TextBox3 defaults to "4".
        If TextBox3.Text = "" Then TextBox3.Text = "4"
    End Sub

    Private Sub TextBox10_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If TextBox10.Text = "" Then TextBox10.Text = "0"
    End Sub

    ''' <summary>
    ''' An emptied line number falls back to 1, matching the smallest value the key filter allows.
    ''' </summary>
    Private Sub satirnotex_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles satirnotex.KeyUp
        If satirnotex.Text = "" Then satirnotex.Text = "1"
    End Sub

    Private Sub satirnotex_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles satirnotex.GotFocus

    End Sub

    ''' <summary>
    ''' Selecting all on click lets a new value overwrite the old one in a single typing step.
    ''' </summary>
    Private Sub satirnotex_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles satirnotex.Click
        satirnotex.Focus()
        satirnotex.SelectAll()
    End Sub

    Private Sub TextBox12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TextBox12.Focus()
        TextBox12.SelectAll()
    End Sub

    Private Sub textBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        textBox2.Focus()
        textBox2.SelectAll()
    End Sub

    Private Sub TextBox9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TextBox9.Focus()
        TextBox9.SelectAll()
    End Sub

    Private Sub TextBox10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TextBox10.Focus()
        TextBox10.SelectAll()

    End Sub

    Private Sub TextBox3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        TextBox3.Focus()
        TextBox3.SelectAll()
    End Sub

    Private Sub Supersc_NewSessionConnected(session As WebSocketSession) Handles Supersc.NewSessionConnected
        ' Socket events arrive on a server thread, so the call is re-queued on the window thread
        ' with the same arguments and this invocation returns.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of WebSocketSession)(AddressOf Supersc_NewSessionConnected), session)
            Return
        End If
        ' Only the most recent session is kept. A new connection replaces it, and every later Send
        ' goes to that client.
        Superscsession = session
        Try
            NotifyIcon1.Icon = My.Resources.yk_con
        Catch
            ErrorLog("5:" + Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' The stored session is left in place when it closes. Only the tray icon changes.
    ''' </summary>
    Private Sub Supersc_SessionClosed(ByVal session As WebSocketSession, ByVal value As CloseReason) Handles Supersc.SessionClosed
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of WebSocketSession, CloseReason)(AddressOf Supersc_SessionClosed), session, value)
            Return
        End If
        Try
            NotifyIcon1.Icon = My.Resources.yk_off
        Catch
            ErrorLog("6:" + Err.Description)
        End Try

    End Sub
    ''' <summary>
    ''' Messages are "Tag|field|…". Each If tests the first field on its own, and a message with too
    ''' few fields throws, which is caught below and logged as "7:".
    ''' </summary>
    Private Sub Supersc_NewMessageReceived(ByVal session As WebSocketSession, ByVal value As String) Handles Supersc.NewMessageReceived
        If Me.InvokeRequired Then
            Me.BeginInvoke(New Action(Of WebSocketSession, String)(AddressOf Supersc_NewMessageReceived), session, value)
            Return
        End If

        Try
            If Split(value, "|")(0) = "Start" Then
                rstclass.Start()
            End If

            If Split(value, "|")(0) = "esleme" Then
                ' The second field is converted to the UInt32 interface number. Non-numeric text
                ' throws and is logged as "7:".
                Eslemesocket(Split(value, "|")(1))

            End If

            If Split(value, "|")(0) = "satis" Then
                satis(value)

            End If
            If Split(value, "|")(0) = "fatsatis" Then
                fatsatis(value)

            End If

            If Split(value, "|")(0) = "fisiptal" Then
                fisiptali()
            End If

            If Split(value, "|")(0) = "Nakit" Then
                nakittutar(value)
            End If

            If Split(value, "|")(0) = "Kredi" Then
                kreditutar(value)
            End If

            If Split(value, "|")(0) = "CariHesapTahsilat" Then
                CariHesapTahsilat(value)
            End If
            If Split(value, "|")(0) = "Ping" Then
                rstclass.Ping()
            End If
            If Split(value, "|")(0) = "FisKopya" Then
                If rstclass.CihazEsleme = False Then
                    NotifyIcon1.Icon = My.Resources.yk_off
                    Exit Sub
                End If
                ' "FisKopya|Z|F" produces the same "(#)Z(#)F" argument as Button9_Click.
                rstclass.Okcislem(ecrpassword, "SonFisKopya", "(#)" & Split(value, "|")(1) & "(#)" & Split(value, "|")(2))
            End If

            If Split(value, "|")(0) = "ZRapor" Then
                If rstclass.CihazEsleme = False Then
                    NotifyIcon1.Icon = My.Resources.yk_off
                    Exit Sub
                End If
                rstclass.Okcislem(ecrpassword, "ZRapor", "")
            End If
            If Split(value, "|")(0) = "Cekmeceac" Then
                If rstclass.CihazEsleme = False Then
                    NotifyIcon1.Icon = My.Resources.yk_off
                    Exit Sub
                End If
                rstclass.CekmeceAc()
            End If

            If Split(value, "|")(0) = "DigerOdeme" Then
                If rstclass.CihazEsleme = False Then
                    NotifyIcon1.Icon = My.Resources.yk_off
                    Exit Sub
                End If
                ' Field order is tag, payment kind, amount, extra text. DigerOdeme's first two
                ' arguments are therefore fields 2 and 1.
                rstclass.DigerOdeme(Split(value, "|")(2), Split(value, "|")(1), Split(value, "|")(3))
            End If
            ' Non-numeric text is dropped without a reply to the client.
            If Split(value, "|")(0) = "Satiriptal" Then
                If IsNumeric(Split(value, "|")(1)) = False Then Exit Sub
                rstclass.Satiriptal(Split(value, "|")(1))
            End If
            If Split(value, "|")(0) = "Odemeiptal" Then
                ' The client is told before the cancel starts. It gets a second message only if
                ' the cancel returns False or throws.
                Superscsession.Send("Message|" + Split(value, "|")(1) + "-Nolu Ödeme İptal Ediliyor." + "|")
                Try

                    If Not rstclass.odemeiptali(Split(value, "|")(1)) Then
                        Superscsession.Send("Message|" + Split(value, "|")(1) + "Nolu Ödeme İptal Eilemedi." + "|")

                    End If

                Catch
                    ErrorLog("13:" + Err.Description)
                    Superscsession.Send("Message|" + Split(value, "|")(1) + "Nolu Ödeme İptal Eilemedi." + "|")
                End Try
            End If
        Catch
            ErrorLog("7:" + Err.Description)
        End Try


    End Sub
End Class
