Imports System.Collections.Concurrent
Imports System.Reflection
Imports WebSocketSharp

''' <summary>Socket mode (Start=1): a WebSocket client on this machine drives Form1.</summary>
Public Class SocketTests
    Inherits FormTest

    ''' <summary>
    ''' Every test in the class talks to the form through this one fixed local connection, which the
    ''' constructor opens.
    ''' </summary>
    Private ReadOnly client As New WebSocket("ws://127.0.0.1:37925")
    ''' <summary>
    ''' The OnMessage handler fills this queue off the test thread, so it is a concurrent queue; Ask
    ''' drains it on the test thread.
    ''' </summary>
    Private ReadOnly answers As New ConcurrentQueue(Of String)

    Public Sub New()
        MyBase.New("1")
        ' The handler is attached before Connect, so it already captures any answer sent as soon
        ' as the socket opens.
        AddHandler client.OnMessage, Sub(s, e) answers.Enqueue(e.Data)
        client.Connect()
    End Sub

    ''' <summary>Sends a command and collects the answers until one starts with the expected text.</summary>
    Private Function Ask(command As String, expected As String) As String()
        Dim ignored As String = Nothing
        ' Stale answers, such as those to an earlier fire-and-forget Send, are dropped so they
        ' cannot match this command's expected prefix.
        While answers.TryDequeue(ignored)
        End While
        client.Send(command)
        Dim seen As New List(Of String)
        ' The loop ends on the first answer starting with the expected text or after ten seconds;
        ' on a timeout, the assert below reports every answer that did arrive.
        Dim until As Date = Now.AddSeconds(10)
        While Not seen.Any(Function(a) a.StartsWith(expected)) AndAlso Now < until
            Dim answer As String = Nothing
            ' With nothing queued, DoEvents pumps this thread's message loop so the form can
            ' handle the command and reply while the test waits.
            If answers.TryDequeue(answer) Then seen.Add(answer) Else Application.DoEvents()
        End While
        Assert.True(seen.Any(Function(a) a.StartsWith(expected)), command & " -> " & String.Join(" ; ", seen))
        ' All collected answers are returned, not only the match, so callers can search earlier
        ' lines such as receipt totals or numbers.
        Return seen.ToArray()
    End Function

    Private Shadows Sub Pair()
        Unlock()
        Ask("esleme|1", "EslemeOk|")
    End Sub

    ''' <summary>The tray icon's colour, once it has the expected green (or after 5 seconds).</summary>
    Private Function TrayColor(green As Integer) As System.Drawing.Color
        ' NotifyIcon1 is not public on Form1, so reflection reads it from the test's form
        ' instance.
        Dim tray As NotifyIcon = CType(GetType(Form1).GetProperty("NotifyIcon1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), NotifyIcon)
        Dim until As Date = Now.AddSeconds(5)
        ' This polls the green channel of the icon's top-left pixel until it equals the wanted
        ' value or five seconds pass; the caller's assert then exposes a timeout.
        While tray.Icon.ToBitmap().GetPixel(0, 0).G <> green AndAlso Now < until
            Application.DoEvents()
        End While
        Return tray.Icon.ToBitmap().GetPixel(0, 0)
    End Function

    <Fact>
    Public Sub Start_AnswersTheLicenceRefusal_ThenTheDeviceList()
        ' Before Unlock, Start is answered with the licence refusal; after Unlock, the same
        ' command returns the device list.
        Ask("Start|", "Message|DllKey Hatalı|")
        Unlock()
        Ask("Start|", "CihazList|1-00000001-COM1|")
    End Sub

    <Fact>
    Public Sub Esleme_SendsTheListsOrAnError()
        Unlock()
        ' Pairing with device 0 draws the no-device alert, while pairing with 1 succeeds.
        Ask("esleme|0", "AlertMessage|Cihaz Seçilmedi.|")
        Dim threads As New List(Of Integer)
        ' This records the thread of each MesajEvent raised while pairing.
        AddHandler Rst().MesajEvent, Sub(m) threads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
        Dim lists As String() = Ask("esleme|1", "EslemeOk|")
        ' The distinct thread ids must be exactly the test thread, so the check also fails if the
        ' event never fired.
        Assert.Equal({Threading.Thread.CurrentThread.ManagedThreadId}, threads.Distinct())
        Assert.Contains("DepartmanList|1  Kdv= % 1.00|", lists)
        Assert.Contains("BankaList|ORNEK BANK  #10#1001#1#1#TYPE_ODEME#|", lists)
    End Sub

    <Fact>
    Public Sub Sale_CashAndCard_WithAPaymentVoided()
        Pair()
        ' These Sends are not awaited, and the next Ask discards their answers.
        client.Send("satis|SatisClear")
        client.Send("satis|SatisEkle|8690000000001|Urun|1|2|0|1,5|0|")
        Assert.Contains("FisBilgileri|TotalReceiptAmount|3,00|", Ask("satis|SatisGonder", "satisok|"))
        Assert.Contains(Ask("Nakit|1", "OdemeListesi|0|NAKIT|"), Function(a) a.StartsWith("FisBilgileri|PaymentWait|"))
        ' Voiding payment 0 lets the next cash payment leave the receipt waiting again.
        Ask("Odemeiptal|0", "Message|-OdemeiptalOk-NAKIT-1,00-0-|")
        Ask("Nakit|1", "FisBilgileri|PaymentWait|")
        ' Bank index -1 draws the bank-selection message, and index 0 completes the payment.
        Ask("Kredi|-1|1|2|0", "Message|Banka Seçiniz.|")
        Ask("Kredi|0|1|2|0", "FisBilgileri|PaymentOk|")
    End Sub

    <Fact>
    Public Sub LineVoidAndReceiptVoid()
        Pair()
        client.Send("satis|SatisEkle|1|A|1|1|0|1|0|")
        client.Send("satis|SatisEkle|1|B|2|1|0|2|0|")
        Ask("satis|SatisGonder", "satisok|")
        Assert.Contains("FisBilgileri|TotalReceiptAmount|2,00|", Ask("Satiriptal|1", "FisBilgileri|PaymentWait|"))
        Ask("fisiptal", "Fisiptal|")
    End Sub

    <Fact>
    Public Sub InvoiceSale_NeedsATcOrTaxNumber()
        Pair()
        client.Send("fatsatis|SatisClear")
        client.Send("fatsatis|SatisEkle|1|A|1|1|0|10|0|")
        ' An empty TC and tax number is refused, while the next call supplies an eleven-digit
        ' number in the same field.
        Ask("fatsatis|SatisGonder|2|<1>A1|||16.12.2026", "Message|Müşteri TC Kimlik No yada Vergi Kimlik No Gerekli.|")
        Ask("fatsatis|SatisGonder|2|<1>A1|12345678901||16.12.2026", "satisok|")
        Ask("fisiptal", "Fisiptal|")
    End Sub

    <Fact>
    Public Sub OtherPaymentAndCurrentAccountCollection()
        Pair()
        client.Send("satis|SatisEkle|1|A|1|1|0|10|0|")
        Ask("satis|SatisGonder", "satisok|")
        Ask("DigerOdeme|12|10|", "Message|-OdemeOk-CEK-10,00-0-|")
        client.Send("CariHesapTahsilat|Musteri|12345678901||B1|16.12.2026|25")
        Ask("Nakit|25", "Message|-OdemeOk-NAKIT-25,00-0-|")
    End Sub

    <Fact>
    Public Sub ReportsDrawerAndPing()
        Pair()
        client.Send("satis|SatisEkle|1|A|1|1|0|1|0|")
        Dim receipt As String() = Ask("satis|SatisGonder", "satisok|")
        ' The Z and receipt numbers are the third |-separated field of the SatisGonder answers and
        ' feed FisKopya.
        Dim z As String = receipt.First(Function(a) a.StartsWith("FisBilgileri|ZNo|")).Split("|"c)(2)
        Dim f As String = receipt.First(Function(a) a.StartsWith("FisBilgileri|FNo|")).Split("|"c)(2)
        Ask("Nakit|1", "FisBilgileri|PaymentOk|")
        Ask("FisKopya|" & z & "|" & f, "Message|SonFisKopya Alındı.|")
        Ask("ZRapor", "Message|ZRapor Alındı.|")
        ' A success message is not expected here, only an answer starting with this error-code
        ' text.
        Ask("Cekmeceac", "Message|HandleErrorCode :23: 0000")
        Ask("Ping", "Message|Ping_Ok|")
    End Sub

    <Fact>
    Public Sub TrayIcon_FollowsTheConnection()
        ' The expected green is 90 before pairing, 160 once paired and 128 after the client
        ' closes.
        Assert.Equal(90, TrayColor(90).G)
        Pair()
        Assert.Equal(160, TrayColor(160).G)
        client.Close()
        Assert.Equal(128, TrayColor(128).G)
    End Sub
End Class
