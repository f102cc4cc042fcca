// STAND-IN: an in-memory fiscal cash register behind the SDK calls of GMPSmartDLL.cs.
// The real register is a device that can't be had here. Each interface is one register whose
// state (pairing, the open ticket, the day's journal, counters) lives for the life of the process.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace GmpSampleSim
{
    internal class SaleLine
    {
        public uint Amount;
        public bool Voided;
    }

    internal class Transaction
    {
        public ulong Handle;
        public byte Type;
        public bool HeaderPrinted;
        public ulong Flags;
        public string Date = DateTime.Now.ToString("yyMMdd"), Time = DateTime.Now.ToString("HHmmss");
        public List<SaleLine> Lines = new List<SaleLine>();
        public List<ST_PAYMENT> Payments = new List<ST_PAYMENT>();
        public ST_INVIOCE_INFO Invoice;
        public List<string> Footer = new List<string>();

        public uint Total { get { return (uint)Lines.Where(l => !l.Voided).Sum(l => (long)l.Amount); } }
        public uint Paid { get { return (uint)Payments.Where(p => p.flags == 0).Sum(p => (long)p.payAmount); } }
    }

    internal class Register
    {
        // Codes the callers name as literals, then the stand-in's own.
        public const uint Timeout = 0xF003, NotPaired = 61472, PaymentStands = 0x0815, OtherTicketType = 0x081D, HeaderAlreadyPrinted = 0x081E,
            InvalidHandle = 0xF050, InvalidParameter = 0xF051, DepartmentNotFound = 0xF052, ItemNotFound = 0xF053,
            TicketEmpty = 0xF054, NotFullyPaid = 0xF055, RecordNotFound = 0xF056;

        public static readonly object Sync = new object();
        public static readonly Dictionary<uint, Register> All = new Dictionary<uint, Register>();
        public static string XmlPath = "";
        static uint nextInterface = 1;
        static ulong nextTransaction = 1;

        public static readonly ushort[] TaxRates = { 0, 100, 1000, 2000 };
        public static readonly ST_PAYMENT_APPLICATION_INFO[] Applications =
        {
            App("ORNEK BANK", 10, 0x1001, 1, (ushort)EVasType.TLV_OKC_ASSIST_VAS_TYPE_PAYMENT),
            App("DENEME BANK", 20, 0x1002, 2, (ushort)EVasType.TLV_OKC_ASSIST_VAS_TYPE_PAYMENT),
            App("YEMEK KART", 30, 0x1003, 3, (ushort)EVasType.TLV_OKC_ASSIST_VAS_TYPE_YEMEKCEKI),
        };

        public string Name;
        public ST_INTERFACE_XML_DATA Settings;
        public bool Paired;
        public Transaction Open;
        public uint ZNo = 1, FNo = 1, EJNo = 1, Batch = 1, Stan;
        public List<uint[]> Journal = new List<uint[]>();
        public List<ST_PAYMENT> BankPayments = new List<ST_PAYMENT>();

        static Register()
        {
            Add("COM1", new ST_INTERFACE_XML_DATA());
        }

        static ST_PAYMENT_APPLICATION_INFO App(string name, ushort bkm, ushort appId, byte priority, ushort type)
        {
            var app = new ST_PAYMENT_APPLICATION_INFO { u16BKMId = bkm, u16AppId = appId, Status = 1, Priority = priority, AppType = type };
            Encoding.UTF8.GetBytes(name).CopyTo(app.name, 0);
            return app;
        }

        public static uint Add(string name, ST_INTERFACE_XML_DATA settings)
        {
            lock (Sync)
            {
                uint handle = nextInterface++;
                All[handle] = new Register { Name = name, Settings = settings };
                return handle;
            }
        }

        public static string ErrorText(uint code)
        {
            switch (code)
            {
                case 0: return "İşlem Başarılı";
                case Timeout: return "Cihaz Cevap Vermiyor";
                case NotPaired: return "Eşleme Yapılmamış";
                case PaymentStands: return "Önce Ödemeler İptal Edilmeli";
                case OtherTicketType: return "Açık Fiş Satışa Uygun Değil";
                case HeaderAlreadyPrinted: return "Fiş Başlığı Zaten Basıldı";
                case InvalidHandle: return "Geçersiz İşlem";
                case InvalidParameter: return "Geçersiz Parametre";
                case DepartmentNotFound: return "Departman Bulunamadı";
                case ItemNotFound: return "Satır Bulunamadı";
                case TicketEmpty: return "Fiş Boş";
                case NotFullyPaid: return "Ödeme Tamamlanmadı";
                case RecordNotFound: return "Kayıt Bulunamadı";
                case (uint)EGmpLLErrReturnValues.GMP_ERR_BUSY_OTHER_TRX: return "Açık Fiş Var";
                case (uint)EGmpLLErrReturnValues.GMP_ERR_PAYMENT_NOT_FOUND: return "Ödeme Bulunamadı";
                default: return "Bilinmeyen Hata";
            }
        }

        /// <summary>Runs a call on a known, paired register.</summary>
        public static uint Call(uint iface, Func<Register, uint> body)
        {
            lock (Sync)
            {
                Register r;
                if (!All.TryGetValue(iface, out r) || !r.Paired) return NotPaired;
                return body(r);
            }
        }

        /// <summary>Runs a call on the open ticket of a paired register; any other handle is refused.</summary>
        public static uint Call(uint iface, ulong trx, Func<Register, Transaction, uint> body)
        {
            return Call(iface, r => r.Open == null || r.Open.Handle != trx ? InvalidHandle : body(r, r.Open));
        }

        public uint Start(ref ulong trx)
        {
            if (Open != null)
            {
                trx = Open.Handle;
                return (uint)EGmpLLErrReturnValues.GMP_ERR_BUSY_OTHER_TRX;
            }
            Open = new Transaction { Handle = nextTransaction++ };
            trx = Open.Handle;
            return 0;
        }

        public ST_TICKET Ticket(Transaction t)
        {
            var ticket = new ST_TICKET
            {
                ticketType = t.Type, FNo = FNo, ZNo = ZNo, EJNo = EJNo, szTicketDate = t.Date, szTicketTime = t.Time,
                TotalReceiptAmount = t.Total, TotalReceiptPayment = t.Paid, totalNumberOfPayments = t.Payments.Count,
                CashBackAmount = t.Paid > t.Total ? t.Paid - t.Total : 0,
            };
            t.Payments.CopyTo(ticket.stPayment);
            return ticket;
        }

        /// <summary>The print steps and the close need a ticket with lines whose total is paid.</summary>
        public static uint CheckPaid(Transaction t)
        {
            if (t.Lines.Count == 0) return TicketEmpty;
            return t.Paid < t.Total ? NotFullyPaid : 0;
        }

        public uint Close(Transaction t)
        {
            if (t.Lines.Count > 0)
            {
                if (t.Paid < t.Total) return NotFullyPaid;
                Journal.Add(new[] { ZNo, FNo });
                FNo++;
                EJNo++;
            }
            Open = null;
            return 0;
        }

        public uint Pay(Transaction t, ST_PAYMENT_REQUEST request)
        {
            if (t.Total == 0) return TicketEmpty;
            uint remain = t.Paid < t.Total ? t.Total - t.Paid : 0;
            uint amount = request.payAmount == 0 ? remain : request.payAmount;
            if (amount == 0 || t.Payments.Count == 24) return InvalidParameter;
            var payment = new ST_PAYMENT
            {
                typeOfPayment = request.typeOfPayment, subtypeOfPayment = (byte)request.subtypeOfPayment,
                orgAmount = amount, payAmount = amount,
                dateOfPayment = (uint)(DateTime.Now - new DateTime(1970, 1, 1)).TotalSeconds,
            };
            if (request.typeOfPayment == (ulong)EPaymentType.PAYMENT_BANK_CARD || request.typeOfPayment == (ulong)EPaymentType.PAYMENT_MOBILE)
            {
                var app = Applications.FirstOrDefault(a => request.bankBkmId == 0 || a.u16BKMId == request.bankBkmId);
                if (app == null) return RecordNotFound;
                Stan++;
                var bank = payment.stBankPayment;
                bank.bankName = GMP_Tools.SetEncoding(app.name);
                bank.bankBkmId = app.u16BKMId;
                bank.batchNo = Batch;
                bank.stan = Stan;
                bank.terminalId = "T" + app.u16AppId.ToString("X4");
                bank.merchantId = "M" + app.u16BKMId.ToString("D6");
                bank.authorizeCode = (Stan * 7919 % 1000000).ToString("D6");
                bank.stCard.holderName = "KART SAHIBI";
                bank.stCard.pan = "**** **** **** " + (Stan % 10000).ToString("D4");
                BankPayments.Add(payment);
            }
            t.Payments.Add(payment);
            return 0;
        }
    }
}
