/*
 * Wraps an RstPairingClass for the tests. The constructor records each message, prompt, ticket,
 * device handle, invoice request and receipt void that the events raise, and keeps the latest
 * payment table. It sets the key and a receipt limit of 6500, starts, creates an interface on COM5
 * and, unless told not to, pairs with it. Sell replaces the pending sale with one line per price.
 * Tests run one at a time, so the static CurrentInterface that one test sets cannot reach another.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;
using GmpSampleSim;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// RstPairingClass with all its events handled, behind the licence (the key is set here, in the
/// test's own call), on a register interface of its own.
/// </summary>
public class Register
{
    public readonly RstPairingClass Rst = new RstPairingClass();
    public readonly List<string> Messages = new List<string>();
    public readonly List<ST_TICKET> Tickets = new List<ST_TICKET>();
    public readonly List<uint> Devices = new List<uint>();
    public DataTable Payments;
    public int InvoiceAsked, Voided;
    public string Answer = "";

    public Register(bool pair = true)
    {
        Rst.MesajEvent += m => Messages.Add(m);
        Rst.FisBilgileriEvent += t => Tickets.Add(t);
        Rst.OdemeBilgileriEvent += d => Payments = d;
        // Prompts are recorded like messages and get Answer back, which stays empty unless a test
        // sets it.
        Rst.MesajKontrolEvent += (yer, tip, m) => { Messages.Add(m); return Answer; };
        Rst.CihazListEvent += (n, s) => Devices.Add(n);
        Rst.FaturaKontrolEvent += () => InvoiceAsked++;
        Rst.FisiptalEvent += () => Voided++;
        Rst.DllKey = Rst.Kkkkkk;
        Rst.FisLimiti = 6500;
        Rst.Start();
        Assert.True(Rst.CihazOlustur("", "COM5", 0));
        if (pair) Assert.True(Rst.Esleme(RstPairingClass.CurrentInterface));
    }

    public ST_TICKET Ticket { get { return Tickets.Last(); } }

    public string Sell(params double[] prices)
    {
        Rst.SatisClear();
        foreach (double price in prices) Rst.SatisEkle("8690000000001", "Urun", 1, 1, EItemUnitTypes.Adet, price, 0, "");
        return Rst.SatisGonder();
    }
}
