// STAND-IN: the data types and enums of the fiscal cash register's SDK (namespace GmpSampleSim).
// The real SDK and its native DLL can't be had here. Only the types and members that
// RstPairingClass and Form1 use are declared, written from those callers; the numeric values are
// this stand-in's own, except the codes the callers name as literals.
namespace GmpSampleSim
{
    public enum EGmpLLErrReturnValues : uint
    {
        GMP_OK = 0,
        GMP_ERR_BUSY_OTHER_TRX = 0xF040,
        GMP_ERR_PAYMENT_NOT_FOUND = 0xF041,
        GMP_ERR_LOAD_LOYALTY = 0xF042,
        GMP_REQUEST_TRANSACTION_APPROVED_FOR_PRINTING = 0xF043,
    }

    public enum ECurrency : ushort { CURRENCY_NONE = 0, CURRENCY_TL = 949, CURRENCY_EU = 978, CURRENCY_DOLAR = 840 }
    public enum EDepartments { NR_OF_TOTAL_DEPARTMENTS = 12 }
    public enum ETaxRates { NR_OF_TOTAL_DIFFERENT_TAX_RATES = 8 }
    public enum EItemUnitTypes : byte { Adet = 0 }
    public enum E_NTag : uint { OPEN_INTERFACE_AS_TAG = 1 }
    public enum ETicket : byte { TCashierAdvReceipt = 9 }
    public enum TTicketType : byte { TProcessSale = 1, TInvoice = 2, TCariHesap = 3 }

    public enum ReportParameter : byte
    {
        INITIEREN_OR_LAST_TOTALS = 1,
        TOTALS = 2,
        FINANCIAL = 3,
        WITHOUT_RESET_FINANCIAL = 4,
        COPY_OF_BILLS = 5,
    }

    public enum EPaymentType : uint
    {
        PAYMENT_NULL = 0,
        PAYMENT_CASH_TL = 1,
        PAYMENT_CASH_CURRENCY = 2,
        PAYMENT_BANK_CARD = 4,
        PAYMENT_YEMEKCEKI = 8,
        PAYMENT_MOBILE = 16,
        PAYMENT_HEDIYE_CEKI = 32,
        PAYMENT_IKRAM = 64,
        PAYMENT_ODEMESIZ = 128,
        PAYMENT_KAPORA = 256,
        PAYMENT_PUAN = 512,
        PAYMENT_GIDER_PUSULASI = 1024,
        PAYMENT_BANKA_TRANSFERI = 2048,
        PAYMENT_CEK = 4096,
        PAYMENT_ACIK_HESAP = 8192,
        PAYMENT_EPARA_HIZLI_PARA = 16384,
        PAYMENT_SANAL_POS = 32768,
        PAYMENT_ULASIM_KARTI = 65536,
        PAYMENT_TR_KAREKOD_CARD = 131072,
        PAYMENT_TR_KAREKOD_FAST = 262144,
        PAYMENT_OTHER = 524288,
        PAYMENT_ALL = 0xFFFFFFFF,
    }

    public enum EPaymentSubtypes : byte
    {
        PAYMENT_SUBTYPE_PROCESS_ON_POS = 0,
        PAYMENT_SUBTYPE_SALE = 1,
        PAYMENT_SUBTYPE_INSTALMENT_SALE = 2,
        PAYMENT_SUBTYPE_LOYALTY_PUAN = 3,
        PAYMENT_SUBTYPE_ADVANCE_REFUND = 4,
        PAYMENT_SUBTYPE_INSTALLMENT_REFUND = 5,
        PAYMENT_SUBTYPE_REFERENCED_REFUND = 6,
        PAYMENT_SUBTYPE_REFERENCED_REFUND_WITH_CARD = 7,
        PAYMENT_SUBTYPE_REFERENCED_REFUND_WITHOUT_CARD = 8,
    }

    public enum EVasType : ushort
    {
        TLV_OKC_ASSIST_VAS_TYPE_ALL = 0xFF,
        TLV_OKC_ASSIST_VAS_TYPE_ADISYON = 1,
        TLV_OKC_ASSIST_VAS_TYPE_IN_FLIGHT = 2,
        TLV_OKC_ASSIST_VAS_TYPE_WORLDLINE = 3,
        TLV_OKC_ASSIST_VAS_TYPE_OTHER = 4,
        TLV_OKC_ASSIST_VAS_TYPE_AKTIFNOKTA = 5,
        TLV_OKC_ASSIST_VAS_TYPE_MOBIL_ODEME = 6,
        TLV_OKC_ASSIST_VAS_TYPE_OTOPARK = 7,
        TLV_OKC_ASSIST_VAS_TYPE_YEMEKCEKI = 8,
        TLV_OKC_ASSIST_VAS_TYPE_LOYALTY = 9,
        TLV_OKC_ASSIST_VAS_TYPE_PAYMENT = 10,
    }

