// STAND-IN: the fiscal cash register SDK's entry points (GMPSmartDLL, Json_GMPSmartDLL, GMP_Tools).
// The real SDK wraps a native DLL that talks to the device; neither can be had here. These calls,
// written from RstPairingClass's calls, drive the in-memory register of Register.cs instead.
using System;
using System.Linq;
using System.Text;

namespace GmpSampleSim
{
    /// <summary>
    /// Imitates the fiscal register SDK's static entry points with in-memory registers looked up by
    /// interface handle, in place of a device. Text goes out through byte buffers that are
    /// zero-filled and cut one byte short. Calls that change a ticket hand back the ticket built
    /// from the open transaction. Every timeout argument is ignored here, where the SDK waits for
    /// the device.
    /// </summary>
    public static class GMP_Tools
    {
        /// <summary>The text of a byte buffer up to its first zero byte.</summary>
        public static string SetEncoding(byte[] buffer)
        {
            int end = Array.IndexOf(buffer, (byte)0);
            return Encoding.UTF8.GetString(buffer, 0, end < 0 ? buffer.Length : end);
        }

        public static string GetStringFromBytes(byte[] buffer)
        {
            return SetEncoding(buffer);
        }

        internal static void Write(string text, byte[] buffer)
        {
            Array.Clear(buffer, 0, buffer.Length);
            byte[] bytes = Encoding.UTF8.GetBytes(text);
            Array.Copy(bytes, buffer, Math.Min(bytes.Length, buffer.Length - 1));
        }
    }

    public static class GMPSmartDLL
    {
        public static uint SetXmlFilePath(string path)
        {
            Register.XmlPath = path;
            return 0;
        }

        public static uint GMP_GetDllVersion(byte[] version)
        {
            // Writes the same fixed version text every time, unlike the SDK, which reports the
            // version of the library it loaded.
            GMP_Tools.Write("1602030800", version);
            return 0;
        }

        public static uint GetErrorMessage(uint errorCode, byte[] message)
        {
            GMP_Tools.Write(Register.ErrorText(errorCode), message);
            return 0;
        }

        public static uint FP3_GetInterfaceHandleList(uint[] handles, uint length)
        {
            lock (Register.Sync)
            {
                uint count = 0;
                foreach (uint handle in Register.All.Keys.Take((int)length)) handles[count++] = handle;
                return count;
            }
        }

        public static uint FP3_GetInterfaceID(uint iface, byte[] id, uint length)
        {
            lock (Register.Sync)
            {
                Register r;
                if (!Register.All.TryGetValue(iface, out r)) return Register.Timeout;
                GMP_Tools.Write(r.Name, id);
                return 0;
            }
        }

        public static uint FP3_Ping(uint iface, int timeout)
        {
            lock (Register.Sync) return Register.All.ContainsKey(iface) ? 0 : Register.Timeout;
        }

        public static uint FP3_Start(uint iface, ref ulong trx, byte isBackground, byte[] uniqueId, int uniqueIdLen,
            byte[] tsmSign, int tsmSignLen, byte[] userData, int userDataLen, int timeout)
        {
            ulong handle = trx;
            uint code = Register.Call(iface, r => r.Start(ref handle));
            trx = handle;
            return code;
        }

        public static uint FP3_TicketHeader(uint iface, ulong trx, TTicketType type, int timeout)
        {
            return Register.Call(iface, trx, (r, t) =>
            {
                if (t.HeaderPrinted) return Register.HeaderAlreadyPrinted;
                t.HeaderPrinted = true;
                t.Type = (byte)type;
                return 0;
            });
        }

        public static uint FP3_OptionFlags(uint iface, ulong trx, ref ulong flags, ulong set, ulong clear, int timeout)
        {
            ulong result = 0;
            uint code = Register.Call(iface, trx, (r, t) =>
            {
                t.Flags = (t.Flags | set) & ~clear;
                result = t.Flags;
                return 0;
            });
            flags = result;
            return code;
        }

