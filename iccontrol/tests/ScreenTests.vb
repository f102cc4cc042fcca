Imports System.Reflection

Public Class StartTests
    Inherits FormTest

    <Fact>
    Public Sub Start_ReportsLicenceRefusalAndShowsSampleLines()
        ' Without Unlock the licence check fails at start, so ListBox4 lists no device while the
        ' grid keeps two sample lines.
        Assert.Contains("DllKey Hatalı", Messages())
        Assert.Empty(Find(Of ListBox)("ListBox4").Items)
        Assert.Equal(2, Find(Of DataGridView)("dataGridView1").Rows.Count)
    End Sub

    <Fact>
    Public Sub TrayExit_ClosesTheProgramAndStopsTheServer()
        ' ToolStripMenuItem1 is non-public on Form1, so reflection reaches it; its click must
        ' leave the form disposed.
        CType(GetType(Form1).GetProperty("ToolStripMenuItem1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), ToolStripMenuItem).PerformClick()
        Assert.True(form.IsDisposed)
        ' Once the server stops, a loopback connect to port 37925 finds no listener and throws
        ' SocketException.
        Assert.Throws(Of Net.Sockets.SocketException)(Sub() Call New Net.Sockets.TcpClient().Connect("127.0.0.1", 37925))
    End Sub
End Class

Public Class ScreenTests
    Inherits FormTest

    <Fact>
    Public Sub Pairing_ListsDepartmentsAndBanks()
        ' Unlock alone lists the device; only button1 pairs it and fills listBox2 with 12
        ' departments and listBox3 with 3 banks.
        Unlock()
        Assert.Equal("1-00000001-COM1", Text("ListBox4"))
        Click("button1")
        Assert.Equal(12, Find(Of ListBox)("listBox2").Items.Count)
        Assert.Equal("1  Kdv= % 1.00", Find(Of ListBox)("listBox2").Items(1))
        Assert.Equal(3, Find(Of ListBox)("listBox3").Items.Count)
        Assert.Equal(0, Find(Of ListBox)("listBox3").SelectedIndex)
    End Sub

    <Fact>
    Public Sub Lines_AddPickAndClear()
        Dim grid As DataGridView = Find(Of DataGridView)("dataGridView1")
        ' With comma as decimal separator, "7,5" becomes the Double 7.5 in cell 6 of the new third
        ' row.
        SetText("TextBox9", "7,5")
        Click("Button5")
        Assert.Equal(3, grid.Rows.Count)
        Assert.Equal(7.5, grid.Rows(2).Cells(6).Value)
        grid.CurrentCell = grid.Rows(2).Cells(0)
        ' Raising OnMouseClick stands in for a user click on row index 2; satirnotex then shows
        ' that row one-based, "3".
        Raise(grid, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0))
        Assert.Equal("3", Text("satirnotex"))
        Click("Button7")
        Assert.Equal(0, grid.Rows.Count)
    End Sub

    <Fact>
    Public Sub ReceiptSale_SendsTheLinesAndShowsTheReceipt()
        Pair()
        ' A receipt sale needs the paired device; afterwards TextBox14 shows 1,50 due and Label17
        ' that payment is awaited.
        Click("button2")
        Assert.Contains("<FisYazdirmaTamam>", Messages())
        Assert.Equal("1,50", Text("TextBox14"))
        Assert.NotEqual("", Text("TextBox4"))
        Assert.Equal("Ödeme Bekleniyor.", Text("Label17"))
        Click("Button6")
    End Sub

    <Fact>
    Public Sub InvoiceSale_GoesThroughTheDialog_AndCancelStops()
        Pair()
        ' AnswerInvoice only arms a timer; the dialog opens inside the next Click, where the timer
        ' answers it. Cancel leaves faturatamam 0, so no invoice is sent.
        AnswerInvoice("Button2")
        Click("Button14")
        Assert.DoesNotContain("<FaturaTamam>", Messages())
        AnswerInvoice("Button1")
        Click("Button14")
        Assert.Contains("<FaturaTamam>", Messages())
        ' The lines' total: 1 x 1,5 + 2 x 2,5.
        Assert.Equal("6,5", Text("TextBox14"))
        Assert.Equal("6,5", Text("TextBox12"))
        ' Paid with change and cleared, the next invoice sale shows its own total.
        SetText("TextBox12", "10")
        ' Paying 10 against 6,5 settles the sale with change; Button7 then empties the grid so
        ' only the new 7,5 line counts.
        Click("button3")
        Click("Button7")
        SetText("TextBox9", "7,5")
        Click("Button5")
        AnswerInvoice("Button1")
        Click("Button14")
        Assert.Equal("7,5", Text("TextBox14"))
        Click("Button6")
    End Sub

    ''' <summary>Answers the modal invoice dialog, with a TC number, by the given button.</summary>
    Private Sub AnswerInvoice(button As String)
        ' A Windows Forms Timer ticks on the UI thread, so it runs inside ShowDialog's message
        ' loop while Click blocks.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "faturaform")
                If dialog Is Nothing Then Return
                ' Stopping before the click keeps a later tick from answering a second dialog.
                timer.Stop()
                dialog.Controls.Find("TextBox2", False)(0).Text = "12345678901"
                CType(dialog.Controls.Find(button, False)(0), Button).PerformClick()
            End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub CashThenInstalmentCard_PayTheReceipt()
        Pair()
        Click("button2")
        ' Paying 1 cash against 1,50 leaves 0,5 due in textBox2, 1,00 paid in TextBox15 and a
        ' NAKIT row in ListView1.
        SetText("TextBox12", "1")
        Click("button3")
        Assert.Equal("1,00", Text("TextBox15"))
        Assert.Equal("NAKIT", Find(Of ListView)("ListView1").Items(0).SubItems(1).Text)
        Assert.Equal("0,5", Text("textBox2"))
        ' RadioButton2 selects the card payment, whose messages report the remaining 0,50,
        ' followed by 10, and 4 instalments.
        Find(Of RadioButton)("RadioButton2").Checked = True
        Click("button4")
        Assert.Contains(Messages(), Function(m) m.StartsWith("-OdemeOk-BANKA KARTI-0,50-10-"))
        Assert.Contains(Messages(), Function(m) m.StartsWith("TAKSIT SAYISI : 4"))
        Assert.Equal("Ödeme Tamamlandı.", Text("Label17"))
    End Sub

    <Fact>
    Public Sub ChequeVoucherAndOpenAccount_PayTheReceipt()
        Pair()
        ' Each button pays a fresh 1,50 receipt in full; the three payment messages are checked
        ' after the loop.
        For Each button As String In {"Button15", "Button16", "Button17"}
            Click("button2")
            Click(button)
            Assert.Equal("Ödeme Tamamlandı.", Text("Label17"))
        Next
        Assert.Contains("-OdemeOk-CEK-1,50-0-", Messages())
        Assert.Contains("-OdemeOk-YEMEK CEKI-1,50-0-", Messages())
        Assert.Contains("-OdemeOk-ACIK HESAP-1,50-0-", Messages())
    End Sub

    <Fact>
    Public Sub Collection_OpensACurrentAccountReceiptThatCashPays()
        Pair()
        ' Button11 opens a current-account receipt for 25, which button3 then pays in cash in
        ' full.
        SetText("tahsilattutartex", "25")
        Click("Button11")
        Click("button3")
        Assert.Contains("-OdemeOk-NAKIT-25,00-0-", Messages())
        Assert.Equal("Ödeme Tamamlandı.", Text("Label17"))
    End Sub

    <Fact>
    Public Sub Voids_PaymentsLineAndReceipt()
        Pair()
        Click("button2")
        SetText("TextBox12", "1")
        Click("button3")
        SetText("TextBox12", "0,2")
        Click("button3")
        ' Of the cash payments 1,00 and 0,20, the selected first is voided by Button13 and the
        ' remaining 0,20 by Button18.
        Find(Of ListView)("ListView1").Items(0).Selected = True
        Click("Button13")
        Assert.Contains("-OdemeiptalOk-NAKIT-1,00-0-", Messages())
        Click("Button18")
        Assert.Contains("-OdemeiptalOk-NAKIT-0,20-0-", Messages())
        Click("Button12")
        Assert.Contains("HandleErrorCode :10: 0000 : İşlem Başarılı", Messages())
        Click("Button6")
        Assert.Equal("Fiş İptal Edildi.", Text("Label17"))
    End Sub

    <Fact>
    Public Sub ReceiptCopyZReportDrawerAndPing()
        Pair()
        Click("button2")
        Click("button3")
        ' Button9 and Button8 take the last-receipt copy and Z report; Button19's reply "OK" must
        ' be the newest log entry.
        Click("Button9")
        Assert.Contains("SonFisKopya Alındı.", Messages())
        Click("Button8")
        Assert.Contains("ZRapor Alındı.", Messages())
        Click("Button10")
        Assert.Contains("HandleErrorCode :23: 0000 : İşlem Başarılı", Messages())
        Click("Button19")
        Assert.Equal("OK", Messages().Last())
    End Sub

    <Fact>
    Public Sub AmountBoxes_FilterKeysAndRestoreDefaults()
        Dim price As TextBox = Find(Of TextBox)("TextBox9")
        ' "a" is rejected while "5" and a first "," pass; Text is appended by hand because raising
        ' OnKeyPress types nothing, so the second comma meets a text that already holds one.
        For Each key As Char In "a5,"
            Dim press As New KeyPressEventArgs(key)
            Raise(price, "OnKeyPress", press)
            Assert.Equal(key = "a"c, press.Handled)
            price.Text &= key
        Next
        Dim comma As New KeyPressEventArgs(","c)
        Raise(price, "OnKeyPress", comma)
        Assert.True(comma.Handled)
        Dim instalments As TextBox = Find(Of TextBox)("TextBox3")
        ' Emptying the instalment box and releasing Backspace restores 4.
        instalments.Text = ""
        Raise(instalments, "OnKeyUp", New KeyEventArgs(Keys.Back))
        Assert.Equal("4", instalments.Text)
    End Sub
End Class
