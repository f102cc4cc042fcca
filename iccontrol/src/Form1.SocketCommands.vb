Imports SuperWebSocket
Imports SuperSocket.SocketBase
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sub-command dispatcher for "satis|Command|…", driving the same SatisClear, SatisEkle and
    ''' SatisGonder sequence as button2_Click. When the device is not paired only the icon changes,
    ''' and the command still runs.
    ''' </summary>
    Sub satis(ByVal data As String)
        Try
            If rstclass.CihazEsleme = False Then NotifyIcon1.Icon = My.Resources.yk_off
            If Split(data, "|")(1) = "urunbarkoduyazdir" Then
                ' Only "1" turns the flag on. Any other value turns it off.
                If Split(data, "|")(2) = "1" Then rstclass.urunbarkoduyazdir = True Else rstclass.urunbarkoduyazdir = False
            End If
            If Split(data, "|")(1) = "SatisClear" Then Call rstclass.SatisClear()
            If Split(data, "|")(1) = "Alt_Mesaj1Barkod" Then rstclass.Alt_Mesaj1Barkod = Split(data, "|")(2)
            If Split(data, "|")(1) = "Alt_Mesaj2" Then rstclass.Alt_Mesaj2 = Split(data, "|")(2)
            If Split(data, "|")(1) = "Alt_Mesaj3" Then rstclass.Alt_Mesaj3 = Split(data, "|")(2)
            If Split(data, "|")(1) = "Alt_Mesaj4" Then rstclass.Alt_Mesaj4 = Split(data, "|")(2)
            If Split(data, "|")(1) = "Alt_Mesaj5" Then rstclass.Alt_Mesaj5 = Split(data, "|")(2)
            ' "satis|SatisEkle|" takes eight fields, in the grid's order of columns 0, 1, 2, 4, 5,
            ' 6, 7 and 8 as button2_Click passes them.
            If Split(data, "|")(1) = "SatisEkle" Then rstclass.SatisEkle(Split(data, "|")(2), Split(data, "|")(3), Split(data, "|")(4), Split(data, "|")(5), Split(data, "|")(6), Split(data, "|")(7), Split(data, "|")(8), Split(data, "|")(9))
            If Split(data, "|")(1) = "SatisGonder" Then
                Dim message As String = ""
                message = rstclass.SatisGonder()
                ' The reply is "satisok|" on success, or "Message|text|" carrying SatisGonder's
                ' error.
                If message <> "" Then
                    Superscsession.Send("Message|" & message & "|")
                Else
                    Superscsession.Send("satisok|")
                End If
            End If

        Catch
            ErrorLog("8:" & Err.Description)
            ' Any exception, including a missing field, is both logged and reported to the client
            ' as a message.
            Superscsession.Send("Message|" & Err.Description & "|")
        End Try
    End Sub
    ''' <summary>
    ''' Same dispatcher as satis, except that SatisGonder sends an invoice.
    ''' </summary>
    Sub fatsatis(ByVal data As String)
        Try
            If rstclass.CihazEsleme = False Then NotifyIcon1.Icon = My.Resources.yk_off
            If Split(data, "|")(1) = "urunbarkoduyazdir" Then
                If Split(data, "|")(2) = "1" Then rstclass.urunbarkoduyazdir = True Else rstclass.urunbarkoduyazdir = False
            End If
            If Split(data, "|")(1) = "SatisClear" Then Call rstclass.SatisClear()
            If Split(data, "|")(1) = "Alt_Mesaj1Barkod" Then rstclass.Alt_Mesaj1Barkod = Split(data, "|")(2)
            If Split(data, "|")(1) = "Alt_Mesaj2" Then rstclass.Alt_Mesaj2 = Split(data, "|")(2)
            If Split(data, "|")(1) = "Alt_Mesaj3" Then rstclass.Alt_Mesaj3 = Split(data, "|")(2)
            If Split(data, "|")(1) = "Alt_Mesaj4" Then rstclass.Alt_Mesaj4 = Split(data, "|")(2)
            If Split(data, "|")(1) = "Alt_Mesaj5" Then rstclass.Alt_Mesaj5 = Split(data, "|")(2)
            If Split(data, "|")(1) = "SatisEkle" Then rstclass.SatisEkle(Split(data, "|")(2), Split(data, "|")(3), Split(data, "|")(4), Split(data, "|")(5), Split(data, "|")(6), Split(data, "|")(7), Split(data, "|")(8), Split(data, "|")(9))
            If Split(data, "|")(1) = "SatisGonder" Then
                Dim message As String = ""
                ' Fields 2–6 map, in order, onto the five invoice values that Button14_Click takes
                ' from faturaform.
                message = rstclass.FaturaSatisGonder(Split(data, "|")(2), Split(data, "|")(3), Split(data, "|")(4), Split(data, "|")(5), Split(data, "|")(6))
                If message <> "" Then
                    Superscsession.Send("Message|" & message & "|")
                Else
                    Superscsession.Send("satisok|")
                End If
            End If

        Catch
            ErrorLog("9:" & Err.Description)
            Superscsession.Send("Message|" & Err.Description & "|")
        End Try
    End Sub
    Sub CariHesapTahsilat(ByVal data As String)
        Try
            If rstclass.CihazEsleme = False Then NotifyIcon1.Icon = My.Resources.yk_off
            ' Expects six fields after the tag, in the same order as the sample values passed by
            ' Button11_Click. A shorter message throws and is logged.
            If rstclass.CariHesapTahsilat(Split(data, "|")(1), Split(data, "|")(2), Split(data, "|")(3), Split(data, "|")(4), Split(data, "|")(5), Split(data, "|")(6)) Then
            End If
        Catch
            ErrorLog("CariHesapTahsilat:" & Err.Description)
        End Try
    End Sub
    ''' <summary>
    ''' Cancels the current receipt only when paired. The UI is reset by FisiptalEvent, not here.
    ''' </summary>
    Sub fisiptali()
        Try
            If rstclass.CihazEsleme = False Then
                NotifyIcon1.Icon = My.Resources.yk_off
                Exit Sub
            End If
            If rstclass.Satisiptal() Then
            End If

        Catch
            ErrorLog("10:" & Err.Description)
        End Try
    End Sub
    Sub nakittutar(ByVal data As String)
        Try
            If rstclass.CihazEsleme = False Then
                NotifyIcon1.Icon = My.Resources.yk_off
                Exit Sub
            Else
                ' Field 1 is the cash amount, as TextBox12 is for button3_Click.
                If rstclass.Nakit(Split(data, "|")(1)) Then
                End If
            End If
        Catch
            ErrorLog("11:" & Err.Description)
        End Try
    End Sub
    Sub kreditutar(ByVal data As String)
        Try
            If rstclass.CihazEsleme = False Then
                NotifyIcon1.Icon = My.Resources.yk_off
                Exit Sub
            Else
                ' The text is compared with -1 as a number, the socket form of an unselected bank.
                ' Non-numeric text throws and is logged as "12:".
                If Split(data, "|")(1) = -1 Then
                    Superscsession.Send("Message|Banka Seçiniz." & "|")
                    Exit Sub
                End If
                ' Message order is bank index, kind, amount, last argument, for example
                ' "Kredi|0|kind|150|3". That is why fields 3 and 2 are swapped in the call.
                rstclass.kredi(Split(data, "|")(1), Split(data, "|")(3), Split(data, "|")(2), Split(data, "|")(4))
            End If
        Catch
            ErrorLog("12:" & Err.Description)
        End Try
    End Sub

    ''' <summary>
    ''' Container for designer-created components. Dispose releases it together with the form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    Private WithEvents listBox1 As System.Windows.Forms.ListBox
    Private WithEvents tahsilattutartex As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Test collection: copies one amount into all three total boxes, then sends fixed sample
    ''' details with it.
    ''' </summary>
    Private Sub Button11_Click(sender As System.Object, e As System.EventArgs) Handles Button11.Click
        TextBox14.Text = tahsilattutartex.Text
        TextBox12.Text = tahsilattutartex.Text
        textBox2.Text = tahsilattutartex.Text
        If rstclass.CariHesapTahsilat("Deneme Musteri", "12345678901", "12345678901", "Belge NO 1", "29.01.2024", tahsilattutartex.Text) Then
        End If
    End Sub
    Private Sub Button19_Click(sender As System.Object, e As System.EventArgs) Handles Button19.Click
        ' Shows the Ping result in the message list.
        Me.listBox1.Items.Add(rstclass.Ping())
    End Sub
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (Not components Is Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
