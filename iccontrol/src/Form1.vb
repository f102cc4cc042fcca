' Drives a fiscal cash register through the rstclass wrapper and reports the device's events
' either to this window or to a local WebSocket client. Form1_Load reads settings from
' inc_sys.ini, sets the device identity and receipt texts, starts a WebSocket server on loopback
' port 37925 and then starts the device. The starttype field, read once at load, picks the path in
' every handler: with "1" the window is hidden and each event goes out over Superscsession as a
' pipe-separated text command; otherwise it fills the form's controls or shows message boxes.
' Esleme and Eslemesocket pair with a device for the two modes.
Partial Public Class Form1
    Inherits Form

    Private WithEvents rstclass As New RstPairingClass
    Public WithEvents Supersc As New SuperWebSocket.WebSocketServer
    ''' <summary>
    ''' Mode switch read from the Start key. "1" means headless socket mode, and any other value,
    ''' including the default "0" or an empty key, means the window mode.
    ''' </summary>
    Private starttype As String = "0"
    ''' <summary>
    ''' Running sale total. The cancel and payment-complete paths reset it to 0.
    ''' </summary>
    Private toplamtutar As Double = 0
    ''' <summary>
    ''' Falls back to "0000" when the ecrpass key is empty.
    ''' </summary>
    Private ecrpassword As String = "0000"
    Dim icn As New NotifyIcon
    ''' <summary>
    ''' The session through which every socket-mode message in this form is sent.
    ''' </summary>
    Dim Superscsession As New SuperWebSocket.WebSocketSession

    Private listBox2 As ListBox
    Private TextBox6 As TextBox
    Private TextBox7 As TextBox
    Private TextBox8 As TextBox
    Friend WithEvents ListView1 As ListView
    Private Label17 As Label
    Private ListBox4 As ListBox
    Private TextBox15 As TextBox
    Friend WithEvents NotifyIcon1 As NotifyIcon

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs when the window closes, including through the tray menu item, so the socket server is
    ''' stopped before its resources are released.
    ''' </summary>
    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Supersc.Stop()
        Supersc.Dispose()
    End Sub


    Private Sub Form1_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Turns off the exception WinForms raises when a control is touched from a thread other
        ' than the one that created it. The socket server's events are passed on to this window's
        ' thread (Supersc_... handlers), so the rstclass handlers below write to controls from it.
        Form1.CheckForIllegalCrossThreadCalls = False
        rstclass.DllKey = "YOUR_DLL_KEY"
        '---BASVURU FORMUNDAN ALACAGINIZ UNIXTIME KEY 30 HANELI SAYI OLMAK ZORUNDADIR----
        rstclass.szExternalDeviceBrand = "INGENICO" '--YAZAR KASANIZIN MARKASI--
        rstclass.szExternalDeviceModel = "IWE280" '--YAZAR KASA MODELI--
        rstclass.szExternalDeviceSerialNumber = "12344567-55" '--YAZAR KASA SERI NO--
        rstclass.szEcrSerialNumber = "YOUR_ECR_ID" '--PROGRAMUN ID NUMARASI --
        rstclass.szProcOrderNumber = "000001" '--SIRA NO (6 HANE) --
        rstclass.szProcDate = "200420" '--200223--
        rstclass.szProcTime = "144200"

        Try
            ' An empty Limit value gives 6500. If the read or the assignment throws, for example
            ' on a non-numeric value, the Catch also sets 6500.
            Dim lim As String = ReadINI("sys", "Limit", Application.StartupPath + "\inc_sys.ini")
            If lim = "" Then
                rstclass.FisLimiti = 6500
            Else
                rstclass.FisLimiti = lim
            End If
        Catch
            rstclass.FisLimiti = 6500
        End Try

        rstclass.Alt_Mesaj1Barkod = "POS1000000000123" '--MESAJ1 varsa --
        rstclass.Alt_Mesaj2 = "Teşekkür Ederiz" '-- MESAJ2 varsa --
        rstclass.Alt_Mesaj3 = "İade İşlemlerinde Bu Fişi Yanınızda Bulundurunuz." '-- MESAJ3 varsa --
        rstclass.Alt_Mesaj5 = "Kasiyer: Deniz" '-- MESAJ5 varsa --
        rstclass.RstlogKayit = False

        ' The tray icon shows "off" until a pairing succeeds, and both pairing functions set it
        ' back to off when they fail.
        NotifyIcon1.Icon = My.Resources.yk_off

        logflag = ReadINI("sys", "Log", Application.StartupPath + "\inc_sys.ini")
        starttype = ReadINI("sys", "Start", Application.StartupPath + "\inc_sys.ini")
        ' The key is read twice, once for the test and once for the value. An empty result keeps
        ' "0000".
        If ReadINI("sys", "ecrpass", Application.StartupPath + "\inc_sys.ini") <> "" Then
            ecrpassword = ReadINI("sys", "ecrpass", Application.StartupPath + "\inc_sys.ini")
        Else
            ecrpassword = "0000"
        End If

        Try
            ' Hidden mode makes the form invisible, moves it off-screen, shrinks it to zero size
            ' and removes it from the taskbar, so only the tray icon remains.
            If starttype = "1" Then
                Me.Opacity = 0
                Me.Left = -1000
                Me.Width = 0
                Me.Height = 0
                Me.ShowInTaskbar = False
            End If

            '==========================SOCKET SERVER==============================
            Dim config As New SuperSocket.SocketBase.Config.ServerConfig()
            ' The request limit is set close to the largest Int32, so in practice incoming
            ' messages have no length cap.
            config.MaxRequestLength = 2147483644
            config.ReceiveBufferSize = 4096
            config.Name = "RstingenicoControl"
            ' The server binds to the loopback address only, so only processes on this machine can
            ' connect.
            config.Ip = "127.0.0.1"
            config.Port = 37925
            config.Mode = SuperSocket.SocketBase.SocketMode.Tcp
            Supersc.Setup(config, Nothing, Nothing, Nothing,
       Nothing, Nothing)
            Supersc.Start()
            '------------------------------------------------------------------------
        Catch
            ' The numeric prefixes 1 to 4 on ErrorLog entries identify which Catch block in this
            ' form wrote the entry.
            ErrorLog("1:" & Err.Description)
        End Try


        ' The device start runs outside the Try, so it runs even when the socket server failed to
        ' start. The sale is cleared before urunekleilk runs.
        rstclass.Start()
        rstclass.SatisClear()
        urunekleilk()
    End Sub
    Private Sub ToolStripMenuItem1_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuItem1.Click
        ' Closing the form raises FormClosed, which stops the socket server.
        Me.Close()
    End Sub

    Private Sub rstclass_FisiptalEvent() Handles rstclass.FisiptalEvent
        If starttype = "1" Then
            ' In socket mode only the notice is forwarded. The totals and text boxes are left as
            ' they are.
            Superscsession.Send("Fisiptal|")
        Else
            toplamtutar = 0
            TextBox14.Text = "0"
            textBox2.Text = "0"
            TextBox12.Text = "0"
            TextBox15.Text = "0"
            Label17.Text = "Fiş İptal Edildi."

        End If
    End Sub

    Private Sub rstclass_CihazListEvent(interfaceNo As UInteger, interfaceString As String) Handles rstclass.CihazListEvent
        '--CİHAZ LİSTESİNİ VERİR--
        '--Yazar kasa aktif edildiğinde gelen cihaz listesi burda bir adet tur--
        If starttype = "1" Then
            Try
                ' Each device arrives as its own event, so the client gets one
                ' "CihazList|number-name|" message per device. A send failure is silently ignored.
                Superscsession.Send("CihazList|" & interfaceNo & "-" & interfaceString & "|")
            Catch
            End Try
        Else
            ListBox4.Items.Add(interfaceNo.ToString & "-" & interfaceString)
            ' Reselecting index 0 after each addition keeps the first device selected. Esleme
            ' parses the number before the "-" from this selected text.
            ListBox4.SelectedIndex = 0
        End If
    End Sub

    Private Sub rstclass_FisBilgileriEvent(STTICKET As ST_TICKET) Handles rstclass.FisBilgileriEvent
        '--FİŞ BİLGİLERİNİ VERİR----
        '----Bilgi ister gider cihazdan alır ve geri verir bu sübrütin----
        If starttype = "1" Then
            Try
                ' Ticket info with Z number 0 is dropped in both modes, so nothing is sent or
                ' shown.
                If STTICKET.ZNo = 0 Then Exit Sub
                Superscsession.Send("FisBilgileri|FNo|" & STTICKET.FNo & "|")
                Superscsession.Send("FisBilgileri|ZNo|" & STTICKET.ZNo & "|")
                Superscsession.Send("FisBilgileri|EJNo|" & STTICKET.EJNo & "|")
                ' The ticket date string is read as six characters, so "abcdef" becomes
                ' "ef.cd.20ab". The time keeps its first four characters as "ab:cd".
                Superscsession.Send("FisBilgileri|date|" & Mid(STTICKET.szTicketDate.ToString, 5, 2) & "." & Mid(STTICKET.szTicketDate.ToString, 3, 2) & ".20" & Mid(STTICKET.szTicketDate.ToString, 1, 2) & "|")
                Superscsession.Send("FisBilgileri|time|" & Mid(STTICKET.szTicketTime, 1, 2) & ":" & Mid(STTICKET.szTicketTime, 3, 2) & "|")
                Superscsession.Send("FisBilgileri|TotalReceiptAmount|" & rstclass.FormatUintToDoubleString(STTICKET.TotalReceiptAmount) & "|")
                Superscsession.Send("FisBilgileri|TotalReceiptPayment|" & rstclass.FormatUintToDoubleString(STTICKET.TotalReceiptPayment) & "|")
                ' The balance subtracts the two strings returned by FormatUintToDoubleString and
                ' depends on Visual Basic converting them back to numbers. Values that convert to
                ' 100 and 60 send 40.
                Superscsession.Send("FisBilgileri|Bakiye|" & (rstclass.FormatUintToDoubleString(STTICKET.TotalReceiptAmount) - rstclass.FormatUintToDoubleString(STTICKET.TotalReceiptPayment)) & "|")



                ' The raw totals are compared, so PaymentOk is sent only on an exact match. A
                ' partial payment or an overpayment sends PaymentWait.
                If STTICKET.TotalReceiptAmount = STTICKET.TotalReceiptPayment Then
                    Superscsession.Send("FisBilgileri|PaymentOk|" & STTICKET.FNo & "|")
                Else
                    Superscsession.Send("FisBilgileri|PaymentWait|" & STTICKET.FNo & "|")
                End If
            Catch
                ErrorLog("2:" & Err.Description)
            End Try
        Else
            If STTICKET.ZNo = 0 Then Exit Sub
            TextBox4.Text = STTICKET.FNo
            TextBox5.Text = STTICKET.ZNo
            TextBox6.Text = STTICKET.EJNo
            TextBox7.Text = Mid(STTICKET.szTicketDate.ToString, 5, 2) & "." & Mid(STTICKET.szTicketDate.ToString, 3, 2) & ".20" & Mid(STTICKET.szTicketDate.ToString, 1, 2)
            TextBox8.Text = Mid(STTICKET.szTicketTime, 1, 2) & ":" & Mid(STTICKET.szTicketTime, 3, 2)
            TextBox14.Text = rstclass.FormatUintToDoubleString(STTICKET.TotalReceiptAmount)
            textBox2.Text = rstclass.FormatUintToDoubleString(STTICKET.TotalReceiptAmount)
            TextBox12.Text = rstclass.FormatUintToDoubleString(STTICKET.TotalReceiptAmount)
            TextBox15.Text = rstclass.FormatUintToDoubleString(STTICKET.TotalReceiptPayment)
            ' The remaining amount is computed from the text boxes through implicit numeric
            ' conversion of their text.
            TextBox12.Text = TextBox14.Text - TextBox15.Text
            textBox2.Text = TextBox14.Text - TextBox15.Text
            ' When the payment is complete, the totals are zeroed at once, so the remaining-amount
            ' checks below see 0.
            If STTICKET.TotalReceiptAmount = STTICKET.TotalReceiptPayment Then
                Label17.Text = "Ödeme Tamamlandı."
                Label17.BackColor = Color.Lime
                toplamtutar = 0
                TextBox14.Text = "0"
                textBox2.Text = "0"
                TextBox12.Text = "0"
                TextBox15.Text = "0"
            Else
                Label17.Text = "Ödeme Bekleniyor."
                Label17.BackColor = Color.PeachPuff
            End If
            ' An overpayment leaves a negative remainder. For example, amount 50 and payment 70
            ' give -20, which is not equal to zero, so the label first says payment is awaited.
            ' This check then clears the label and shows 0.
            If TextBox12.Text < 0 Then
                Label17.Text = ""
                TextBox12.Text = "0"
            End If
            If textBox2.Text < 0 Then
                Label17.Text = ""
                textBox2.Text = "0"
            End If
        End If

    End Sub

    Private Sub rstclass_OdemeBilgileriEvent(odemelistesidata As DataTable) Handles rstclass.OdemeBilgileriEvent
        '-- Ödeme bilgileri burda tabloyla bir adet gelir--
        '--Bizi ilgilendiren SiraNo, OdemTipi, GercekTutar, IslemTutari, BankaNo
        If starttype = "1" Then
            Try
                ' The clear command is sent only when rows exist, so an empty table leaves the
                ' client's list unchanged. Window mode, in contrast, always clears ListView1.
                If odemelistesidata.Rows.Count > 0 Then Superscsession.Send("OdemeListesiClear|")
                Dim str As String = ""
                ' Each row becomes one "OdemeListesi|" message with its columns in a fixed order,
                ' each followed by "|". The client must parse the fields by position.
                For i As Integer = 0 To odemelistesidata.Rows.Count - 1
                    str = ""
                    str = str & odemelistesidata.Rows(i)("NO").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("ODEMETIPI").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("ODEMEACK").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("FLAG").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("TARIH").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("GERCEKTUTAR").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("ISLEMTUTARI").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("DOVIZ").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("BANKA").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("CARD").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("BANKAID").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("BATCHNO").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("STANNO").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("STANNO").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("TERMINALID").ToString & "|"
                    str = str & odemelistesidata.Rows(i)("ISYERINO").ToString & "|"
                    If str <> "" Then Superscsession.Send("OdemeListesi|" & str & "|")
                Next
            Catch
                ErrorLog("3:" & Err.Description)
            End Try
        Else
            ListView1.Items.Clear()
            For i As Integer = 0 To odemelistesidata.Rows.Count - 1
                ' The column order of the subitems matches the socket message, starting with NO as
                ' the item text.
                Dim itm As New ListViewItem(odemelistesidata.Rows(i)("NO").ToString)

                itm.SubItems.Add(odemelistesidata.Rows(i)("ODEMETIPI").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("ODEMEACK").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("FLAG").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("TARIH").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("GERCEKTUTAR").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("ISLEMTUTARI").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("DOVIZ").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("BANKA").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("CARD").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("BANKAID").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("BATCHNO").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("STANNO").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("TERMINALID").ToString)
                itm.SubItems.Add(odemelistesidata.Rows(i)("ISYERINO").ToString)
                ListView1.Items.Add(itm)
            Next
        End If
    End Sub

    Private Function rstclass_MesajKontrolEvent(mesajyeri As String, mesajtip As RstPairingClass.MesajTipi, ByVal MesajStr As String) As String Handles rstclass.MesajKontrolEvent
        '--CİHAZDAN İŞLEM DURUMLARI VB GELEN MESAJ KONTROLÜ BU SUBRUTİNEDEN YAPILIR.---
        If starttype = "1" Then
            ' In socket mode the text is only forwarded and "" is returned at once. The device
            ' therefore gets the same answer as a declined prompt.
            Superscsession.Send("AlertMessage|" & MesajStr & "|")
            Return ""
        Else
            ' "1" is returned only for Yes or OK. A No, a Cancel or an OkOnly message falls
            ' through to "".
            If mesajtip = RstPairingClass.MesajTipi.EvetHayir Then
                ' "1" tells the device the question was confirmed.
                If MsgBox(MesajStr, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then Return "1"
            End If

            If mesajtip = RstPairingClass.MesajTipi.TamamCikis Then
                ' Only OK returns "1".
                If MsgBox(MesajStr, MsgBoxStyle.OkCancel) = MsgBoxResult.Ok Then Return "1"
            End If
            If mesajtip = RstPairingClass.MesajTipi.Tamam Then MsgBox(MesajStr, MsgBoxStyle.OkOnly)
            Return ""
        End If
    End Function

    Private Sub rstclass_MesajEvent(str As String) Handles rstclass.MesajEvent
        '--CİHAZDAN BAZI İŞLEMELERİN DURUMUNU İÇEREN MESAJ YADA HATA MESAJLARINI VERİR--
        If starttype = "1" Then
            Superscsession.Send("Message|" & str & "|")
        Else
            listBox1.Items.Add(str)
            ' Selecting the newest entry keeps the list scrolled to the latest message.
            listBox1.SelectedIndex = listBox1.Items.Count - 1
        End If

    End Sub

    Private Sub rstclass_FaturaKontrolEvent() Handles rstclass.FaturaKontrolEvent
        '--TİCARİ FİŞ LİMİTİ AŞILDIĞINDA FATURALI İŞLEME GEÇMEK İÇİN KULLANDIĞIMIZ SUBRUTİN BU---
        If starttype = "1" Then
            ' In socket mode the sale is cancelled automatically, because the client cannot be
            ' asked here.
            Superscsession.Send("AlertMessage|Fiş Limiti Aşıldı Faturalı İşleme Geçilmesi Gerekir.|")
            rstclass.Satisiptal()
        Else
            If MsgBox("Fiş Limiti Aşıldı Faturalı İşleme Geçmek İstermisiniz.", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                ' Once confirmed, the current sale is cancelled before the invoice form opens. The
                ' invoice is then sent with faturaturu, faturano and the other fields as they
                ' stand after the dialog closes.
                rstclass.Satisiptal()
                faturaform.ShowDialog()
                faturaform.Dispose()
                Dim rst As String = ""

                rst = rstclass.FaturaSatisGonder(faturaturu, faturano, fatturatcno, fatturavrgno, faturatarihi)
                ' A non-empty return from FaturaSatisGonder is shown to the user. An empty string
                ' produces no message.
                If rst <> "" Then
                    MsgBox(rst)
                End If

            End If
        End If
    End Sub

    Private Sub button1_Click(sender As System.Object, e As System.EventArgs)
        ' The pairing result is not used here. Esleme reports failures itself.
        Esleme()
    End Sub
    Function Esleme() As Boolean

        ' The message, department and bank lists are emptied first, so a failed pairing leaves
        ' them empty.
        listBox1.Items.Clear()
        listBox2.Items.Clear()
        listBox3.Items.Clear()

        '--Eşleme yapar--
        Dim Cihazeslemesayi As UInt32 = 0
        Try
            ' The selected ListBox4 text has the form "number-name", so "3-xyz" gives 3. Empty or
            ' non-numeric text makes the parse throw, the value stays 0, and the user is told no
            ' device was selected.
            Cihazeslemesayi = Split(ListBox4.Text, "-")(0)
        Catch
        End Try
        If Cihazeslemesayi = 0 Then
            NotifyIcon1.Icon = My.Resources.yk_off
            MsgBox("Cihaz Seçilmedi.")
            Return False
        End If
        If rstclass.Esleme(Cihazeslemesayi) = False Then
            NotifyIcon1.Icon = My.Resources.yk_off
            MsgBox("Eşleme yapılamadı.Cihaz Listesinden Yanlış COM Seçilmiş Olabilir.")
            Return False
        End If


        For i As Integer = 0 To rstclass.DepartmanKdvListe.Count - 1
            ' Each department is shown with its list index and tax rate. A rate of 8 at index 1
            ' shows "1  Kdv= % 8".
            listBox2.Items.Add(i & "  Kdv= % " & rstclass.DepartmanKdvListe(i))
        Next

        For i As Integer = 0 To rstclass.BankaListe.Count - 1
            listBox3.Items.Add(rstclass.BankaListe(i))
        Next
        NotifyIcon1.Icon = My.Resources.yk_on
        ' The first bank is preselected only when at least one bank exists.
        If listBox3.Items.Count > 0 Then listBox3.SelectedIndex = 0
        Return True

    End Function

    ''' <summary>
    ''' This is the socket-mode counterpart of Esleme. It takes the interface number directly
    ''' instead of parsing ListBox4, and every outcome is reported to the client as messages.
    ''' </summary>
    Function Eslemesocket(Interfacenumber As UInt32) As Boolean
        Try
            ' Zero is rejected before any device call. The client receives EslemeError followed by
            ' the alert text.
            If Interfacenumber = 0 Then
                NotifyIcon1.Icon = My.Resources.yk_off
                Superscsession.Send("EslemeError|")
                Superscsession.Send("AlertMessage|Cihaz Seçilmedi.|")
                Return False
            End If


            '--Eğer burada bir baglantı bulursa SOCKETDE GONDERİR--
            If rstclass.Esleme(Interfacenumber) = False Then
                NotifyIcon1.Icon = My.Resources.yk_off
                Superscsession.Send("EslemeError|")
                Superscsession.Send("AlertMessage|Eşleme yapılamadı.Cihaz Listesinden Yanlış COM Seçilmiş Olabilir.|")
                Return False
            End If

            '--burada başarılı oldukca listeleri yolluyoruz--

            Superscsession.Send("DepartmanListClear|")
            For i As Integer = 0 To rstclass.DepartmanKdvListe.Count - 1
                Superscsession.Send("DepartmanList|" & i & "  Kdv= % " & rstclass.DepartmanKdvListe(i) & "|")
            Next

            Superscsession.Send("BankaListClear|")
            For i As Integer = 0 To rstclass.BankaListe.Count - 1
                Superscsession.Send("BankaList|" & rstclass.BankaListe(i) & "|")
            Next
            Superscsession.Send("EslemeOk|")
            NotifyIcon1.Icon = My.Resources.yk_on
        Catch
            ' If any send throws, the function returns False, even when the pairing itself
            ' succeeded, and the tray icon stays as it was.
            ErrorLog("4:" & Err.Description)
            Return False
        End Try
        Return True

    End Function

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs)
        ' Runs urunekle when the button is clicked.
        urunekle()
    End Sub
End Class
