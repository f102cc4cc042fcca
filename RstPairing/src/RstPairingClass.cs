/*
 * Drives a fiscal cash register (ECR) through the GMPSmartDLL and Json_GMPSmartDLL calls and
 * reports each outcome to the host through events. Start checks the process, key, DLL version and
 * limit, then lists the interfaces. Esleme pairs with the chosen interface, voids or reloads any
 * pending receipt, and loads the tax departments and bank applications. Sales are queued by
 * SatisEkle into SatisData and sent line by line by SatisGonder or FaturaSatisGonder. Nakit, kredi
 * and DigerOdeme then pay through GetPayment, which prints and closes the receipt once it is fully
 * paid. The interface and transaction handles are static, amounts travel as whole hundredths, and
 * most device calls log their return code to a daily file.
 */
using GmpSampleSim;
using System;
using System.Collections.Generic;
using System.Timers;
using System.IO;
using System.Reflection;
using System.Diagnostics;
using System.Data;
using System.Linq;
using System.Text;
using Newtonsoft.Json;

/// <summary>
/// Each event is invoked directly with no null check, so the host must subscribe to all of them
/// before calling any method that raises one; a missing handler throws NullReferenceException.
/// </summary>
public class RstPairingClass
{
    #region variable
    /// <summary>
    /// Carries both readable text and control tokens that a host can match on, such as "Ping_Ok",
    /// "BekleyenFis", "&lt;FisYazdirmaTamam&gt;", "&lt;FaturaTamam&gt;" and the "-OdemeOk-" and
    /// "-odemeler-" strings built in GetPayment.
    /// </summary>
    public delegate void Mesaj(string str);
    public event Mesaj MesajEvent;
    /// <summary>
    /// Raised with the ticket state the device returns after a sale line, line void, full void,
    /// subtotal, payment or payment void, so the host can redraw the receipt.
    /// </summary>
    public delegate void FisBilgileri(GmpSampleSim.ST_TICKET StTicket);
    public event FisBilgileri FisBilgileriEvent;
    /// <summary>
    /// Raised by odemelistesi with a table of the payments still to show; an empty table means
    /// there is nothing to list.
    /// </summary>
    public delegate void OdemeBilgileri(System.Data.DataTable odemelistesidata);
    public event OdemeBilgileri OdemeBilgileriEvent;
    /// <summary>
    /// Raised only by VoidAll, with MesajTipi.Tamam, to show a notice; the returned string is not
    /// read.
    /// </summary>
    public delegate String MesajKontrol(String mesajyeri, MesajTipi mesajtip, String MesajStr);
    public event MesajKontrol MesajKontrolEvent;
    /// <summary>
    /// Raised once per interface found by Start, with the raw handle and a label of the handle in
    /// hex followed by the device id.
    /// </summary>
    public delegate void CihazList(uint interfaceNo, String interfaceString);
    public event CihazList CihazListEvent;
    /// <summary>
    /// Raised when the basket total passes FisLimiti in SatisGonder, and when an item sale returns
    /// GMP_REQUEST_TRANSACTION_APPROVED_FOR_PRINTING.
    /// </summary>
    public delegate void FaturaKontrol();
    public event FaturaKontrol FaturaKontrolEvent;
    /// <summary>
    /// Raised after a whole receipt is voided: by VoidAll once it closes the transaction, and again
    /// by Satisiptal when VoidAll returned 0.
    /// </summary>
    public delegate void Fisiptal();
    public event Fisiptal FisiptalEvent;

    public enum MesajTipi
    {
        Tamam = 0,
        EvetHayir = 1,
        TamamCikis = 2,
    }

    /// <summary>
    /// Cast to byte as the invoice source in FaturaSatisGonder, so these numbers are the values the
    /// device receives.
    /// </summary>
    public enum FaturaTuru
    {
        KAGITFATURA = 0,
        EFATURA = 1,
        EARSIV = 2,
    }

    /// <summary>
    /// Chooses the card payment subtype in kredi; only TaksitliSatis passes the instalment count,
    /// the others send 0.
    /// </summary>
    public enum cekimturu
    {
        CihazTanimli = 0,
        Satıs = 1,
        TaksitliSatis = 2,
        Puan = 3,
    }

    /// <summary>
    /// DigerOdeme does not send these numbers; it maps each member to its EPaymentType counterpart
    /// and a default printed name.
    /// </summary>
    public enum DigerOdemeTuru
    {
        PAYMENT_BANK_CARD = 0,
        PAYMENT_YEMEKCEKI = 1,
        PAYMENT_CASH_CURRENCY = 2,
        PAYMENT_CASH_TL = 3,
        PAYMENT_MOBILE = 4,
        PAYMENT_HEDIYE_CEKI = 5,
        PAYMENT_IKRAM = 6,
        PAYMENT_ODEMESIZ = 7,
        PAYMENT_KAPORA = 8,
        PAYMENT_PUAN = 9,
        PAYMENT_GIDER_PUSULASI = 10,
        PAYMENT_BANKA_TRANSFERI = 11,
        PAYMENT_CEK = 12,
        PAYMENT_ACIK_HESAP = 13,
        PAYMENT_EPARA_HIZLI_PARA = 14,
        PAYMENT_SANAL_POS = 15,
        PAYMENT_ULASIM_KARTI = 16,
        PAYMENT_TR_KAREKOD_CARD = 17,
        PAYMENT_TR_KAREKOD_FAST = 18,
    }

    /// <summary>
    /// Footer lines printed by GetPayment after a fully paid receipt; an empty string leaves that
    /// slot null. The first slot goes out with a different flag from the other four.
    /// </summary>
    public string Alt_Mesaj1Barkod = "";
    public string Alt_Mesaj2 = "";
    public string Alt_Mesaj3 = "";
    public string Alt_Mesaj4 = "";
    public string Alt_Mesaj5 = "";
    /// <summary>
    /// When true, each sale line is sent with its barcode; otherwise an empty barcode is sent.
    /// </summary>
    public bool urunbarkoduyazdir = false;
    public bool DepartmanAutoRefresh = false;
    public bool RstlogKayit = false;
    /// <summary>
    /// Set true at the end of Esleme and false when no interface is chosen or HandleErrorCode sees
    /// one of its two unpaired codes.
    /// </summary>
    public bool CihazEsleme = false;
    /// <summary>
    /// Set true when a sale line fails in SatisGonder or FaturaSatisGonder, and cleared only by a
    /// successful Satisiptal.
    /// </summary>
    private bool satisiptalbool = false;
    /// <summary>
    /// One tax rate text per department, in the order departmanal finds them; SatisGonder and
    /// FaturaSatisGonder refuse to run while this list is empty.
    /// </summary>
    public List<string> DepartmanKdvListe = new List<string>();
    /// <summary>
    /// Display rows built by BankaAl; position i here matches entry i of stPaymentApplicationInfo2,
    /// which is the bankaindex that kredi expects.
    /// </summary>
    public List<string> BankaListe = new List<string>();
    /// <summary>
    /// Esleme copies these seven values into the pairing request, so the host must set them before
    /// pairing.
    /// </summary>
    public String szExternalDeviceBrand;
    public String szExternalDeviceModel;
    public String szExternalDeviceSerialNumber;
    public String szEcrSerialNumber;
    public String szProcOrderNumber;
    public String szProcDate;
    public String szProcTime;
    /// <summary>
    /// Basket total above which SatisGonder sells nothing and raises FaturaKontrolEvent; Start
    /// stops while this is 0.
    /// </summary>
    public double FisLimiti;
    #region RstParametreler

    /// <summary>
    /// Holds the last unpaired-device text from HandleErrorCode and is appended to the "Satış
    /// Durduruldu" messages; each HandleErrorCode call resets it first.
    /// </summary>
    private string HataMesaji = "";

    private bool ACTIVATE_PING = false;

    /// <summary>
    /// Static, so every instance talks to the same device interface; written by Esleme and, by ref,
    /// by CihazOlustur.
    /// </summary>
    public static uint CurrentInterface = new uint();

    private int numberOfTotalRecordsReceived = 0;

    /// <summary>
    /// Static store of the one open transaction handle; 0 means no receipt is open, which is how
    /// StartTicket and FaturaSatisGonder decide to start a new session.
    /// </summary>
    public static ulong ActiveTransactionHandle = new ulong();
    public ulong ACTIVE_TRX_HANDLE
    {
        get
        {
            return ActiveTransactionHandle;
        }
        set
        {
            ActiveTransactionHandle = value;
        }

    }

    /// <summary>
    /// Filled by GMP_GetDllVersion in Start and then compared as text with the minimum version.
    /// </summary>
    public byte[] m_dllVersion = new byte[24];
    /// <summary>
    /// Start and Esleme compare DllKey with this value and stop when they differ.
    /// </summary>
    public String Kkkkkk = "HJFJGH5498DGJGh544478DJDTYJDT";
    /// <summary>
    /// Left null, so StartTicket sends no signature and a length of 0.
    /// </summary>
    private byte[] TsmSign = null;
    /// <summary>
    /// A field, not a local: when odemeturu matches no case, DigerOdeme sends the type set by an
    /// earlier call.
    /// </summary>
    private ulong m_PaymentType = 0;
    private List<ST_ITEM> stItemList = new List<ST_ITEM>();
    /// <summary>
    /// Basket built by SatisEkle. Its columns are added in Start, so SatisEkle before Start throws
    /// on the missing columns.
    /// </summary>
    private DataTable SatisData = new DataTable();

    public ST_PAYMENT Fis_ST_PAYMENT;
    /// <summary>
    /// Copy of the payment application list taken by BankaAl; kredi indexes it by bankaindex, so
    /// kredi needs a successful BankaAl first.
    /// </summary>
    public ST_PAYMENT_APPLICATION_INFO[] stPaymentApplicationInfo2;
    public ST_PAYMENT_APPLICATION_INFO pstPaymentApplicationInfoSelected;
    public ST_LOYALTY_SERVICE_INFO[] m_stLoyaltyServiceInfo = null;
    public ST_LOYALTY_SERVICE_INFO pstLoyaltyServiceInfoSelected = null;

    private Dictionary<uint, Byte[]> TransactionUniqueIdList = new Dictionary<uint, byte[]>();
    private Dictionary<uint, ST_DEPARTMENT[]> TransactionDepartmentList = new Dictionary<uint, ST_DEPARTMENT[]>();
    private Dictionary<uint, ST_TAX_RATE[]> TransactionTaxRateList = new Dictionary<uint, ST_TAX_RATE[]>();
    private Dictionary<uint, ST_EXCHANGE[]> TransactionExchangeList = new Dictionary<uint, ST_EXCHANGE[]>();

    public static ST_TAX_RATE[] stTaxRatesForStart = new ST_TAX_RATE[(int)ETaxRates.NR_OF_TOTAL_DIFFERENT_TAX_RATES];
    public static ST_TAX_RATE[] stTaxRatesTmp = new ST_TAX_RATE[(int)ETaxRates.NR_OF_TOTAL_DIFFERENT_TAX_RATES];
    public static ST_DEPARTMENT[] stDepartmentsForStart = new ST_DEPARTMENT[(int)EDepartments.NR_OF_TOTAL_DEPARTMENTS];
    public static ST_DEPARTMENT[] stDepartmentsTmp = new ST_DEPARTMENT[(int)EDepartments.NR_OF_TOTAL_DEPARTMENTS];

    string KampanyaName;
    string KampanyaBkmId;
    string KampanyaCustomerId;
    string KampanyaServiceId;
    /// <summary>
    /// Passed to every FP3_Start call; Start sets it to 0.
    /// </summary>
    public byte isBackground;
    public String DllKey;
    ParserClass parsClass;
    DisplayClass dispClass;
    ErrorClass errClass;
    private int numberOfTotalDepartments;
    private int numberOfTotalTaxRates;
    /// <summary>
    /// departmanal declares a local with the same name and fills only that local.
    /// </summary>
    private ST_DEPARTMENT[] stDepartments = new ST_DEPARTMENT[(int)EDepartments.NR_OF_TOTAL_DEPARTMENTS];
    /// <summary>
    /// Filled by FP3_StartPairingInit during Esleme.
    /// </summary>
    private ST_GMP_PAIR_RESP pairingResp;

    #endregion RstParametreler
    #endregion variable

    #region function


    /// <summary>
    /// Pings with a 2000 timeout and returns a word and a MesajEvent token for the result: 0 is OK,
    /// 0xF01C BUSY, 0xF003 TIMEOUT, and any other code ERROR.
    /// </summary>
    public string Ping()
    {
        uint returnCode;
        returnCode = GMPSmartDLL.FP3_Ping(CurrentInterface, 2000);
        Logkayit("FP3_Ping: " + returnCode.ToString());
        switch (returnCode)
        {
            case 0:
                MesajEvent("Ping_Ok");
                return "OK";

            case 0xF01C:
                MesajEvent("Ping_BUSY");
                return "BUSY";

            case 0xF003:
                MesajEvent("Ping_TIMEOUT");
                return "TIMEOUT";

            default:
                MesajEvent("Ping_ERROR");
                return "ERROR";
        }
    }