        public static uint FP3_PrintTotalsAndPayments(uint iface, ulong trx, int timeout)
        {
            return Register.Call(iface, trx, (r, t) => Register.CheckPaid(t));
        }

        public static uint FP3_PrintBeforeMF(uint iface, ulong trx, int timeout)
        {
            return Register.Call(iface, trx, (r, t) => Register.CheckPaid(t));
        }

        public static uint FP3_PrintMF(uint iface, ulong trx, int timeout)
        {
            return Register.Call(iface, trx, (r, t) => Register.CheckPaid(t));
        }

        public static uint FP3_Close(uint iface, ulong trx, int timeout)
        {
            return Register.Call(iface, trx, (r, t) => r.Close(t));
        }

        /// <summary>
        /// This and the paper, ECR-parameter and bank-parameter functions below only check the
        /// handle, unlike a device, which opens the drawer, ejects paper or loads parameters.
        /// </summary>
        public static uint FP3_FunctionOpenDrawer(uint iface)
        {
            return Register.Call(iface, r => 0);
        }

        public static uint FP3_FunctionPaperEject(uint iface)
        {
            return Register.Call(iface, r => 0);
        }

        public static uint FP3_FunctionEcrParameter(uint iface, int timeout)
        {
            return Register.Call(iface, r => 0);
        }

        public static uint FP3_FunctionBankingParameter(uint iface, int timeout)
        {
            return Register.Call(iface, r => 0);
        }
    }

    public static class Json_GMPSmartDLL
    {
        public static uint FP3_CreateInterface(ref uint iface, string id, uint tag, ST_INTERFACE_XML_DATA settings)
        {
            iface = Register.Add(id, settings);
            return 0;
        }

        public static uint FP3_Echo(uint iface, ref ST_ECHO echo, int timeout)
        {
            return GMPSmartDLL.FP3_Ping(iface, timeout);
        }

        public static uint FP3_StartPairingInit(uint iface, ref ST_GMP_PAIR pair, ref ST_GMP_PAIR_RESP response, int timeout)
        {
            lock (Register.Sync)
            {
                Register r;
                if (!Register.All.TryGetValue(iface, out r)) return Register.Timeout;
                // Marks the register paired and returns an empty response with no exchange, unlike
                // pairing with a device.
                r.Paired = true;
                response = new ST_GMP_PAIR_RESP();
                return 0;
            }
        }

        static uint WithTicket(uint iface, ulong trx, ref ST_TICKET ticket, Func<Register, Transaction, uint> body)
        {
            ST_TICKET result = null;
            uint code = Register.Call(iface, trx, (r, t) =>
            {
                uint c = body(r, t);
                result = r.Ticket(t);
                return c;
            });
            if (result != null) ticket = result;
            return code;
        }

        public static uint FP3_GetTicket(uint iface, ulong trx, ref ST_TICKET ticket, int timeout)
        {
            return WithTicket(iface, trx, ref ticket, (r, t) => 0);
        }

        public static uint FP3_Pretotal(uint iface, ulong trx, ref ST_TICKET ticket, int timeout)
        {
            return WithTicket(iface, trx, ref ticket, (r, t) => 0);
        }

        public static uint FP3_ItemSale(uint iface, ulong trx, ref ST_ITEM item, ref ST_TICKET ticket, int timeout)
        {
            ST_ITEM sale = item;
            return WithTicket(iface, trx, ref ticket, (r, t) =>
            {
                if (t.Type == (byte)TTicketType.TCariHesap) return Register.OtherTicketType;
                if (sale.deptIndex >= (int)EDepartments.NR_OF_TOTAL_DEPARTMENTS) return Register.DepartmentNotFound;
                // count has countPrecition decimals: 250 with precision 2 is 2.5 units.
                long amount = (long)Math.Round((double)sale.amount * sale.count / Math.Pow(10, sale.countPrecition))
                    - (sale.promotion == null ? 0 : sale.promotion.amount);
                if (amount < 0) return Register.InvalidParameter;
                t.Lines.Add(new SaleLine { Amount = (uint)amount });
                return 0;
            });
        }