    public class ST_INTERFACE_XML_DATA
    {
        public uint AckTimeOut, BaudRate, CommTimeOut, InterCharacterTimeOut, IpRetryCount, Port, RetryCounter;
        public byte ByteSize, fParity, Parity, StopBit, IsTcpConnection;
        public string IP = "", PortName = "";
    }

    public class ST_ECHO { }
    public class ST_GMP_PAIR_RESP { }

    public class ST_GMP_PAIR
    {
        public string szExternalDeviceBrand, szExternalDeviceModel, szExternalDeviceSerialNumber,
            szEcrSerialNumber, szProcOrderNumber, szProcDate, szProcTime;
    }

    public class ST_TAX_RATE { public ushort taxRate; }
    public class ST_DEPARTMENT { public byte u8TaxIndex; }
    public class ST_EXCHANGE { }
    public class ST_LOYALTY_SERVICE_INFO { }
    public class ST_SALEINFO { }
    public class ST_Z_REPORT { }
    public class ST_DM_REPORT { }
    public class ST_MULTIPLE_BANK_RESPONSE { }

    public class ST_PAYMENT_APPLICATION_INFO
    {
        public byte[] name = new byte[24];
        public ushort u16BKMId, u16AppId, AppType;
        public byte Status, Priority;
    }

    public class promotion
    {
        public int amount;
        public byte type;
        public string ticketMsg = "";
    }

    public class ST_ITEM
    {
        public byte type, subType, deptIndex, unitType, pluPriceIndex, countPrecition;
        public uint amount, count;
        public ushort currency;
        public string name = "", barcode = "";
        public promotion promotion;
    }

    public class ST_PAYMENT_REQUEST
    {
        public ulong typeOfPayment;
        public uint subtypeOfPayment, payAmount, payAmountBonus, transactionFlag, batchNo, stanNo;
        public ushort payAmountCurrencyCode, bankBkmId, numberOfinstallments, rawDataLen;
        public byte[] rawData, terminalId;
        public string paymentName = "";
    }

    public class ST_CARD_INFO { public string holderName = "", pan = ""; }

    public class ST_PAYMENT_ERR_MESSAGE
    {
        public string ErrorMsg = "", AppErrorMsg = "";
        public uint ErrorCode, AppErrorCode;
    }

    public class ST_BANK_PAYMENT_INFO
    {
        public string bankName = "", terminalId = "", merchantId = "", authorizeCode = "";
        public ushort bankBkmId;
        public uint batchNo, stan;
        public ST_CARD_INFO stCard = new ST_CARD_INFO();
        public ST_PAYMENT_ERR_MESSAGE stPaymentErrMessage = new ST_PAYMENT_ERR_MESSAGE();
    }

    public class ST_PAYMENT
    {
        public ulong typeOfPayment;
        public byte subtypeOfPayment, flags;
        public uint orgAmount, payAmount, cashBackAmountInTL, dateOfPayment;
        public ST_BANK_PAYMENT_INFO stBankPayment = new ST_BANK_PAYMENT_INFO();
    }

    public class ST_TICKET
    {
        public byte ticketType;
        public uint FNo, ZNo, EJNo, TotalReceiptAmount, TotalReceiptPayment, KatkiPayiAmount,
            KasaAvansAmount, KasaPaymentAmount, invoiceAmount, CashBackAmount;
        public string szTicketDate = "", szTicketTime = "";
        public int totalNumberOfPayments;
        public ST_SALEINFO[] SaleInfo = new ST_SALEINFO[1];
        public ST_PAYMENT[] stPayment = new ST_PAYMENT[24];
    }

    public class ST_INVIOCE_INFO
    {
        public byte source, flag;
        public ushort currency;
        public byte[] no, tck_no, vk_no, date;
    }

    public class ST_USER_MESSAGE
    {
        public uint flag;
        public string message = "";
        public byte len;
    }

    public class ST_PASSWORD { public string supervisor = ""; }
    public class ST_DATE { public byte day, month, year; }
    public class ST_REPORT_POINT { public uint ZNo, FNo; public ST_DATE date = new ST_DATE(); }

    public class ST_FUNCTION_PARAMETERS
    {
        public ST_PASSWORD Password = new ST_PASSWORD();
        public ST_REPORT_POINT start = new ST_REPORT_POINT(), finish = new ST_REPORT_POINT();
    }
}