    public void Start()
    {
        // Ends the whole process, not just this method, when another process with the same name is
        // already running.
        Process proc = Process.GetCurrentProcess();
        string procName = proc.ProcessName;
        Process[] processes = Process.GetProcessesByName(procName);
        if (processes.Length > 1)
        { 
            Environment.Exit(0);
        }

        // A wrong key only raises a message. Nothing else is set up, so the basket columns and
        // helper objects stay missing.
        if (this.DllKey!=Kkkkkk)
        {
            MesajEvent("DllKey Hatalı");
            return;
        }
        // Points the device library at this assembly's folder for its XML files.
        String appPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        uint retval = GMPSmartDLL.SetXmlFilePath(appPath);
        // Checked after the XML path is set, so a zero limit still leaves that path configured.
        if (FisLimiti==0)
        {
            MesajEvent("Fiş Limiti Hatalı");
            return;
        }
        // The empty catch swallows the DuplicateNameException that a second Start raises, so
        // calling Start again keeps the existing columns and rows.
        try
        {
            SatisData.Columns.Add("barkod", typeof(string));
            SatisData.Columns.Add("urunack", typeof(string));
            SatisData.Columns.Add("dep", typeof(int));
            SatisData.Columns.Add("miktar", typeof(double));
            SatisData.Columns.Add("birim", typeof(byte));
            SatisData.Columns.Add("fiyat", typeof(double));
            SatisData.Columns.Add("indirim", typeof(double));
            SatisData.Columns.Add("indirimack", typeof(string));
        }
        catch
        {}
        parsClass = new ParserClass();
        dispClass = new DisplayClass();
        errClass = new ErrorClass();

        isBackground = 0;
        // The buffer is cleared first so a short version string is followed by zero bytes.
        Array.Clear(m_dllVersion, 0, m_dllVersion.Length);
        retval = GMPSmartDLL.GMP_GetDllVersion(m_dllVersion);

        Logkayit("GMP_GetDllVersion: " + retval.ToString()+" >>>> Start");
        // A failing call and a version that sorts below "1602030800" raise the same message, and
        // neither stops Start. The strings are compared as text, so "1602030801" passes and
        // "1602030799" does not.
        if (retval != 0)
        {
            MesajEvent( "Uyumsuz DLL Sürümü: " + "1602030800" + " Sürüm Bulundu : " + GMP_Tools.SetEncoding(m_dllVersion));
        }
        else if (String.Compare(GMP_Tools.SetEncoding(m_dllVersion), "1602030800") < 0)
        {
            MesajEvent( "Uyumsuz DLL Sürümü: " + "1602030800" + " Sürüm Bulundu : " + GMP_Tools.SetEncoding(m_dllVersion));
        }
        // Room for up to 20 handles; the call returns how many it filled, and the loop reads only
        // that many.
        uint[] pInterfaceHandleList = new uint[20];
        uint numOfInterfaces = GMPSmartDLL.FP3_GetInterfaceHandleList(pInterfaceHandleList, (uint)pInterfaceHandleList.Length);

        Logkayit("FP3_GetInterfaceHandleList: " + numOfInterfaces.ToString() + " >>>> Start");

        for (uint idx = 0; idx < numOfInterfaces; ++idx)
        {
            byte[] interfaceString = new byte[64];
            GMPSmartDLL.FP3_GetInterfaceID(pInterfaceHandleList[idx], interfaceString, (uint)interfaceString.Length);
            // The label is the handle as eight hex digits, a dash and the decoded id, so a handle
            // of 0x1A gives "0000001A-" followed by the id.
            String al = pInterfaceHandleList[idx].ToString("X8") + "-" + GMP_Tools.SetEncoding(interfaceString);
            CihazListEvent(pInterfaceHandleList[idx], al);
        }
    }

    public bool CihazOlustur(string ip, string comport,byte IsTcpConnection)
    {
        // Serial settings (115200 baud, 8 data bits, 3 retries) and TCP settings (port 7500, 3 IP
        // retries) are both filled, and IsTcpConnection is passed along with them.
        ST_INTERFACE_XML_DATA stInterfaceXmlData = new ST_INTERFACE_XML_DATA();
        stInterfaceXmlData.AckTimeOut = 3000;
        stInterfaceXmlData.BaudRate = 115200;
        stInterfaceXmlData.ByteSize = 8;
        stInterfaceXmlData.CommTimeOut = 90000;
        stInterfaceXmlData.fParity = 0;
        stInterfaceXmlData.InterCharacterTimeOut = 100;
        stInterfaceXmlData.IP = ip;
        stInterfaceXmlData.IpRetryCount = 3;
        stInterfaceXmlData.IsTcpConnection = IsTcpConnection;
        stInterfaceXmlData.Parity = 0;
        stInterfaceXmlData.Port = 7500;
        // The \\.\ prefix is the Win32 device path form, which COM port names above COM9 need.
        stInterfaceXmlData.PortName = @"\\.\"+comport;
        stInterfaceXmlData.RetryCounter = 3;
        stInterfaceXmlData.StopBit = 0;

        // On success the new handle is written straight into the static CurrentInterface by ref.
        uint returnCode = Json_GMPSmartDLL.FP3_CreateInterface(ref CurrentInterface,
                "COM5"
                , (uint)E_NTag.OPEN_INTERFACE_AS_TAG, stInterfaceXmlData);
        Logkayit("FP3_CreateInterface: " + returnCode.ToString() + " >>>> Cihaz Oluştur");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Cihaz Oluşturulamadı. :", returnCode);
            return false;
        }