        public static uint FP3_VoidItem(uint iface, ulong trx, ushort index, ulong selectedValues, uint count, ref ST_TICKET ticket, int timeout)
        {
            return WithTicket(iface, trx, ref ticket, (r, t) =>
            {
                if (index >= t.Lines.Count || t.Lines[index].Voided) return Register.ItemNotFound;
                t.Lines[index].Voided = true;
                return 0;
            });
        }

        public static uint FP3_VoidAll(uint iface, ulong trx, ref ST_TICKET ticket, int timeout)
        {
            return WithTicket(iface, trx, ref ticket, (r, t) =>
            {
                if (t.Payments.Any(p => p.flags == 0)) return Register.PaymentStands;
                t.Lines.ForEach(l => l.Voided = true);
                return 0;
            });
        }

        public static uint Json_FP3_CariHesap(uint iface, ulong trx, int amount, ref ST_TICKET ticket, string customer,
            string tckn, string vkn, string documentNo, string date, int timeout)
        {
            return WithTicket(iface, trx, ref ticket, (r, t) =>
            {
                if (amount <= 0) return Register.InvalidParameter;
                t.Lines.Add(new SaleLine { Amount = (uint)amount });
                return 0;
            });
        }

        public static uint FP3_SetInvoice(uint iface, ulong trx, ref ST_INVIOCE_INFO invoice, ref ST_TICKET ticket, int timeout)
        {
            ST_INVIOCE_INFO info = invoice;
            Func<byte[], bool> given = b => b != null && b.Any(x => x != 0);
            return WithTicket(iface, trx, ref ticket, (r, t) =>
            {
                if (!given(info.tck_no) && !given(info.vk_no)) return Register.InvalidParameter;
                t.Invoice = info;
                return 0;
            });
        }

        public static uint FP3_Payment(uint iface, ulong trx, ref ST_PAYMENT_REQUEST request, ref ST_TICKET ticket, int timeout)
        {
            ST_PAYMENT_REQUEST pay = request;
            return WithTicket(iface, trx, ref ticket, (r, t) => r.Pay(t, pay));
        }

        public static uint FP3_VoidPayment(uint iface, ulong trx, ushort index, ref ST_TICKET ticket, int timeout)
        {
            return WithTicket(iface, trx, ref ticket, (r, t) =>
            {
                if (index >= t.Payments.Count || t.Payments[index].flags != 0) return (uint)EGmpLLErrReturnValues.GMP_ERR_PAYMENT_NOT_FOUND;
                t.Payments[index].flags = 1;
                r.BankPayments.Remove(t.Payments[index]);
                return 0;
            });
        }

        public static uint FP3_PrintUserMessage(uint iface, ulong trx, ref ST_USER_MESSAGE[] messages, ushort count,
            ref ST_TICKET ticket, int timeout)
        {
            ST_USER_MESSAGE[] lines = messages;
            return WithTicket(iface, trx, ref ticket, (r, t) =>
            {
                uint code = Register.CheckPaid(t);
                if (code == 0) t.Footer = lines.Take(count).Where(m => m != null).Select(m => m.message).ToList();
                return code;
            });
        }

        /// <summary>
        /// Tax rates, departments and bank applications come from fixed tables here, not from the
        /// device.
        /// </summary>
        public static uint FP3_GetTaxRates(uint iface, ref int total, ref int count, ref ST_TAX_RATE[] rates, int max)
        {
            ST_TAX_RATE[] list = rates;
            int n = Math.Min(max, Register.TaxRates.Length);
            uint code = Register.Call(iface, r =>
            {
                for (int i = 0; i < n; i++) list[i] = new ST_TAX_RATE { taxRate = Register.TaxRates[i] };
                return 0;
            });
            if (code == 0) total = count = n;
            return code;
        }

        public static uint FP3_GetDepartments(uint iface, ref int total, ref int count, ref ST_DEPARTMENT[] departments, int max)
        {
            ST_DEPARTMENT[] list = departments;
            int n = Math.Min(max, (int)EDepartments.NR_OF_TOTAL_DEPARTMENTS);
            uint code = Register.Call(iface, r =>
            {
                for (int i = 0; i < n; i++) list[i] = new ST_DEPARTMENT { u8TaxIndex = (byte)(i % Register.TaxRates.Length) };
                return 0;
            });
            if (code == 0) total = count = n;
            return code;
        }

        public static uint FP3_GetPaymentApplicationInfo(uint iface, ref byte result, ref byte count,
            ref ST_PAYMENT_APPLICATION_INFO[] applications, int max)
        {
            ST_PAYMENT_APPLICATION_INFO[] list = applications;
            int n = Math.Min(max, Register.Applications.Length);
            uint code = Register.Call(iface, r =>
            {
                Array.Copy(Register.Applications, list, n);
                return 0;
            });
            if (code == 0) count = (byte)n;
            return code;
        }

        public static uint FP3_FunctionReports(uint iface, byte report, ref ST_FUNCTION_PARAMETERS parameters, int timeout)
        {
            ST_FUNCTION_PARAMETERS p = parameters;
            return Register.Call(iface, r =>
            {
                switch ((ReportParameter)report)
                {
                    case ReportParameter.INITIEREN_OR_LAST_TOTALS:
                        if (r.Open != null) return (uint)EGmpLLErrReturnValues.GMP_ERR_BUSY_OTHER_TRX;
                        r.ZNo++;
                        r.FNo = 1;
                        return 0;
                    case ReportParameter.COPY_OF_BILLS:
                        return r.Journal.Any(j => j[0] == p.start.ZNo && j[1] == p.start.FNo) ? 0 : Register.RecordNotFound;
                    case ReportParameter.TOTALS:
                    case ReportParameter.FINANCIAL:
                    case ReportParameter.WITHOUT_RESET_FINANCIAL:
                        return 0;
                    default:
                        return Register.InvalidParameter;
                }
            });
        }

        public static uint FP3_FunctionReadDM_Report(uint iface, ref ST_FUNCTION_PARAMETERS parameters, ref ST_DM_REPORT report, int timeout)
        {
            // Leaves the report untouched, unlike the SDK, which fills it from the device.
            return Register.Call(iface, r => 0);
        }

        public static uint FP3_FunctionBankingBatch(uint iface, ushort bkmId, ref ushort count,
            ref ST_MULTIPLE_BANK_RESPONSE[] responses, int timeout)
        {
            ST_MULTIPLE_BANK_RESPONSE[] list = responses;
            ushort n = 0;
            uint code = Register.Call(iface, r =>
            {
                foreach (var app in Register.Applications.Where(a => bkmId == 0 || a.u16BKMId == bkmId))
                    list[n++] = new ST_MULTIPLE_BANK_RESPONSE();
                if (n == 0) return Register.RecordNotFound;
                r.Batch++;
                return 0;
            });
            count = n;
            return code;
        }

        public static uint FP3_FunctionBankingRefund(uint iface, ref ST_PAYMENT_REQUEST request, int timeout)
        {
            ST_PAYMENT_REQUEST q = request;
            string terminal = q.terminalId == null ? "" : Encoding.UTF8.GetString(q.terminalId);
            return Register.Call(iface, r =>
            {
                var payment = r.BankPayments.FirstOrDefault(p => p.stBankPayment.bankBkmId == q.bankBkmId
                    && p.stBankPayment.terminalId == terminal && p.stBankPayment.batchNo == q.batchNo && p.stBankPayment.stan == q.stanNo);
                if (payment == null) return Register.RecordNotFound;
                r.BankPayments.Remove(payment);
                return 0;
            });
        }
    }
}