        return true;
    }

    public bool Esleme(uint Interfacenumber)
    {
        if (this.DllKey != Kkkkkk)
        {
            return false;
        }
        // 0 is taken as no device chosen: pairing is marked off and nothing is sent.
        if (Interfacenumber == 0)
        {
            CihazEsleme = false;
            HataMesaji = " Cihaz Seçilmedi.";
            MesajEvent("Cihaz Seçilmedi.");
            return false;
        }
        // Stored in the static field, so every later call in any instance uses this interface.
        CurrentInterface = Interfacenumber;

        ST_ECHO stEcho = new ST_ECHO();

        ST_GMP_PAIR stPairingInfo = new ST_GMP_PAIR();

        ulong trxHandle = 0;

        Logkayit("*******************************************************************************************************************************");

        // Echo runs first with a 10000 timeout. A failure is reported twice, by mesajyaz and
        // through HandleErrorCode, and pairing stops.
        uint returnCode = Json_GMPSmartDLL.FP3_Echo(CurrentInterface, ref stEcho, 10000);

        Logkayit("FP3_Echo: " + returnCode.ToString() + " >>>> Esleme");

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK) mesajyaz("FP3_Echo :", returnCode);

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("2", returnCode);
            return false;
        }

        // Values go to the device as the host set them, null included.
        stPairingInfo.szExternalDeviceBrand = szExternalDeviceBrand;
        stPairingInfo.szExternalDeviceModel = szExternalDeviceModel;
        stPairingInfo.szExternalDeviceSerialNumber = szExternalDeviceSerialNumber;
        stPairingInfo.szEcrSerialNumber = szEcrSerialNumber;
        stPairingInfo.szProcOrderNumber = szProcOrderNumber;
        stPairingInfo.szProcDate = szProcDate;
        stPairingInfo.szProcTime = szProcTime;

        returnCode = Json_GMPSmartDLL.FP3_StartPairingInit(CurrentInterface, ref stPairingInfo, ref pairingResp, 500000);
        Logkayit("FP3_StartPairingInit: " + returnCode.ToString() + " >>>> Esleme");

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK) mesajyaz("FP3_StartPairingInit :", returnCode);

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("3", returnCode);
            return false;
        }

        // A fixed 24-byte order number is passed to this start; StartTicket passes
        // GetUniqueIdByInterface instead.
        byte[] orderNumber = { 0xFF, 0xFF, 0xFF, 0xFF,
                                0xFF, 0xFF, 0xFF, 0xFF,
                                0xFF, 0xFF, 0xFF, 0xFF,
                                0xFF, 0xFF, 0xFF, 0xFF,
                                0xFF, 0xFF, 0xFF, 0xFF,
                                0xFF, 0xFF, 0xFF, 0xFF };
        // This start probes for an unfinished receipt. Its handle is recorded even when the call
        // fails, so the steps below can void, reload or close it.
        returnCode = GMPSmartDLL.FP3_Start(CurrentInterface, ref trxHandle, isBackground, orderNumber, orderNumber.Length, null, 0, null, 0, 500000);
        Logkayit("FP3_Start: " + returnCode.ToString() + " >>>> Esleme (Tamamlanmamış işlem Kontrol)");

        AddTrxHandles(CurrentInterface, trxHandle, isBackground);

        int askstatus = 0;
        // When another transaction is open, VoidAll tries to cancel it. On 9999991, which VoidAll
        // returns for any void failure, the pending receipt is reloaded and shown to the host and
        // its handle stays open.
        if (returnCode == (uint)EGmpLLErrReturnValues.GMP_ERR_BUSY_OTHER_TRX)
        {
            if (VoidAll() == 9999991)
            {
                returnCode = ReloadTransaction();
                askstatus = 1;
            }
        }
        // In every other case the handle left by the probe is closed. After a successful VoidAll
        // the handle is already 0, so nothing is closed. The recorded handle is cleared only when
        // the close succeeds.
        if (askstatus != 1)
        {

            trxHandle = GetTransactionHandle(CurrentInterface);


            returnCode = 0;
            if (trxHandle != 0)
            {
                returnCode = GMPSmartDLL.FP3_Close(CurrentInterface, trxHandle, 500000);
                Logkayit("FP3_Close: " + returnCode.ToString() + " >>>> Esleme");

                if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK) DeleteTrxHandles(CurrentInterface, trxHandle);

                ClearTransactionUniqueId(CurrentInterface);
            }
            askstatus = 0;
        }

        // Pairing is marked complete whatever the final code was. departmanal and BankaAl then
        // load the lists that selling and card payment depend on.
        HandleErrorCode("4", returnCode);

        mesajyaz("Eşleşme :", returnCode);

        CihazEsleme = true;

        departmanal();

        BankaAl();

        return true;
    }

    /// <summary>
    /// Ignores the interface argument and returns the single static handle, so one open transaction
    /// is tracked for the whole process.
    /// </summary>
    private ulong GetTransactionHandle(uint InterfaceHandle)
    {
        return (ACTIVE_TRX_HANDLE);
    }

    /// <summary>
    /// typeno only labels the message, such as "18" for a failed sale line. HataMesaji is cleared
    /// first, so it holds text only when this call saw one of the two codes that mark the device as
    /// unpaired. mesajyaz runs for every code, success included.
    /// </summary>
    public void HandleErrorCode(String typeno, uint errorCode)
    {
        HataMesaji = "";
        if (errorCode == 61472)
        {
            CihazEsleme = false;
            HataMesaji = " Eşleme Yapılmamış";
            MesajEvent("Eşleme Yapılmamış");
        }
        if (errorCode == 61467)
        {
            CihazEsleme = false;
            HataMesaji = " Eşleme Yapılmamış";
            MesajEvent("Eşleme Yapılmamış");
        }
        mesajyaz("HandleErrorCode :" + typeno + ": ", errorCode);
    }

    /// <summary>
    /// Returns a new 24-byte buffer on each call, matching the length 24 that FP3_Start is given.
    /// </summary>
    private byte[] GetUniqueIdByInterface(uint InterfaceHandle)
    {
        byte[] retVal=new byte[24];

        return retVal;
    }

    /// <summary>
    /// Overwrites the static handle whatever its previous value, including with 0 after a failed
    /// start.
    /// </summary>
    private void AddTrxHandles(uint hInt, ulong hTrx, byte IsBackGround)
    {
        ACTIVE_TRX_HANDLE = hTrx;
    }

    /// <summary>
    /// Loads the pending receipt found during pairing: it sets option flags 7 on the open handle,
    /// reads the ticket and hands it to the host. A non-zero code from either call is returned at
    /// once, with no events raised.
    /// </summary>
    private uint ReloadTransaction()
    {
        uint retVal = (uint)EGmpLLErrReturnValues.GMP_OK;
        ST_TICKET lastTicket = new ST_TICKET();
        ulong selectedValues = 0;
        retVal = GMPSmartDLL.FP3_OptionFlags(CurrentInterface, GetTransactionHandle(CurrentInterface), ref selectedValues, 7, 0, 500000);
        Logkayit("FP3_OptionFlags: " + retVal.ToString() + " >>>> ReloadTransaction (Tamamlanmamış işlem Yükleme)");
        if (retVal != 0)
            return retVal;
        retVal = Json_GMPSmartDLL.FP3_GetTicket(CurrentInterface, GetTransactionHandle(CurrentInterface), ref lastTicket, 500000);
        Logkayit("FP3_GetTicket: " + retVal.ToString() + " >>>> ReloadTransaction (Tamamlanmamış işlem Yükleme)");
        if (retVal != 0)
            return retVal;

        FisBilgileriEvent(lastTicket);

        odemelistesi(lastTicket);
        MesajEvent("BekleyenFis");
        return retVal;
    }

    /// <summary>
    /// Resets the static handle to 0 so the next StartTicket opens a new session.
    /// </summary>
    private void DeleteTrxHandles(uint hInt, ulong hTrx)
    {
        ACTIVE_TRX_HANDLE = 0;
    }

    /// <summary>
    /// Voids the whole open receipt. Any void failure returns 9999991, with a notice when the code
    /// is 0x0815. On success the ticket goes to the host and the transaction is closed; a failing
    /// close returns its own code and keeps the handle. Only full success returns 0, which
    /// Satisiptal and Esleme test for.
    /// </summary>
    private uint VoidAll()
    {
        uint retCode = (uint)EGmpLLErrReturnValues.GMP_OK;
        ST_TICKET stTicket = new ST_TICKET();
        retCode = Json_GMPSmartDLL.FP3_VoidAll(CurrentInterface, GetTransactionHandle(CurrentInterface), ref stTicket, 500000);
        Logkayit("FP3_VoidAll: " + retCode.ToString() + " >>>> Tamamlanmamış işlem Silme");
        if (retCode != 0)
        {
            HandleErrorCode("5", retCode);
            if (retCode == 0x0815) {
                MesajKontrolEvent("", MesajTipi.Tamam, "Bekleyen Fiş Var.Öncelikle Ödemelerin İptal Edilmesi Gerekir. Daha Sonra Fişin Tümünü İptal Edebilirsiniz.");
                return 9999991;
            }
            else return 9999991;
        }
        FisBilgileriEvent(stTicket);

        odemelistesi(stTicket);
        uint retVal = GMPSmartDLL.FP3_Close(CurrentInterface, GetTransactionHandle(CurrentInterface), 500000);
        Logkayit("FP3_Close: " + retVal.ToString() + " >>>> Tamamlanmamış işlem Silme");
        if (retVal != 0)
        {
            HandleErrorCode("6", retVal);
            return retVal;
        }

        DeleteTrxHandles(CurrentInterface, GetTransactionHandle(CurrentInterface));

        ClearTransactionUniqueId(CurrentInterface);



        // HandleErrorCode with the success code clears HataMesaji and sends the success message.
        HandleErrorCode("7", retCode);

        FisiptalEvent();


        return retCode;
    }

    /// <summary>
    /// Reads a whole number of hundredths from text. "" gives 0 and "1250" gives 1250; for text
    /// with an X the part after it is used, so "3X250" gives 250. Text that is not a number throws
    /// FormatException.
    /// </summary>
    int getAmount(string textAmount)
    {
        int amount = 0;
        if (textAmount != "")
        {
            if (textAmount.Contains('X'))
            {
                int countAmount = Convert.ToInt32(textAmount.Substring(0, textAmount.IndexOf('X')));
                int parseIndex = textAmount.IndexOf('X');
                amount = Convert.ToInt32(textAmount.Substring(parseIndex + 1));
            }
            else
            {
                amount = Convert.ToInt32(textAmount);
            }
        }
        return amount;
    }

    /// <summary>
    /// Has no body, so the calls to it change nothing.
    /// </summary>
    private void ClearTransactionUniqueId(uint InterfaceHandle)
    {
    }

    /// <summary>
    /// Opens a session only when no handle is stored. With a handle already open it returns GMP_OK
    /// without any device call, which lets DepartmentSale call it for every line.
    /// </summary>
    private uint StartTicket(TTicketType ticketType)
    {
        ulong trxHandle = 0;
        uint returnCode = (uint)EGmpLLErrReturnValues.GMP_OK;
        if (GetTransactionHandle(CurrentInterface) == 0)
        { // session is not started
            if (ticketType != TTicketType.TProcessSale) // No need to clear the UID here for second call
                ClearTransactionUniqueId(CurrentInterface);
            // Eight test bytes go as the start's extra data; TsmSign is null, so its length goes
            // as 0.
            byte[] testData = { (byte)'t', (byte)'e', (byte)'s', (byte)'t', (byte)'d', (byte)'a', (byte)'t', (byte)'a' };
            returnCode = GMPSmartDLL.FP3_Start(CurrentInterface, ref trxHandle, isBackground,
                GetUniqueIdByInterface(CurrentInterface), 24,
                TsmSign, null == TsmSign ? 0 : TsmSign.Length, testData, testData.Length, 10000);
            Logkayit("FP3_Start: " + returnCode.ToString() + " >>>> StartTicket*************************************************************************************");
            if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK) mesajyaz("FP3_Start :", returnCode);
            // The handle is stored even when the start failed, before the header is tried.
            AddTrxHandles(CurrentInterface, trxHandle, isBackground);

            // Header and option flags run only while each earlier step succeeded, and the last
            // step's code is the result.
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
                returnCode = GMPSmartDLL.FP3_TicketHeader(CurrentInterface, GetTransactionHandle(CurrentInterface), ticketType, 500000);
            Logkayit("FP3_TicketHeader: " + returnCode.ToString() + " >>>> StartTicket");
            if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK) mesajyaz("FP3_TicketHeader :", returnCode);
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                ulong retVal = 0;
                returnCode = GMPSmartDLL.FP3_OptionFlags(CurrentInterface, GetTransactionHandle(CurrentInterface), ref retVal, 7, 0, 500000);
                Logkayit("FP3_OptionFlags: " + returnCode.ToString() + " >>>> StartTicket");
            }
        }
        return returnCode;
    }

    /// <summary>
    /// Returns the index of the last entry equal to kdv, or -1 when none matches; the loop does not
    /// stop at the first match.
    /// </summary>
    int Depbul(string kdv)
    {
        int sonuc = -1;

        for (int i = 0; i < DepartmanKdvListe.Count; i++)
        {
            if (kdv == DepartmanKdvListe[i])
            {
                sonuc = i;
            }
        }

        return sonuc;
    }

    /// <summary>
    /// Empties the basket rows; the columns stay.
    /// </summary>
    public void SatisClear()
    {
        SatisData.Rows.Clear();
    }
    /// <summary>
    /// Adds a basket row only for departman 1 to 12, stored as 0 to 11. Any other value is dropped
    /// without a message, so the caller cannot tell the line was skipped.
    /// </summary>
    public void SatisEkle(string barkod, string urunack,int departman, double miktar, EItemUnitTypes birim, double fiyat, double indirim, string indirimaciklamasi)
    {
        Logkayit(Environment.NewLine + "SatisEkle- " + barkod + "--" + urunack + "--" + departman.ToString() + "--" + miktar.ToString() + "--" + birim.ToString() + "--" + fiyat.ToString() + "--" + indirim.ToString() + "--" + indirimaciklamasi);
        if ((departman) > 0 && (departman) < 13)
        {
            DataRow newrow = SatisData.NewRow();
            newrow["barkod"] = barkod;
            // Double quotes, braces and backslashes are stripped from the name and the discount
            // text before they reach the device calls.
            newrow["urunack"] = urunack.Replace("\"","").Replace("{","").Replace("}","").Replace("\\","");
            newrow["dep"] = (departman-1).ToString();
                // Quantity and price pass through two-decimal text, so a quantity of 1.236 is
                // stored as 1.24. A quantity of 0 becomes 1.
                newrow["miktar"] = miktar.ToString("#0.00"); 
            if (miktar == 0)
            {
                newrow["miktar"] = 1;
            }
            newrow["birim"] = birim;
            newrow["fiyat"] = fiyat.ToString("#0.00");
            // The discount is stored as given, not rounded.
            newrow["indirim"] = indirim;
            newrow["indirimack"] = indirimaciklamasi.Replace("\"", "").Replace("{", "").Replace("}", "").Replace("\\", "");
            SatisData.Rows.Add(newrow);
        }
    }

    /// <summary>
    /// satirno counts from 1 and is sent as a 0-based index, so 3 voids the third line; 0 is
    /// refused with a message.
    /// </summary>
    public string Satiriptal(int satirno)
    {
        string retval="";
        uint returnCode;
        ST_TICKET stTicket = new ST_TICKET();
        if(satirno == 0)
        {
            MesajEvent("Satır No 1'den Başlamalıdır");
            retval = "Satır No 1'den Başlamalıdır";
            return retval;
        }

        ulong selectedValues = 1;
        returnCode = Json_GMPSmartDLL.FP3_VoidItem(CurrentInterface, GetTransactionHandle(CurrentInterface), (ushort)(satirno-1), selectedValues, 0,
                                                              ref stTicket, 500000);
        Logkayit("FP3_VoidItem: " + returnCode.ToString() + " >>>> Satiriptal");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("9", returnCode);
            MesajEvent(Convert.ToString(satirno) + " Nolu Satır İptal Edilemedi");
            retval = Convert.ToString(satirno) + " Nolu Satır İptal Edilemedi";

            return retval;
        }

        FisBilgileriEvent(stTicket);  
        odemelistesi(stTicket);

        // Called with the success code, so HataMesaji is cleared and the success message is sent.
        HandleErrorCode("10", returnCode);

        return retval;
    }

    /// <summary>
    /// Checks first and sells after: it needs a department list, checks every row's department,
    /// compares the total with FisLimiti, and only then sends each row through DepartmentSale. The
    /// numbered "SatisGonder" messages show how far it got. A total above the limit returns an
    /// empty string with nothing sold, the same value as success.
    /// </summary>
    public string SatisGonder()
    {
        MesajEvent("SatisGonder1");
        double toplamtutar = 0;
        string hatalikdv = "";
        string errormessage="";

        if (DepartmanKdvListe.Count == 0)
        {
            MesajEvent("Kdv Departmanları Bulunamadı");
            errormessage = "Kdv Departmanları Bulunamadı";
            Logkayit(Environment.NewLine + errormessage);
            return errormessage;
        }
        MesajEvent("SatisGonder2");
        foreach (DataRow item in SatisData.Rows)
        {
            // The limit check sums each line's total: price times quantity, less its discount.
            toplamtutar = toplamtutar + (double)item["fiyat"] * (double)item["miktar"] - (double)item["indirim"];

            // Only the last row with a bad department is named in the message.
            if ((int)item["dep"] < 0 || (int)item["dep"] > 12)
            {
                hatalikdv = (string)item["urunack"];
            }
        }
        MesajEvent("SatisGonder3");
        if (hatalikdv != "")
        {
            MesajEvent(hatalikdv + " Adındaki Ürünün Kdv Departmanı Hatalı.");
                errormessage = hatalikdv + " Adındaki Ürünün Kdv Departmanı Hatalı.";

            Logkayit(Environment.NewLine + errormessage);
            return errormessage;
        }
        MesajEvent("SatisGonder4");
        // Two rows of 60.00 × 1 with no discount total 120.00, so a FisLimiti of 100 raises
        // FaturaKontrolEvent and sells nothing.
        if (toplamtutar > FisLimiti)
        {
            FaturaKontrolEvent();
            return errormessage;
        }
        MesajEvent("SatisGonder5");
        if (hatalikdv == "")
        {
            MesajEvent("SatisGonder6");
            foreach (DataRow row in SatisData.Rows)
            {
                MesajEvent("SatisGonder7");
                string UBarkod = "";
                if (urunbarkoduyazdir)
                {
                    UBarkod = row["barkod"].ToString();
                }
                // Quantity and prices go through TutarDoubletoUint32Tostring and are always in
                // hundredths: 2.5 units are sent as 250.
                MesajEvent("DepartmentSale" +UBarkod + " - " + row["urunack"].ToString() + " - " + ((int)row["dep"]).ToString() + " - " + Convert.ToUInt32(TutarDoubletoUint32Tostring((double)row["miktar"])).ToString() + " - " + ((byte)row["birim"]).ToString() + " - " + TutarDoubletoUint32Tostring((double)row["fiyat"]) + " - " + row["indirimack"].ToString() + " - " + TutarDoubletoUint32Tostring((double)row["indirim"]));
                bool lineSold = DepartmentSale(UBarkod, row["urunack"].ToString(), (int)row["dep"], Convert.ToUInt32(TutarDoubletoUint32Tostring((double)row["miktar"])), (byte)row["birim"], TutarDoubletoUint32Tostring((double)row["fiyat"]), row["indirimack"].ToString(),TutarDoubletoUint32Tostring((double)row["indirim"]));
                // The first failed line stops the loop; lines sold before it stay on the device's
                // open receipt.
                if (lineSold == false)
                {
                   satisiptalbool = true;
                   MesajEvent("Satış Durduruldu." + HataMesaji);
                    errormessage = "Satış Durduruldu." + HataMesaji;
                    return errormessage;
                }
            }

            // Sent only when every row sold.
            MesajEvent("<FisYazdirmaTamam>");
        }

        return errormessage;
    }

    /// <summary>
    /// Sells the basket as an invoice. It validates the input, fills the invoice data, starts a
    /// session if none is open, sets the invoice and header, then sells every basket row. Unlike
    /// SatisGonder it does not compare the total with FisLimiti.
    /// </summary>
    public string FaturaSatisGonder(FaturaTuru FaturaTipi, string FaturaNo, string TcNo, string VergiNo, DateTime FaturaTarihi)
    {
        double toplamtutar = 0;
        string hatalikdv = "";
        String errormessage = "";

        // FaturaNo holds fields separated by "<1>", and the first field is discarded. The three
        // extra markers keep indexes 1 to 3 in range: "X<1>A12<1>1" yields invoice number "A12"
        // and flag "1", while a bare "A12" gives an empty invoice number.
        String[] FatDetay = (FaturaNo+"<1><1><1>").Split(new string[] { "<1>" }, StringSplitOptions.None);

        string strFaturaNo =  FatDetay[1];
        string strCiro =  FatDetay[2];
        string strFor =  FatDetay[3];

        if (DepartmanKdvListe.Count == 0)
        {
            MesajEvent("Kdv Departmanları Bulunamadı");
            errormessage = "Kdv Departmanları Bulunamadı";
            return errormessage;
        }

        foreach (DataRow item in SatisData.Rows)
        {
            toplamtutar = toplamtutar + (double)item["fiyat"];

            if ((int)item["dep"] < 0 || (int)item["dep"] > 12)
            {
                hatalikdv = (string)item["urunack"];
            }
        }

        if (hatalikdv != "")
        {
            MesajEvent(hatalikdv + " Adındaki Ürünün Kdv Departmanı Hatalı.");
            errormessage = hatalikdv + " Adındaki Ürünün Kdv Departmanı Hatalı.";
            return errormessage;
        }

        // At least one of TcNo and VergiNo must be non-empty.
        if (TcNo == "" && VergiNo == "")
        {
            MesajEvent("Müşteri TC Kimlik No yada Vergi Kimlik No Gerekli.");
            errormessage = "Müşteri TC Kimlik No yada Vergi Kimlik No Gerekli.";
            return errormessage;
        }

        uint returnCode = (uint)EGmpLLErrReturnValues.GMP_OK;
        ST_TICKET stTicket = new ST_TICKET();
        ST_INVIOCE_INFO stInvoiceInfo = new ST_INVIOCE_INFO();
        ulong trxHandle = 0;
        stInvoiceInfo.source = (byte)FaturaTipi;
        stInvoiceInfo.currency = (ushort)ECurrency.CURRENCY_TL;

        // The invoice number is cut to 16 characters and trimmed, then its text bytes are copied
        // into a 25-byte buffer.
        if (strFaturaNo != "")
        {
            stInvoiceInfo.no = new byte[25];
            string strinvoiceno = strFaturaNo + "                ";
            strinvoiceno = strinvoiceno.Substring(0, 16);
            strinvoiceno = strinvoiceno.Trim();
            ConvertAscToBcdArray(strinvoiceno, ref stInvoiceInfo.no, strinvoiceno.Length);

        }
        // Each identity number is cut to 12 characters and copied into a 12-byte buffer.
        if (TcNo != "")
        {
            stInvoiceInfo.tck_no = new byte[12];
            string strTcNo = TcNo + "             ";
            strTcNo = strTcNo.Substring(0, 12);
            strTcNo = strTcNo.Trim();
            ConvertAscToBcdArray(strTcNo, ref stInvoiceInfo.tck_no, strTcNo.Length);
        }
        if (VergiNo != "")
        {
            stInvoiceInfo.vk_no = new byte[12];
            string strVergiNo = VergiNo + "             ";
            strVergiNo = strVergiNo.Substring(0, 12);
            strVergiNo = strVergiNo.Trim();
            
            ConvertAscToBcdArray(strVergiNo, ref stInvoiceInfo.vk_no, strVergiNo.Length);
        }
        // The date is built as ddMMyy and each digit pair is read as a hex byte, so day 25 becomes
        // 0x25. The three bytes are then reversed into year, month, day order.
        stInvoiceInfo.date = new byte[3];
        String strTarih = FaturaTarihi.Day.ToString().PadLeft(2, '0') + FaturaTarihi.Month.ToString().PadLeft(2, '0') + FaturaTarihi.Year.ToString().Substring(2, 2).PadLeft(2, '0');
        ConvertStringToHexArray(strTarih, ref stInvoiceInfo.date, 3);
        Array.Reverse(stInvoiceInfo.date);

        // A "1" in the third FaturaNo field sets the lowest bit of the invoice flag.
        if (strCiro.Equals("1"))
        {
            stInvoiceInfo.flag |= 1; //e-arsiv fatura faturalı cari hesap
        }

        // Session errors here are only reported; the method carries on to FP3_SetInvoice with
        // whatever handle was stored.
        if (GetTransactionHandle(CurrentInterface) == 0)
        { // session is not started
            returnCode = GMPSmartDLL.FP3_Start(CurrentInterface, ref trxHandle, isBackground,
                GetUniqueIdByInterface(CurrentInterface), 24,
                null, 0, null, 0, 500000);
            Logkayit("FP3_Start: " + returnCode.ToString() + " >>>> Fatura İşlemi");
            AddTrxHandles(CurrentInterface, trxHandle, isBackground);
            if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
                HandleErrorCode("11", returnCode);

            ulong retVal = 0;
            // Option flags 7 | 64 here, where StartTicket uses 7 alone.
            returnCode = GMPSmartDLL.FP3_OptionFlags(CurrentInterface, GetTransactionHandle(CurrentInterface), ref retVal, 7 | 64, 0, 500000);
            Logkayit("FP3_OptionFlags: " + returnCode.ToString() + " >>>> Fatura İşlemi");
            if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
                HandleErrorCode("12", returnCode);
        }

        returnCode = Json_GMPSmartDLL.FP3_SetInvoice(CurrentInterface, GetTransactionHandle(CurrentInterface), ref stInvoiceInfo, ref stTicket, 500000);
        Logkayit("FP3_SetInvoice: " + returnCode.ToString() + " >>>> Fatura İşlemi");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("13", returnCode);
            MesajEvent("Fatura Satış Durduruldu.1" + HataMesaji);
            errormessage = "Fatura Satış Durduruldu.1" + HataMesaji;
            return errormessage;
        }


        // 0x081E from the header call is let through and the sale goes on; only GMP_OK raises
        // "<FaturaTamam>".
        returnCode = GMPSmartDLL.FP3_TicketHeader(CurrentInterface, GetTransactionHandle(CurrentInterface), TTicketType.TInvoice, 500000);
        Logkayit("FP3_TicketHeader: " + returnCode.ToString() + " >>>> Fatura İşlemi");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK && returnCode != 0x081E)
        {
            HandleErrorCode("14", returnCode);
            MesajEvent("Fatura Satış Durduruldu.2" + HataMesaji);
            errormessage = "Fatura Satış Durduruldu.2" + HataMesaji;
            return errormessage;
        }
        if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            MesajEvent("<FaturaTamam>");
        }

        if (errormessage == "")
        {
            foreach (DataRow row in SatisData.Rows)
            {
                string UBarkod = "";
                if (urunbarkoduyazdir)
                {
                    UBarkod = row["barkod"].ToString();
                }
                // The session is already open, so StartTicket makes no call and each line joins
                // this invoice.
                bool lineSold = DepartmentSale(UBarkod,row["urunack"].ToString(), (int)row["dep"], Convert.ToUInt32(TutarDoubletoUint32Tostring((double)row["miktar"])), (byte)row["birim"], TutarDoubletoUint32Tostring((double)row["fiyat"]), row["indirimack"].ToString(), TutarDoubletoUint32Tostring((double)row["indirim"]));
                if (lineSold == false)
                {
                    satisiptalbool = true;
                    MesajEvent("Fatura Satış Durduruldu.3" + HataMesaji);
                    errormessage = "Fatura Satış Durduruldu.3" + HataMesaji;
                    return errormessage;
                }
            }
            MesajEvent("<FisYazdirmaTamam>");
        }
        return errormessage;
    }

    /// <summary>
    /// Asks the device for the subtotal of the open receipt and passes the returned ticket and
    /// payments to the host; a failure is only reported through HandleErrorCode.
    /// </summary>
    public void aratoplam()
    {
        uint returnCode;
        ST_TICKET stTicket = new ST_TICKET();
        returnCode = Json_GMPSmartDLL.FP3_Pretotal(CurrentInterface, GetTransactionHandle(CurrentInterface), ref stTicket, 500000);
        Logkayit("FP3_Pretotal: " + returnCode.ToString() + " >>>> Ara Toplam");

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("16", returnCode);
            return;
        }
        FisBilgileriEvent(stTicket);

        odemelistesi(stTicket);
    }

    /// <summary>
    /// Turns an amount into whole hundredths as text by formatting with two decimals and removing
    /// the separator: 12.5 gives "12.50" and then "1250", and 0.07 gives "7". Rounding happens in
    /// the formatting, and a value past int range throws OverflowException.
    /// </summary>
    public string TutarDoubletoUint32Tostring(double tutar)
    {
        int res = 0;
        res = Convert.ToInt32(tutar.ToString("#0.00").ToString().Replace(",", "").Replace(".", ""));
        return res.ToString();
    }

    /// <summary>
    /// VoidAll already raises FisiptalEvent on its success path, so a successful call here raises
    /// it twice. satisiptalbool is cleared only here.
    /// </summary>
    public bool Satisiptal()
    {
        MesajEvent("Geçerli Fişler İptal Ediliyor.");
        if (VoidAll() == 0)
        {
            satisiptalbool = false;
            FisiptalEvent();
            return true;
        }
        return false;
    }

    /// <summary>
    /// Sells one basket line by department. miktar arrives in hundredths, and the price and
    /// discount arrive as hundredths text that getAmount reads back.
    /// </summary>
    private bool DepartmentSale(string barkod, string urunack,int dep, uint miktar,byte birim,string fiyat,string indirimaçiklama,string indirimtutari)
    {
        uint returnCode;
        ushort currency = (ushort)ECurrency.CURRENCY_TL;

        ST_TICKET stTicket = new ST_TICKET();
        ST_ITEM stItem = new ST_ITEM();

        Logkayit("dep: " + dep.ToString());

        //sale id
        stItem.type = 1;
        //department
        stItem.subType = 0;
        stItem.deptIndex = (byte)dep;
        stItem.amount = (uint)getAmount(fiyat);
        stItem.currency = currency;
        stItem.count = miktar;
        stItem.unitType = birim;

        stItem.pluPriceIndex = 0;
        // miktar comes in as hundredths too, so 2.5 units arrive as 250.
        stItem.countPrecition = 2;

        stItem.name = urunack;
        stItem.barcode = barkod;

        Logkayit("stItem: " + stItem.ToString());

        // A discount is attached only when its hundredths value is above 0, as a promotion of type
        // 1 carrying the discount text.
        if (getAmount(indirimtutari) > 0)
        {
            stItem.promotion = new promotion();
            stItem.promotion.amount = getAmount(indirimtutari);
            stItem.promotion.type = 1;
            stItem.promotion.ticketMsg = indirimaçiklama;
        }

        // The sale is retried until the device returns something other than 0x081D. On that code
        // the active transaction is closed and StartTicket opens a fresh one on the next pass; a
        // close that fails ends the sale with its code.
        while (true)
        {
            returnCode = StartTicket(TTicketType.TProcessSale);
            Logkayit(Environment.NewLine + returnCode.ToString());
            if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK) mesajyaz("StartTicket :", returnCode);
            if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                return false;
            }

            stTicket.SaleInfo[0] = new ST_SALEINFO();

            returnCode = Json_GMPSmartDLL.FP3_ItemSale(CurrentInterface, GetTransactionHandle(CurrentInterface), ref stItem, ref stTicket, 500000);
            Logkayit("FP3_ItemSale: " + returnCode.ToString() + " >>>> Satış İşlemi");
            // On success the new ticket state is sent to the host at once.
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                FisBilgileriEvent(stTicket);
                odemelistesi(stTicket);
            }
            if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK) mesajyaz("FP3_ItemSale :", returnCode);
            // This code raises FaturaKontrolEvent and sends the ticket. Because it is not GMP_OK,
            // the method still returns false after the loop.
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_REQUEST_TRANSACTION_APPROVED_FOR_PRINTING)
            {
                FaturaKontrolEvent();
                HandleErrorCode("17", returnCode);
                FisBilgileriEvent(stTicket);
                odemelistesi(stTicket);
            }
            if (returnCode != 0x081D)
            {
                break;
            }
            else
            {
                ulong trxHandle = GetTransactionHandle(CurrentInterface);
                returnCode = GMPSmartDLL.FP3_Close(CurrentInterface, trxHandle, 500000);
                Logkayit("FP3_Close: " + returnCode.ToString() + " >>>> Satış İşlemi");
                // The handle is cleared only when close succeeds. If close fails, the old handle
                // stays, so the loop stops instead of selling into it again.
                if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
                    DeleteTrxHandles(CurrentInterface, trxHandle);
                else
                    break;
            }
        }

        // Any code other than GMP_OK, a failed close included, is reported with the label "18" and
        // the line counts as not sold.
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("18", returnCode);
            return false;
        }

        return true;
    }

    /// <summary>
    /// Pays in TL cash through GetPayment. The amount is sent in hundredths, or as 0 when
    /// nakittutar is 0 or less. Returns true when GetPayment's final code is GMP_OK: for a partial
    /// payment that is the payment code, for a full one the code of the last print or close step
    /// reached.
    /// </summary>
    public bool Nakit(double nakittutar)
    {
        uint returnCode;
        uint ticketAmount = 0;
        ushort currency = (ushort)ECurrency.CURRENCY_TL;

        ST_PAYMENT_REQUEST[] stPaymentRequest = new ST_PAYMENT_REQUEST[1];
        for (int i = 0; i < stPaymentRequest.Length; i++)
        {
            stPaymentRequest[i] = new ST_PAYMENT_REQUEST();
        }

        if (nakittutar > 0)
        {
            // 12.5 becomes 1250.
            ticketAmount = (uint)getAmount(TutarDoubletoUint32Tostring(nakittutar));
        }

        stPaymentRequest[0].typeOfPayment = (ulong)EPaymentType.PAYMENT_CASH_TL;
        stPaymentRequest[0].subtypeOfPayment = (uint)EPaymentSubtypes.PAYMENT_SUBTYPE_PROCESS_ON_POS;
        stPaymentRequest[0].payAmount = ticketAmount;
        stPaymentRequest[0].payAmountCurrencyCode = currency;

        returnCode = GetPayment(stPaymentRequest, 1); Logkayit("GetPayment: " + returnCode.ToString() + " >>>> Nakit İşlemi");

        mesajyaz("Nakit Satış Sonu :", returnCode);

        if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Nakit Satış Tamamlandı.", returnCode);
            return true;
        }

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Nakit Satış Error :", returnCode);
        }

        return false;
    }

    /// <summary>
    /// Pays by card through GetPayment. The application list fetched here only confirms that one
    /// exists; the bank comes from stPaymentApplicationInfo2[bankaindex], filled earlier by
    /// BankaAl.
    /// </summary>
    public bool kredi(int bankaindex,double tutar ,cekimturu KrediCekimturu, int taksit)
    {
        byte retVal = 0;
        byte numPaymentApps = 0;
        int akttutar = 0;
        // Same hundredths conversion as TutarDoubletoUint32Tostring: 99.9 becomes 9990.
        akttutar = Convert.ToInt32(tutar.ToString("#0.00").ToString().Replace(",", "").Replace(".", ""));
        int taksitsayisi = 0;
        ST_PAYMENT_APPLICATION_INFO[] stPaymentApplicationInfo = new ST_PAYMENT_APPLICATION_INFO[24];
        uint ticketAmount = (uint)getAmount(akttutar.ToString());
        uint returnCode;

        ushort currency = (ushort)ECurrency.CURRENCY_TL;

        returnCode = Json_GMPSmartDLL.FP3_GetPaymentApplicationInfo(CurrentInterface, ref retVal, ref numPaymentApps,
                              ref stPaymentApplicationInfo, stPaymentApplicationInfo.Length); Logkayit("FP3_GetPaymentApplicationInfo: " + returnCode.ToString() + " >>>> Kredi İşlemi");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
            HandleErrorCode("19", returnCode);
        else if (numPaymentApps == 0)
            mesajyaz("FP3_GetPaymentApplicationInfo :", returnCode);
        else
        {

            ST_PAYMENT_REQUEST[] stPaymentRequest = new ST_PAYMENT_REQUEST[1];
            for (int i = 0; i < stPaymentRequest.Length; i++)
            {
                stPaymentRequest[i] = new ST_PAYMENT_REQUEST();
            }
            if (KrediCekimturu == cekimturu.CihazTanimli)
            {
                stPaymentRequest[0].subtypeOfPayment = (byte)EPaymentSubtypes.PAYMENT_SUBTYPE_PROCESS_ON_POS;
            }
            else if (KrediCekimturu == cekimturu.Satıs)
            {
                stPaymentRequest[0].subtypeOfPayment = (byte)EPaymentSubtypes.PAYMENT_SUBTYPE_SALE;
            }
            else if (KrediCekimturu == cekimturu.Puan)
            {
                stPaymentRequest[0].subtypeOfPayment = (byte)EPaymentSubtypes.PAYMENT_SUBTYPE_LOYALTY_PUAN;
            }
            else if (KrediCekimturu == cekimturu.TaksitliSatis)
            {
                taksitsayisi = taksit;
                stPaymentRequest[0].subtypeOfPayment = (byte)EPaymentSubtypes.PAYMENT_SUBTYPE_INSTALMENT_SALE;
            }

            uint LoyaltyAmount = 0;
            // For a points sale the full amount is also sent as the bonus amount.
            if (stPaymentRequest[0].subtypeOfPayment == (byte)EPaymentSubtypes.PAYMENT_SUBTYPE_LOYALTY_PUAN)
            {
                LoyaltyAmount = ticketAmount;
            }

            // Throws when BankaAl has not filled the array or when bankaindex is outside 0 to 23;
            // an empty slot sends BKM id 0.
            pstPaymentApplicationInfoSelected = stPaymentApplicationInfo2[bankaindex];
            stPaymentRequest[0].typeOfPayment = (byte)EPaymentType.PAYMENT_BANK_CARD;
            stPaymentRequest[0].payAmount = ticketAmount;
            stPaymentRequest[0].payAmountBonus = LoyaltyAmount;
            stPaymentRequest[0].payAmountCurrencyCode = currency;

            if (pstPaymentApplicationInfoSelected == null) stPaymentRequest[0].bankBkmId = 0;
            else stPaymentRequest[0].bankBkmId = pstPaymentApplicationInfoSelected.u16BKMId;
            stPaymentRequest[0].numberOfinstallments = (ushort)taksitsayisi;

            stPaymentRequest[0].transactionFlag = 0;
            // Fixed sample text goes as raw data for the payment application, with its byte
            // length.
            stPaymentRequest[0].rawData = Encoding.Default.GetBytes("RawData from external application for the payment application");
            stPaymentRequest[0].rawDataLen = (ushort)(stPaymentRequest[0].rawData.Length);
            returnCode = GetPayment(stPaymentRequest, 1);
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                mesajyaz("Kredili Satış Tamamlandı. :", returnCode);
                return true;
            }

            if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                mesajyaz("Kredili Satış Error :", returnCode);
            }
        }
        return false;
    }

    /// <summary>
    /// Maps the host's payment kind to the device type and a printed name, then pays through
    /// GetPayment with the process-on-POS subtype. odemeaciklamasi replaces the default name when
    /// it is not empty.
    /// </summary>
    public bool DigerOdeme(double nakittutar, DigerOdemeTuru odemeturu, string odemeaciklamasi)
    {
        uint returnCode;
        uint ticketAmount = 0;
        ushort currency = (ushort)ECurrency.CURRENCY_TL;

        // Amount in hundredths: 15.75 becomes 1575.
        ticketAmount = (uint)getAmount(TutarDoubletoUint32Tostring(nakittutar));

        string PaymentAp = "";
        switch (odemeturu)
        {
            case DigerOdemeTuru.PAYMENT_CASH_CURRENCY:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_CASH_CURRENCY;
                PaymentAp = "DÖVİZ";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_YEMEKCEKI:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_YEMEKCEKI;
                PaymentAp = "YEMEK ÇEKİ";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_MOBILE:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_MOBILE;
                PaymentAp = "MOBİL ODEME";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_HEDIYE_CEKI:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_HEDIYE_CEKI;
                PaymentAp = "HEDİYE ÇEKİ";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_IKRAM:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_IKRAM;
                PaymentAp = "İKRAM";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_ODEMESIZ:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_ODEMESIZ;
                PaymentAp = "ÖDEMESİZ";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_KAPORA:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_KAPORA;
                PaymentAp = "KAPORA";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_PUAN:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_PUAN;
                PaymentAp = "PUAN";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_GIDER_PUSULASI:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_GIDER_PUSULASI;
                PaymentAp = "GİDER PUSULASI";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_BANKA_TRANSFERI:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_BANKA_TRANSFERI;
                PaymentAp = "BANKA TRANSFERİ";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_CEK:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_CEK;
                PaymentAp = "ÇEK";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_ACIK_HESAP:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_ACIK_HESAP;
                PaymentAp = "AÇIK HESAP";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_BANK_CARD:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_BANK_CARD;
                PaymentAp = "KREDI";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_CASH_TL:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_CASH_TL;
                PaymentAp = "NAKIT TL";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_EPARA_HIZLI_PARA:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_EPARA_HIZLI_PARA;
                PaymentAp = "EPARA";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_SANAL_POS:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_SANAL_POS;
                PaymentAp = "SANAL POS";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_ULASIM_KARTI:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_ULASIM_KARTI;
                PaymentAp = "ULASIM KARTI";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_TR_KAREKOD_CARD:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_TR_KAREKOD_CARD;
                PaymentAp = "KAREKOD KART";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
            case DigerOdemeTuru.PAYMENT_TR_KAREKOD_FAST:
                m_PaymentType = (ulong)EPaymentType.PAYMENT_TR_KAREKOD_FAST;
                PaymentAp = "KAREKOD";
                if (odemeaciklamasi != "") { PaymentAp = odemeaciklamasi; }
                break;
        }
        ST_PAYMENT_REQUEST[] stPaymentRequest = new ST_PAYMENT_REQUEST[1];
        for (int i = 0; i < stPaymentRequest.Length; i++)
        {
            stPaymentRequest[i] = new ST_PAYMENT_REQUEST();
        }

        stPaymentRequest[0].typeOfPayment = m_PaymentType;
        stPaymentRequest[0].subtypeOfPayment = (uint)EPaymentSubtypes.PAYMENT_SUBTYPE_PROCESS_ON_POS;
        stPaymentRequest[0].payAmount = ticketAmount;
        stPaymentRequest[0].payAmountCurrencyCode = currency;
        stPaymentRequest[0].paymentName = PaymentAp;

        returnCode = GetPayment(stPaymentRequest, 1);

        mesajyaz("Diger Odeme Satış Sonu :", returnCode);

        if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Diger Odeme Tamamlandı.", returnCode);
            return true;
        }

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Diger Odeme Error :", returnCode);
        }

        return false;
    }


    /// <summary>
    /// Records a current-account collection. The name, TCKN, document number and a non-zero amount
    /// are required; VKN may be empty. It opens a session through StartTicket if none is open and
    /// returns after the device call, without going through GetPayment.
    /// </summary>
    public bool CariHesapTahsilat(string musteriadi, string TCKN, string VKN, string BelgeNo, DateTime BelgeDate, double Tutar)
    {
        if(musteriadi=="")
        {
            return false;
        }
        if (TCKN == "")
        {
            return false;
        }
        if (BelgeNo == "")
        {
            return false;
        }
        if (Tutar == 0)
        {
            return false;
        }

        uint returnCode;
        ST_TICKET stTicket = new ST_TICKET();
        uint ticketAmount = 0;
        ticketAmount = (uint) getAmount(TutarDoubletoUint32Tostring(Tutar));
        // The document date goes as ddMMyy text with a two-digit year, not packed into bytes as in
        // FaturaSatisGonder.
        string strIlkTarih = BelgeDate.Day.ToString().PadLeft(2, '0') + BelgeDate.Month.ToString().PadLeft(2, '0') + BelgeDate.Year.ToString().Substring(2, 2).PadLeft(2, '0');
        returnCode = StartTicket(TTicketType.TCariHesap);
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Hata Olştu.", returnCode);
            return false;
        }
        returnCode = Json_GMPSmartDLL.Json_FP3_CariHesap(CurrentInterface,GetTransactionHandle(CurrentInterface), Convert.ToInt32(ticketAmount),
                                           ref stTicket, musteriadi, TCKN, VKN, BelgeNo, strIlkTarih, 500000);
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Hata Olştu.", returnCode);
            return false;
        }

        return true;
    }

    /// <summary>
    /// Sends stPaymentRequest[0] as one payment and reports it. Once the receipt is fully paid it
    /// runs the print sequence and closes the transaction. The value returned is the last device
    /// code: the payment code while the receipt stays open, or else the code of the last print or
    /// close step reached.
    /// </summary>
    private uint GetPayment(ST_PAYMENT_REQUEST[] stPaymentRequest, int numberOfPayments)
    {
        MesajEvent("GetPayment-Start");
        uint returnCode;
        ST_TICKET stTicket = new ST_TICKET();
        returnCode = Json_GMPSmartDLL.FP3_Payment(CurrentInterface, GetTransactionHandle(CurrentInterface), ref stPaymentRequest[0],
                                             ref stTicket, 500000);
        Logkayit("FP3_Payment: " + returnCode.ToString() + " >>>> Ödeme İşlemleri");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            // On a refused payment the host gets "-Odemevazgec-" and no ticket or payment events.
            HandleErrorCode("GetPayment", returnCode);
            MesajEvent("-Odemevazgec-");
            return returnCode;
        }
        // Each bank payment adds seven "<2>"-separated fields ended by "<2><1>", and the whole
        // list is sent between "<0>" markers after "-odemeler-".
        String strodemlist = "";
        for (int idx = 0; idx < stTicket.stPayment.Length;idx++ )
        {
            if(stTicket.stPayment[idx]!=null)
            {
                if (stTicket.stPayment[idx].stBankPayment.bankName.ToString()!="")
                {
                    strodemlist = strodemlist + "<2>" + stTicket.stPayment[idx].stBankPayment.bankName.ToString();
                    strodemlist = strodemlist + "<2>" + stTicket.stPayment[idx].stBankPayment.stCard.holderName;
                    strodemlist = strodemlist + "<2>" + stTicket.stPayment[idx].stBankPayment.bankBkmId.ToString();
                    strodemlist = strodemlist + "<2>" + stTicket.stPayment[idx].stBankPayment.batchNo.ToString();
                    strodemlist = strodemlist + "<2>" + stTicket.stPayment[idx].stBankPayment.stan.ToString();
                    strodemlist = strodemlist + "<2>" + stTicket.stPayment[idx].stBankPayment.terminalId.ToString();
                    strodemlist = strodemlist + "<2>" + stTicket.stPayment[idx].stBankPayment.merchantId.ToString() + "<2><1>";
                
                }
            }
        }
        
       
        MesajEvent("-odemeler-<0>" + strodemlist + "<0>");
        MesajEvent("OKC retcode= " + Convert.ToString(returnCode));
        if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            MesajEvent("-OdemeOk-"+ GetPaymentTypeName(stPaymentRequest[0].typeOfPayment)+"-"+ FormatUintToDoubleString(stPaymentRequest[0].payAmount) + "-" +stPaymentRequest[0].bankBkmId.ToString()+"-");
        }
        
        // The amount to cover is the receipt total plus KatkiPayiAmount; a non-zero kasa avans or
        // invoice total replaces it below.
        uint _TicketAmount = stTicket.TotalReceiptAmount + stTicket.KatkiPayiAmount;
        MesajEvent("OKC TotalReceiptPayment= " + Convert.ToString(stTicket.TotalReceiptPayment) + " TicketAmount= " + Convert.ToString(_TicketAmount));
        string PaymentResponseMessage = "";
        switch (returnCode)
        {
            case (uint)EGmpLLErrReturnValues.GMP_OK:
                if (stPaymentRequest[0].numberOfinstallments != 0) PaymentResponseMessage += string.Format("TAKSIT SAYISI : {0}", stPaymentRequest[0].numberOfinstallments);

                if (stTicket.KasaAvansAmount != 0)
                {
                    PaymentResponseMessage += string.Format("KASA AVANS TOTAL: {0}", formatAmount(stTicket.KasaAvansAmount, ECurrency.CURRENCY_TL));
                    _TicketAmount = stTicket.KasaAvansAmount;
                }
                else if (stTicket.invoiceAmount != 0)
                {
                    PaymentResponseMessage += string.Format("INVOICE TOTAL : {0}", formatAmount(stTicket.invoiceAmount, ECurrency.CURRENCY_TL));
                    _TicketAmount = stTicket.invoiceAmount;
                }
                else if (stTicket.ticketType == (byte)ETicket.TCashierAdvReceipt)
                    PaymentResponseMessage += string.Format("TOTAL : {0}", formatAmount(stTicket.stPayment[0].payAmount, ECurrency.CURRENCY_TL));
                else
                    PaymentResponseMessage += string.Format("TOTAL : {0}", formatAmount(stTicket.TotalReceiptAmount, ECurrency.CURRENCY_TL));

                if (stTicket.CashBackAmount != 0)
                    PaymentResponseMessage += string.Format(Environment.NewLine + "CASHBACK : {0}", formatAmount(stTicket.CashBackAmount, ECurrency.CURRENCY_TL));
                else
                {
                    if (stTicket.ticketType == (byte)ETicket.TCashierAdvReceipt)
                    {
                        PaymentResponseMessage += string.Format(Environment.NewLine + " REMAIN : {0}", formatAmount(stTicket.KasaPaymentAmount, ECurrency.CURRENCY_TL));
                    }
                    else
                    {
                        // A 100,00 TL receipt (10000) with 60,00 TL paid (6000) and no
                        // KasaPaymentAmount prints "40,00 TL" as the remainder.
                        PaymentResponseMessage += string.Format(Environment.NewLine + " REMAIN : {0}", formatAmount(stTicket.KasaPaymentAmount != 0 ? (stTicket.KasaPaymentAmount - stTicket.stPayment[0].payAmount) : (_TicketAmount - stTicket.TotalReceiptPayment), ECurrency.CURRENCY_TL));
                    }
                }

                if (stPaymentRequest[0].typeOfPayment == (ulong)EPaymentType.PAYMENT_BANK_CARD
                    || stPaymentRequest[0].typeOfPayment == (ulong)EPaymentType.PAYMENT_MOBILE)
                {
                    // Bank details come from the last payment, at totalNumberOfPayments - 1.
                    PaymentResponseMessage += string.Format(Environment.NewLine + "{0}", stTicket.stPayment[stTicket.totalNumberOfPayments - 1].stBankPayment.bankName);
                    PaymentResponseMessage += string.Format(Environment.NewLine + "ONAY KODU : {0}", stTicket.stPayment[stTicket.totalNumberOfPayments - 1].stBankPayment.authorizeCode);
                    PaymentResponseMessage += string.Format(Environment.NewLine + "{0}", stTicket.stPayment[stTicket.totalNumberOfPayments - 1].stBankPayment.stCard.pan);
                }
                Logkayit("GetPayment>>> TotalReceiptPayment: " + stTicket.TotalReceiptPayment.ToString());
                Logkayit("GetPayment>>> TicketAmount: " + _TicketAmount.ToString());
                // The print and close steps run only when payments reach the amount; otherwise the
                // receipt stays open for further payments.
                if (stTicket.TotalReceiptPayment >= _TicketAmount)
                {
                    returnCode = GMPSmartDLL.FP3_PrintTotalsAndPayments(CurrentInterface, GetTransactionHandle(CurrentInterface), 500000);

                    Logkayit("FP3_PrintTotalsAndPayments: " + returnCode.ToString() + " >>>> Ödeme İşlemleri");
                    // 0x0820 is let through like GMP_OK in the print steps. Any other code ends
                    // the case with that code as the result and the transaction still open.
                    if ((returnCode != (uint)EGmpLLErrReturnValues.GMP_OK) &&
                        (returnCode != 0x0820))
                        break;

                    returnCode = GMPSmartDLL.FP3_PrintBeforeMF(CurrentInterface, GetTransactionHandle(CurrentInterface), 500000);
                    Logkayit("FP3_PrintBeforeMF: " + returnCode.ToString() + " >>>> Ödeme İşlemleri");
                    if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK
                        && returnCode != 0x0820)
                    break;

                    // All five slots are sent; a slot is null when its Alt_Mesaj text is empty.
                    ST_USER_MESSAGE[] message = new ST_USER_MESSAGE[5];
                    if (Alt_Mesaj1Barkod != "")
                    {
                        message[0] = new ST_USER_MESSAGE();
                        message[0].flag = 0x0100;
                        message[0].message = Alt_Mesaj1Barkod;
                        message[0].len = (byte)message[0].message.Length;
                    }
                    if (Alt_Mesaj2!="")
                    {
                        message[1] = new ST_USER_MESSAGE();
                        message[1].flag = 2 | 16;
                        message[1].message = Alt_Mesaj2;
                        message[1].len = (byte)message[1].message.Length;
                    }
                    if (Alt_Mesaj3 != "")
                    {
                        message[2] = new ST_USER_MESSAGE();
                        message[2].flag = 2 | 16;
                        message[2].message = Alt_Mesaj3;
                        message[2].len = (byte)message[2].message.Length;
                    }
                    if (Alt_Mesaj4 != "")
                    {
                        message[3] = new ST_USER_MESSAGE();
                        message[3].flag = 2 | 16;
                        message[3].message = Alt_Mesaj4;
                        message[3].len = (byte)message[3].message.Length;
                    }
                    if (Alt_Mesaj5 != "")
                    {
                        message[4] = new ST_USER_MESSAGE();
                        message[4].flag = 2 | 16;
                        message[4].message = Alt_Mesaj5;
                        message[4].len = (byte)message[4].message.Length;
                    }
                    // A failure here is only reported, and the MF print still runs.
                    returnCode = Json_GMPSmartDLL.FP3_PrintUserMessage(CurrentInterface, GetTransactionHandle(CurrentInterface),
                                                                       ref message, (ushort)message.Length, ref stTicket, 500000);
                    Logkayit("FP3_PrintUserMessage: " + returnCode.ToString() + " >>>> Ödeme İşlemleri");
                    if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
                        mesajyaz("FP3_PrintUserMessage :", returnCode);

                    returnCode = GMPSmartDLL.FP3_PrintMF(CurrentInterface, GetTransactionHandle(CurrentInterface), 500000);
                    Logkayit("FP3_PrintMF: " + returnCode.ToString() + " >>>> Ödeme İşlemleri");
                    if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
                        mesajyaz("FP3_PrintMF :", returnCode);
                    if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK
                        && returnCode != 0x0820)
                        break;

                    ulong trxHandle = GetTransactionHandle(CurrentInterface);
                    returnCode = GMPSmartDLL.FP3_Close(CurrentInterface, trxHandle, 500000);
                    Logkayit("FP3_Close: " + returnCode.ToString() + " >>>> Ödeme İşlemleri");
                    if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
                        mesajyaz("FP3_Close :", returnCode);

                    // The handle is cleared only after a successful close; a failed close keeps
                    // it.
                    if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
                        DeleteTrxHandles(CurrentInterface, trxHandle);
                }
                else
                {
                    DisplayTransaction(stTicket, false);
                }
                break;

            // 0x0825 and GMP_ERR_LOAD_LOYALTY go to DisplayTransaction, whose body is empty. The
            // loyalty case also adds the bank and application error texts of the last payment.
            case 0x0825:
                DisplayTransaction(stTicket, false);
                break;

            case (uint)EGmpLLErrReturnValues.GMP_ERR_LOAD_LOYALTY:
                DisplayTransaction(stTicket, false);

                if (stTicket.totalNumberOfPayments != 0 && stTicket.stPayment[0] != null)
                {
                    if (stPaymentRequest[0].typeOfPayment == (ulong)EPaymentType.PAYMENT_BANK_CARD
                        || stPaymentRequest[0].typeOfPayment == (ulong)EPaymentType.PAYMENT_MOBILE)
                    {
                        PaymentResponseMessage += string.Format(Environment.NewLine + "{0}({1})", stTicket.stPayment[stTicket.totalNumberOfPayments - 1].stBankPayment.stPaymentErrMessage.ErrorMsg, stTicket.stPayment[stTicket.totalNumberOfPayments - 1].stBankPayment.stPaymentErrMessage.ErrorCode);
                        PaymentResponseMessage += string.Format(Environment.NewLine + "{0}({1})", stTicket.stPayment[stTicket.totalNumberOfPayments - 1].stBankPayment.stPaymentErrMessage.AppErrorMsg, stTicket.stPayment[stTicket.totalNumberOfPayments - 1].stBankPayment.stPaymentErrMessage.AppErrorCode);
                    }
                }
                break;
        }
        // Runs on every path past the payment call: the summary message, HandleErrorCode with the
        // final code, and the ticket and payment events.
        MesajEvent(PaymentResponseMessage);
        HandleErrorCode("20", returnCode);

        FisBilgileriEvent(stTicket);

        odemelistesi(stTicket);
        
        return returnCode;
    }

    /// <summary>
    /// Splits hundredths with a comma and two-digit cents: 1250 gives "12,50 TL" and 5 gives "0,05
    /// TL"; an unlisted currency gets " ?".
    /// </summary>
    public string formatAmount(uint amount, ECurrency currency)
    {
        String res = "";
        res = string.Format("{0},{1:00}", amount / 100, amount % 100);
        switch (currency)
        {
            case ECurrency.CURRENCY_NONE:
                break;
            case ECurrency.CURRENCY_DOLAR:
                res += " $";
                break;
            case ECurrency.CURRENCY_EU:
                res += " €";
                break;
            case ECurrency.CURRENCY_TL:
                res += " TL";
                break;
            default:
                res += " ?";
                break;
        }
        return res;
    }

    /// <summary>
    /// Same split without a currency: 100 gives "1,00".
    /// </summary>
    public string FormatUintToDoubleString(uint amount)
    {
        String res = "";
        res = string.Format("{0},{1:00}", amount / 100, amount % 100);
        return res;
    }

    /// <summary>
    /// Empty body, so calls to it do nothing.
    /// </summary>
    void DisplayTransaction(ST_TICKET pstTicket, bool itemDetail)
    {
    }

    /// <summary>
    /// Looks up the library's text for errorCode and sends it after the code in hex padded to four
    /// digits: 0x15 gives "0015" and 0xF003 gives "F003".
    /// </summary>
    private void mesajyaz(String yer, uint errorCode)
    {
        byte[] errorMessageDetail = new byte[256];
        GMPSmartDLL.GetErrorMessage(errorCode, errorMessageDetail);
        MesajEvent(yer + errorCode.ToString("X2").PadLeft(4, '0') + " : " + GMP_Tools.SetEncoding(errorMessageDetail));
    }

    /// <summary>
    /// Gives text for the listed payment types; any other value, combined flags included, gives
    /// "TANIMSIZ".
    /// </summary>
    public string GetPaymentTypeName(ulong typeOfPayment)
    {
        switch ((EPaymentType)typeOfPayment)
        {
            case EPaymentType.PAYMENT_NULL: return "NULL";
            case EPaymentType.PAYMENT_ALL: return "TÜMÜ";
            case EPaymentType.PAYMENT_CASH_TL: return "NAKIT";
            case EPaymentType.PAYMENT_CASH_CURRENCY: return "NAKIT PARA BIRIMI";
            case EPaymentType.PAYMENT_BANK_CARD: return "BANKA KARTI";
            case EPaymentType.PAYMENT_YEMEKCEKI: return "YEMEK CEKI";
            case EPaymentType.PAYMENT_MOBILE: return "MOBIL";
            case EPaymentType.PAYMENT_HEDIYE_CEKI: return "HEDIYE CEKI";
            case EPaymentType.PAYMENT_IKRAM: return "IKRAM";
            case EPaymentType.PAYMENT_KAPORA: return "KAPORA";
            case EPaymentType.PAYMENT_PUAN: return "PUAN";
            case EPaymentType.PAYMENT_ACIK_HESAP: return "ACIK HESAP";
            case EPaymentType.PAYMENT_CEK: return "CEK";
            case EPaymentType.PAYMENT_OTHER: return "DIGER";
            case EPaymentType.PAYMENT_GIDER_PUSULASI: return "GIDER PUSULASI";
            case EPaymentType.PAYMENT_ODEMESIZ: return "ODEMESIZ";
            case EPaymentType.PAYMENT_BANKA_TRANSFERI: return "BANKA TRANSFERI";
            default:
                return "TANIMSIZ";
        }
    }

    public string GetPaymentSubtypeName(int subtypeOfPayment)
    {
        switch ((EPaymentSubtypes)subtypeOfPayment)
        {
            case EPaymentSubtypes.PAYMENT_SUBTYPE_PROCESS_ON_POS: return "ISLEM POS UZERINDE";
            case EPaymentSubtypes.PAYMENT_SUBTYPE_SALE: return "SATIS";
            case EPaymentSubtypes.PAYMENT_SUBTYPE_INSTALMENT_SALE: return "TAKSITLI SATIS";
            case EPaymentSubtypes.PAYMENT_SUBTYPE_LOYALTY_PUAN: return "PUANLI SATIS";
            case EPaymentSubtypes.PAYMENT_SUBTYPE_ADVANCE_REFUND: return "IADE";
            case EPaymentSubtypes.PAYMENT_SUBTYPE_INSTALLMENT_REFUND: return "TAKSITLI GERI ODEME";
            case EPaymentSubtypes.PAYMENT_SUBTYPE_REFERENCED_REFUND: return "REFERANSLI ODEME";
            case EPaymentSubtypes.PAYMENT_SUBTYPE_REFERENCED_REFUND_WITH_CARD: return "REFERANSLI KARTLI ODEME";
            case EPaymentSubtypes.PAYMENT_SUBTYPE_REFERENCED_REFUND_WITHOUT_CARD: return "REFERANSLI KARTSIZ ODEME";
            default:
                return "TANIMSIZ";
        }
    }

    /// <summary>
    /// 0 and TLV_OKC_ASSIST_VAS_TYPE_ALL both give an empty string; an unlisted value gives
    /// "TYPE_UNKNOWN".
    /// </summary>
    string getAppTypeName(ushort m_typeOfPayment)
    {
        if (m_typeOfPayment == 0)
            return "";
        switch ((EVasType)m_typeOfPayment)
        {
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_ADISYON:
                return "TYPE_ADISYON";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_IN_FLIGHT:
                return "TYPE_IN_FLIGHT";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_WORLDLINE:
                return "TYPE_INGENICO";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_OTHER:
                return "TYPE_OTHER";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_AKTIFNOKTA:
                return "TYPE_AKTIF.";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_MOBIL_ODEME:
                return "TYPE_MOBIL_ODEME";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_OTOPARK:
                return "TYPE_OTOPARK";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_YEMEKCEKI:
                return "TYPE_YEMEKCEKI";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_LOYALTY:
                return "TYPE_LOYALTY";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_PAYMENT:
                return "TYPE_ODEME";
            case EVasType.TLV_OKC_ASSIST_VAS_TYPE_ALL:
                return "";
        }
        return "TYPE_UNKNOWN";
    }

    /// <summary>
    /// Reads the tax rates and departments from the device, rebuilds DepartmanKdvListe, and writes
    /// it to DepartmanKdvListe.txt beside the assembly. A failure in either read returns early and
    /// leaves the previous list as it was.
    /// </summary>
    void departmanal()
    {
        //KDV muhasebe listesi
        ST_TAX_RATE[] stTaxRates = new ST_TAX_RATE[(int)ETaxRates.NR_OF_TOTAL_DIFFERENT_TAX_RATES];
        ST_DEPARTMENT[] stDepartments = new ST_DEPARTMENT[(int)EDepartments.NR_OF_TOTAL_DEPARTMENTS];
        uint returnCode;

        int numberOfTaxRates = 0;
        int numberOfDepartments = 0;

        // The numberOfTotalTaxRates and numberOfTotalDepartments fields receive the device totals
        // by ref.
        returnCode = Json_GMPSmartDLL.FP3_GetTaxRates(CurrentInterface, ref numberOfTotalTaxRates, ref numberOfTaxRates,
                                                                    ref stTaxRates, (int)ETaxRates.NR_OF_TOTAL_DIFFERENT_TAX_RATES); Logkayit("FP3_GetTaxRates: " + returnCode.ToString() + " >>>> Kdv Departman Listesi");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("21", returnCode);
            return;
        }

        returnCode = Json_GMPSmartDLL.FP3_GetDepartments(CurrentInterface, ref numberOfTotalDepartments, ref numberOfDepartments,
                                                                ref stDepartments, (int)EDepartments.NR_OF_TOTAL_DEPARTMENTS); Logkayit("FP3_GetDepartments: " + returnCode.ToString() + " >>>> Departman Al");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("21.5", returnCode);
            return;
        }

        DepartmanKdvListe.Clear();
        // Each department adds its rate once when its tax index is below numberOfTaxRates. A
        // department with a higher index adds nothing, so the later entries move up one position.
        // Rates are hundredths: 800 gives "8.00" and 1 gives "0.01".
        for (int j = 0; j < numberOfDepartments; j++)
        {
            for (int i = 0; i < numberOfTaxRates; i++)
            {
                if (stDepartments[j].u8TaxIndex == i)
                {
                    DepartmanKdvListe.Add(string.Format("{0}.{1}", stTaxRates[i].taxRate / 100,
                                                        (stTaxRates[i].taxRate % 100).ToString().PadLeft(2, '0')));
                }
            }
        }

        String appPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        string liste = "";
        foreach (string s in DepartmanKdvListe)
        {
            liste += s + Environment.NewLine;
        }
        // The file is overwritten on each call, one rate per line; write errors are not caught
        // here.
        System.IO.File.WriteAllText(appPath + "\\DepartmanKdvListe.txt", liste);
    }

    /// <summary>
    /// Reads the payment applications on the device, keeps a copy for kredi, and rebuilds
    /// BankaListe. A failed read or a count of 0 returns early and keeps the old list and copy.
    /// </summary>
    void BankaAl()
    {
        byte retVal = 0;
        byte numPaymentApps = 0;
        ST_PAYMENT_APPLICATION_INFO[] stPaymentApplicationInfo = new ST_PAYMENT_APPLICATION_INFO[24];
        uint returnCode;

        returnCode = Json_GMPSmartDLL.FP3_GetPaymentApplicationInfo(CurrentInterface, ref retVal, ref numPaymentApps,
                                       ref stPaymentApplicationInfo, stPaymentApplicationInfo.Length); Logkayit("FP3_GetPaymentApplicationInfo: " + returnCode.ToString() + " >>>> Banka Bilgileri Listesi");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("FP3_GetPaymentApplicationInfo :", returnCode);
            HandleErrorCode("22", returnCode);
            return;
        }
        else if ((numPaymentApps == 0))
        {
            mesajyaz("FP3_GetPaymentApplicationInfo_No_Item :", returnCode);
            return;
        }

        BankaListe.Clear();
        stPaymentApplicationInfo2 = new ST_PAYMENT_APPLICATION_INFO[24];
        // The whole 24-slot array is copied, not only the filled part.
        Array.Copy(stPaymentApplicationInfo, stPaymentApplicationInfo2, stPaymentApplicationInfo.Length);
        for (int appIndex = 0; appIndex < numPaymentApps; appIndex++)
        {
            string str = "";
            // Each row is the name and two spaces, then the BKM id, the app id in hex, status,
            // priority and type name, each after a "#", and a closing "#".
            str = str + GMP_Tools.GetStringFromBytes(stPaymentApplicationInfo[appIndex].name)
                + "  #" + stPaymentApplicationInfo[appIndex].u16BKMId
                + "#" + stPaymentApplicationInfo[appIndex].u16AppId.ToString("X2")
                + "#" + stPaymentApplicationInfo[appIndex].Status
                + "#" + stPaymentApplicationInfo[appIndex].Priority
                + "#" + getAppTypeName(stPaymentApplicationInfo[appIndex].AppType)
                +"#";

            BankaListe.Add(str);
        }

        // Any earlier selection is dropped; kredi sets it again from bankaindex.
        if (numPaymentApps > 0)
            pstPaymentApplicationInfoSelected = null;


    }

    /// <summary>
    /// Opens the cash drawer; the result is only reported.
    /// </summary>
    public void CekmeceAc()
    {
        uint returnCode;

        returnCode = GMPSmartDLL.FP3_FunctionOpenDrawer(CurrentInterface); Logkayit("FP3_FunctionOpenDrawer: " + returnCode.ToString() + " >>>> Çekmece Aç");
        HandleErrorCode("23", returnCode);
    }
    /// <summary>
    /// Runs the bank end-of-day for Bankaid with a 120000 timeout; the per-bank responses are read
    /// into a local array and not passed on.
    /// </summary>
    public void BankaGunSonu(ushort Bankaid)
    {
        uint returnCode;
        ushort numOfBankResp = 0;
        ST_MULTIPLE_BANK_RESPONSE[] stBankResponse = new ST_MULTIPLE_BANK_RESPONSE[24];
        returnCode = Json_GMPSmartDLL.FP3_FunctionBankingBatch(CurrentInterface, Bankaid, ref numOfBankResp, ref stBankResponse, 120000); Logkayit("FP3_FunctionBankingBatch: " + returnCode.ToString() + " >>>> Banka Gün Sonu");
        HandleErrorCode("24", returnCode);
    }

    /// <summary>
    /// Sends a bank refund referenced by terminal id, batch and STAN. It needs at least one payment
    /// application and all three references non-empty, and BATCHNO and STANNO must be numeric or
    /// Convert.ToUInt32 throws.
    /// </summary>
    public bool Bankaiade(uint tutar, ushort Bankaid, string TERMINALID,string BATCHNO,string STANNO)
    {
        uint returnCode;
        ST_PAYMENT_REQUEST stPaymentRequest = new ST_PAYMENT_REQUEST();

        byte retVal = 0;
        byte numPaymentApps = 0;
        ST_PAYMENT_APPLICATION_INFO[] stPaymentApplicationInfo = new ST_PAYMENT_APPLICATION_INFO[24];

        ST_LOYALTY_SERVICE_INFO[] m_stLoyaltyServiceInfo = new ST_LOYALTY_SERVICE_INFO[32];
        for (int i = 0; i < m_stLoyaltyServiceInfo.Length; i++)
        {
            m_stLoyaltyServiceInfo[i] = new ST_LOYALTY_SERVICE_INFO();
        }

        // The type is three payment kinds combined as flags.
        stPaymentRequest.typeOfPayment = (ulong)(EPaymentType.PAYMENT_BANK_CARD | EPaymentType.PAYMENT_YEMEKCEKI | EPaymentType.PAYMENT_MOBILE);
        stPaymentRequest.subtypeOfPayment = 0;
        stPaymentRequest.payAmountCurrencyCode = (ushort)ECurrency.CURRENCY_TL;

        returnCode = Json_GMPSmartDLL.FP3_GetPaymentApplicationInfo(CurrentInterface, ref retVal, ref numPaymentApps,
                                                                  ref stPaymentApplicationInfo, stPaymentApplicationInfo.Length); Logkayit("FP3_GetPaymentApplicationInfo: " + returnCode.ToString() + " >>>> Banka İade");

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("25", returnCode);
            return false;
        }

        if ((numPaymentApps == 0))
        {
            MesajEvent("ÖKC Üzerinde Ödeme Uygulaması Bulunamadı.");
            return false;
        }

        stPaymentRequest.bankBkmId = Bankaid;
        if (TERMINALID == "")
        {
            MesajEvent("TERMINALID Giriniz");
            return false;
        }

        if (BATCHNO == "")
        {
            MesajEvent("BATCHNO Giriniz");
            return false;
        }
        if (STANNO == "")
        {
            MesajEvent("STANNO Giriniz");
            return false;
        }

        // The terminal id goes as its bytes in the system default encoding.
        stPaymentRequest.terminalId = Encoding.Default.GetBytes(TERMINALID);
        stPaymentRequest.batchNo = Convert.ToUInt32(BATCHNO);        
        stPaymentRequest.stanNo = Convert.ToUInt32(STANNO);

        stPaymentRequest.rawData = Encoding.Default.GetBytes("RawData from external application for the payment application");
        stPaymentRequest.rawDataLen = (ushort)(stPaymentRequest.rawData.Length);

        returnCode = Json_GMPSmartDLL.FP3_FunctionBankingRefund(CurrentInterface, ref stPaymentRequest, 120000); Logkayit("FP3_FunctionBankingRefund: " + returnCode.ToString() + " >>>> Banka iİde");

        HandleErrorCode("26", returnCode);


        if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Banka İptali Tamamlandı. :", returnCode);
            return true;
        }

        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            mesajyaz("Banka İptal Error :", returnCode);
        }

        return false;
    }

    /// <summary>
    /// Runs the device function named by tip; an unlisted tip does nothing. parametre holds fields
    /// separated by "(#)", and the 25 extra separators keep pars[1] to pars[6] in range. pars[1]
    /// and pars[2] are the Z and receipt numbers, pars[3] "1" turns on the date range in pars[4]
    /// and pars[5], and pars[6] is the bank id. For "x(#)12(#)34", pars[1] is "12".
    /// </summary>
    public void Okcislem(String password, String tip, String parametre)
    {
        string[] pars = (parametre + "(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)(#)").Split(new string[] { "(#)" }, StringSplitOptions.None);
        if (tip == "ZRapor")
        {
            uint returnCode;
            ST_FUNCTION_PARAMETERS funcParams = new ST_FUNCTION_PARAMETERS();
            funcParams.Password.supervisor = password;

            // Dates are parsed by Convert.ToDateTime in the current culture and sent as day, month
            // and the last two digits of the year.
            if (pars[3].Equals("1"))
            {
                DateTime dateValue1 = Convert.ToDateTime(pars[4]);
                DateTime dateValue2 = Convert.ToDateTime(pars[5]);

                funcParams.start.date.day = (byte)dateValue1.Day;
                funcParams.start.date.month = (byte)dateValue1.Month;
                funcParams.start.date.year = Convert.ToByte(dateValue1.Year.ToString().Substring(2, 2));

                funcParams.finish.date.day = (byte)dateValue2.Day;
                funcParams.finish.date.month = (byte)dateValue2.Month;
                funcParams.finish.date.year = Convert.ToByte(dateValue2.Year.ToString().Substring(2, 2));
            }

            returnCode = Json_GMPSmartDLL.FP3_FunctionReports(CurrentInterface, (byte)ReportParameter.INITIEREN_OR_LAST_TOTALS, ref funcParams, 120000); Logkayit("FP3_FunctionReports: " + returnCode.ToString() + " >>>> ZRapor");
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                MesajEvent("ZRapor Alındı.");
            }
            HandleErrorCode("27", returnCode);
        }

        else if (tip == "XRapor")
        {
            uint returnCode;
            ST_FUNCTION_PARAMETERS funcParams = new ST_FUNCTION_PARAMETERS();
            funcParams.Password.supervisor = password;

            if (pars[3].Equals("1"))
            {
                DateTime dateValue1 = Convert.ToDateTime(pars[4]);
                DateTime dateValue2 = Convert.ToDateTime(pars[5]);

                funcParams.start.date.day = (byte)dateValue1.Day;
                funcParams.start.date.month = (byte)dateValue1.Month;
                funcParams.start.date.year = Convert.ToByte(dateValue1.Year.ToString().Substring(2, 2));

                funcParams.finish.date.day = (byte)dateValue2.Day;
                funcParams.finish.date.month = (byte)dateValue2.Month;
                funcParams.finish.date.year = Convert.ToByte(dateValue2.Year.ToString().Substring(2, 2));
            }

            returnCode = Json_GMPSmartDLL.FP3_FunctionReports(CurrentInterface, (byte)ReportParameter.TOTALS, ref funcParams, 120000); Logkayit("FP3_FunctionReports: " + returnCode.ToString() + " >>>> XRapor");
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                MesajEvent("ZRapor Alındı.");
            }
            HandleErrorCode("27", returnCode);
        }
        else if (tip == "SonFisKopya")
        {
            uint returnCode;
            ST_FUNCTION_PARAMETERS funcParams = new ST_FUNCTION_PARAMETERS();
            funcParams.Password.supervisor = password;

            // The same Z and receipt numbers go as start and finish, so a single receipt copy is
            // requested.
            funcParams.start.ZNo = Convert.ToUInt32(pars[1]);
            funcParams.finish.ZNo = Convert.ToUInt32(pars[1]);
            funcParams.start.FNo = Convert.ToUInt32(pars[2]);
            funcParams.finish.FNo = Convert.ToUInt32(pars[2]);

            returnCode = Json_GMPSmartDLL.FP3_FunctionReports(CurrentInterface, (byte)ReportParameter.COPY_OF_BILLS, ref funcParams, 120000); Logkayit("FP3_FunctionReports: " + returnCode.ToString() + " >>>> SonFisKopya");
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                MesajEvent("SonFisKopya Alındı.");
            }
            HandleErrorCode("28", returnCode);
        }

        // This if starts a second chain, so it is also tested after the report branches above; the
        // tip values differ, so at most one branch runs.
        if (tip == "BankaGunSonuRapor")
        {
            uint returnCode;

            ushort numOfBankResp = 0;
            ST_MULTIPLE_BANK_RESPONSE[] stBankResponse = new ST_MULTIPLE_BANK_RESPONSE[24];
            returnCode = Json_GMPSmartDLL.FP3_FunctionBankingBatch(CurrentInterface, Convert.ToUInt16(pars[6]), ref numOfBankResp, ref stBankResponse, 120000); Logkayit("FP3_FunctionBankingBatch: " + returnCode.ToString() + " >>>> BankaGunSonuRapor");
            HandleErrorCode("24", returnCode);
        }

        else if (tip == "OkcParametreYukle")
        {
            uint returnCode;

            returnCode = GMPSmartDLL.FP3_FunctionEcrParameter(CurrentInterface, 120000); Logkayit("FP3_FunctionBankingBatch: " + returnCode.ToString() + " >>>> OkcParametreYukle");
        HandleErrorCode("24", returnCode);
        }

        else if (tip == "CekmeceAc")
        {
            uint returnCode;

            returnCode = GMPSmartDLL.FP3_FunctionOpenDrawer(CurrentInterface); Logkayit("FP3_FunctionOpenDrawer: " + returnCode.ToString() + " >>>> Çekmece Aç");
            HandleErrorCode("23", returnCode);
        }

        else if (tip == "BankaParametreYukle")
        {
            uint returnCode;

            returnCode = GMPSmartDLL.FP3_FunctionBankingParameter(CurrentInterface, 120000); Logkayit("FP3_FunctionBankingBatch: " + returnCode.ToString() + " >>>> BankaParametreYukle");
            HandleErrorCode("24", returnCode);
        }
        else if (tip == "KagitCikar")
        {
            uint returnCode;

            returnCode = GMPSmartDLL.FP3_FunctionPaperEject(CurrentInterface); Logkayit("FP3_FunctionOpenDrawer: " + returnCode.ToString() + " >>>> KagitCikar");
            HandleErrorCode("23", returnCode);
        }
        else if (tip == "AylikRapor")
        {
            uint returnCode;
            ST_FUNCTION_PARAMETERS funcParams = new ST_FUNCTION_PARAMETERS();
            funcParams.Password.supervisor = password;

            if (pars[3].Equals("1"))
            {
                DateTime dateValue1 = Convert.ToDateTime(pars[4]);
                DateTime dateValue2 = Convert.ToDateTime(pars[5]);

                funcParams.start.date.day = (byte)dateValue1.Day;
                funcParams.start.date.month = (byte)dateValue1.Month;
                funcParams.start.date.year = Convert.ToByte(dateValue1.Year.ToString().Substring(2, 2));

                funcParams.finish.date.day = (byte)dateValue2.Day;
                funcParams.finish.date.month = (byte)dateValue2.Month;
                funcParams.finish.date.year = Convert.ToByte(dateValue2.Year.ToString().Substring(2, 2));
            }
            // The report is read into DMreport, which is not passed on.
            ST_DM_REPORT DMreport = new ST_DM_REPORT();

            returnCode = Json_GMPSmartDLL.FP3_FunctionReadDM_Report(CurrentInterface, ref funcParams, ref DMreport, 120000); Logkayit("FP3_FunctionOpenDrawer: " + returnCode.ToString() + " >>>> AylikRapor");
            HandleErrorCode("23", returnCode);
        }
        else if (tip == "MaliRapor")
        {
            uint returnCode;
            ST_FUNCTION_PARAMETERS funcParams = new ST_FUNCTION_PARAMETERS();
            funcParams.Password.supervisor = password;

            if (pars[3].Equals("1"))
            {
                DateTime dateValue1 = Convert.ToDateTime(pars[4]);
                DateTime dateValue2 = Convert.ToDateTime(pars[5]);

                funcParams.start.date.day = (byte)dateValue1.Day;
                funcParams.start.date.month = (byte)dateValue1.Month;
                funcParams.start.date.year = Convert.ToByte(dateValue1.Year.ToString().Substring(2, 2));

                funcParams.finish.date.day = (byte)dateValue2.Day;
                funcParams.finish.date.month = (byte)dateValue2.Month;
                funcParams.finish.date.year = Convert.ToByte(dateValue2.Year.ToString().Substring(2, 2));
            }

            returnCode = Json_GMPSmartDLL.FP3_FunctionReports(CurrentInterface, (byte)ReportParameter.FINANCIAL, ref funcParams, 120000); Logkayit("FP3_FunctionReports: " + returnCode.ToString() + " >>>> MaliRapor");
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                MesajEvent("MaliRapor Alındı.");
            }
            HandleErrorCode("27", returnCode);
        }
        else if (tip == "MaliKumulatifRapor")
        {
            uint returnCode;
            ST_FUNCTION_PARAMETERS funcParams = new ST_FUNCTION_PARAMETERS();
            funcParams.Password.supervisor = password;

            if (pars[3].Equals("1"))
            {
                DateTime dateValue1 = Convert.ToDateTime(pars[4]);
                DateTime dateValue2 = Convert.ToDateTime(pars[5]);

                funcParams.start.date.day = (byte)dateValue1.Day;
                funcParams.start.date.month = (byte)dateValue1.Month;
                funcParams.start.date.year = Convert.ToByte(dateValue1.Year.ToString().Substring(2, 2));

                funcParams.finish.date.day = (byte)dateValue2.Day;
                funcParams.finish.date.month = (byte)dateValue2.Month;
                funcParams.finish.date.year = Convert.ToByte(dateValue2.Year.ToString().Substring(2, 2));
            }

            returnCode = Json_GMPSmartDLL.FP3_FunctionReports(CurrentInterface, (byte)ReportParameter.WITHOUT_RESET_FINANCIAL, ref funcParams, 120000); Logkayit("FP3_FunctionReports: " + returnCode.ToString() + " >>>> MaliKumulatifRapor");
            if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
            {
                MesajEvent("MaliKumulatifRapor Alındı.");
            }
            HandleErrorCode("27", returnCode);
        }
    }
    /// <summary>
    /// Voids the payment at the index given as text, 0-based like the NO column from odemelistesi.
    /// Text that does not parse as a 16-bit number returns false.
    /// </summary>
    public bool odemeiptali(string odemeno)
    {
        uint returnCode;
        int paymentIndex;
        ST_TICKET stTicket = new ST_TICKET();

        try
        {
            paymentIndex = Convert.ToInt16(odemeno);
        }
        catch
        {
            return false;
        }
        returnCode = Json_GMPSmartDLL.FP3_VoidPayment(CurrentInterface, GetTransactionHandle(CurrentInterface), (ushort)paymentIndex, ref stTicket, 500000); Logkayit("FP3_VoidPayment: " + returnCode.ToString() + " >>>> Ödeme İptali");

        if (returnCode == (uint)EGmpLLErrReturnValues.GMP_ERR_PAYMENT_NOT_FOUND)
        {
            MesajEvent("Odeme Numarası Kullanılmıyor.");
            return false;
        }
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("29", returnCode);
            return false;
        }
        if (returnCode == (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            // The message reads the voided payment from the returned ticket at the same index.
            MesajEvent("-OdemeiptalOk-" + GetPaymentTypeName(stTicket.stPayment[paymentIndex].typeOfPayment) + "-" + FormatUintToDoubleString(stTicket.stPayment[paymentIndex].payAmount) + "-" + stTicket.stPayment[paymentIndex].stBankPayment.bankBkmId.ToString() + "-");
        }

        FisBilgileriEvent(stTicket);

        odemelistesi(stTicket);

        return true;

    }


    /// <summary>
    /// Builds the payment table for OdemeBilgileriEvent and raises the event once on each return
    /// path. An empty table goes out when reading the payments throws, when no payment has an
    /// original amount, or when the payments equal the receipt total. Otherwise the ticket is read
    /// again from the device, and each payment with an amount above 0 and no flags becomes a row.
    /// </summary>
    private void odemelistesi(ST_TICKET stTicket)
    {
        uint returnCode;
        System.Data.DataTable TodemeData = new System.Data.DataTable();
        TodemeData.Columns.Add("NO");
        TodemeData.Columns.Add("ODEMETIPI");
        TodemeData.Columns.Add("ODEMEACK");
        TodemeData.Columns.Add("FLAG");
        TodemeData.Columns.Add("TARIH");
        TodemeData.Columns.Add("GERCEKTUTAR");
        TodemeData.Columns.Add("ISLEMTUTARI");
        TodemeData.Columns.Add("DOVIZ");
        TodemeData.Columns.Add("BANKA");
        TodemeData.Columns.Add("CARD");
        TodemeData.Columns.Add("BANKAID");
        TodemeData.Columns.Add("BATCHNO");
        TodemeData.Columns.Add("STANNO");
        TodemeData.Columns.Add("TERMINALID");
        TodemeData.Columns.Add("ISYERINO");
        
        int hasPayment = 0;

        try
        {
            // A null payment slot within totalNumberOfPayments throws here, and the catch sends an
            // empty table.
            for (int i = 0; i < stTicket.totalNumberOfPayments; i++)
            {
                if (stTicket.stPayment[i].orgAmount != 0) hasPayment = 1;
            }
        }
        catch
        {
            OdemeBilgileriEvent(TodemeData);
            return;
        }
        if (hasPayment == 0)
        {
            OdemeBilgileriEvent(TodemeData);
            return;
        }

        if (stTicket.TotalReceiptAmount == stTicket.TotalReceiptPayment)
        {
            OdemeBilgileriEvent(TodemeData);

            return;
        }
        returnCode = Json_GMPSmartDLL.FP3_GetTicket(CurrentInterface, GetTransactionHandle(CurrentInterface),
                                         ref stTicket, 500000); Logkayit("FP3_GetTicket: " + returnCode.ToString() + " >>>> Ödeme listesi Al");
        if (returnCode != (uint)EGmpLLErrReturnValues.GMP_OK)
        {
            HandleErrorCode("30", returnCode);
            OdemeBilgileriEvent(TodemeData);
            return;
        }
        for (int i = 0; i < stTicket.totalNumberOfPayments; i++)
        {
            if (stTicket.stPayment[i].orgAmount > 0 && stTicket.stPayment[i].flags == 0)
            {
                DataRow newrow = TodemeData.NewRow();
                // NO is the slot index, which odemeiptali takes as its payment number.
                newrow["NO"]=i;
                newrow["ODEMETIPI"] = (GetPaymentTypeName(stTicket.stPayment[i].typeOfPayment));
                newrow["ODEMEACK"] =(GetPaymentSubtypeName(stTicket.stPayment[i].subtypeOfPayment));
                newrow["FLAG"]= (stTicket.stPayment[i].flags.ToString());
                newrow["TARIH"]=(numerictotarih(stTicket.stPayment[i].dateOfPayment));
                newrow["GERCEKTUTAR"]=(FormatUintToDoubleString(stTicket.stPayment[i].orgAmount));
                newrow["ISLEMTUTARI"]=(FormatUintToDoubleString(stTicket.stPayment[i].payAmount));
                newrow["DOVIZ"] = (stTicket.stPayment[i].cashBackAmountInTL);

                if (stTicket.stPayment[i].stBankPayment.bankName.ToString() != "")
                {
                    newrow["BANKA"] = (stTicket.stPayment[i].stBankPayment.bankName.ToString());
                    newrow["CARD"] = (stTicket.stPayment[i].stBankPayment.stCard.holderName);
                    newrow["BANKAID"] = (stTicket.stPayment[i].stBankPayment.bankBkmId.ToString());
                    newrow["BATCHNO"] = (stTicket.stPayment[i].stBankPayment.batchNo.ToString());
                    newrow["STANNO"] = (stTicket.stPayment[i].stBankPayment.stan.ToString());
                    newrow["TERMINALID"] = (stTicket.stPayment[i].stBankPayment.terminalId.ToString());
                    newrow["ISYERINO"] = (stTicket.stPayment[i].stBankPayment.merchantId.ToString());
                }
                TodemeData.Rows.Add(newrow);
            }
        }

        OdemeBilgileriEvent(TodemeData);
    }

    /// <summary>
    /// Treats tarih as seconds after the Unix epoch, so 3600 gives "01:00" on the epoch day. The
    /// "yyy" pattern prints four digits for these years. Any failure returns "".
    /// </summary>
    private static string numerictotarih(uint tarih)
    {
        try
        {
            DateTime start = new DateTime(1970, 1, 1, 0, 0, 0);
            start = start.AddSeconds(tarih);
            return (start.ToString("HH:mm dd.MM.yyy"));
        }
        catch { return ""; }
    }

    /// <summary>
    /// Copies the bytes of str in the system default encoding into the start of arr. When they do
    /// not fit, Array.Copy throws and the catch leaves arr unchanged.
    /// </summary>
    public static void ConvertAscToBcdArray(string str, ref byte[] arr, int arrLen)
    {
        try
        {
            arrLen = str.Length;
            Array.Copy(Encoding.Default.GetBytes(str), 0, arr, 0, str.Length);
        }
        catch { }
    }

    /// <summary>
    /// Reads s two characters at a time as hex bytes and copies them into the start of Out_byteArr:
    /// "0A1F" gives 0x0A and 0x1F, and an odd trailing character is dropped.
    /// </summary>
    public static void ConvertStringToHexArray(string s, ref byte[] Out_byteArr, int byteArrLen)
    {
        byte[] bytes = new byte[s.Length / 2];
        for (int i = 0; i < bytes.Length; i++)
        {
            string value = s.Substring(i * 2, 2);
            bytes[i] = Convert.ToByte(value, 16);
        }
        byteArrLen = bytes.Length;
        Array.Copy(bytes, 0, Out_byteArr, 0, bytes.Length);
    }

    /// <summary>
    /// Checks a 10-digit tax number. Each of the first nine digits has a weight from 9 for the
    /// first down to 1 for the ninth and gives B = (digit + weight) mod 10. The term is B ×
    /// 2^weight mod 9, or 9 when that is 0 and B is not. The distance from the sum up to the next
    /// multiple of ten must equal the last digit: for nine zeros the terms sum to 49, so the last
    /// digit must be 1.
    /// </summary>
    public bool VergiNoKontrol(string kno)
    {
        if (kno.Length!=10) return false;
        if (!kno.All(n => Char.IsNumber(n))) return false;
        int controlS = Convert.ToInt32(kno[9].ToString());
        int tempResult = 0;
        for (int v = 9; v >= 1; v--)
        {
            int digit = Convert.ToInt32(kno[9 - v].ToString());
            if (digit < 0) { return false; }
            //"B" KALAN UZERINEDEKİ SONUC =BOLUNEN-[(BOLUM)x(BOLEN)]
            int B = (digit + v) % 10;

            //bolum burda "B" nin kalanını bulmak için kullanılan kavram
            int bolum = (int)(B * Math.Pow(2, v)) % 9;
            if (B != 0 && bolum == 0) bolum = 9;
            tempResult = tempResult + bolum;
        }
        if (tempResult % 10 == 0) tempResult = 0;
        else tempResult = 10 - tempResult % 10;

        if (tempResult == controlS) return true;
        else return false;
    }

    /// <summary>
    /// Appends a timestamped line to a per-day file beside the assembly, named from the short date.
    /// Any error is swallowed, so logging never stops a device call.
    /// </summary>
    private void Logkayit(String log)
    {
        string mDirOkciLogs = "";
        try
        {
            String appPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            mDirOkciLogs = appPath + "\\RPOS_GMPDLL_" + DateTime.Now.ToShortDateString() + ".txt";

            if (!System.IO.File.Exists(mDirOkciLogs))
            {
                System.IO.File.WriteAllText(mDirOkciLogs, "");
            }

            System.IO.File.AppendAllText(mDirOkciLogs, Environment.NewLine + DateTime.Now.ToString() + ": " + log);
        }
        catch
        {
        }
    }
    #endregion function
}
