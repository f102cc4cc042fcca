/*
 * Drives RstPairingClass through a fresh Register in each test and judges the outcome by what the
 * event handlers recorded and what the methods returned. Tests fall into start and pairing, sales,
 * payments and reports. Sales and payments work on the receipt that a test opens with Sell or
 * SatisGonder. Amounts on tickets are in hundredths, so a price of 1.5 counts as 150.
 */
using System;
using System.Linq;
using GmpSampleSim;
using Xunit;

public class StartAndPairingTests
{
    [Fact]
    public void Start_WithoutTheKey_RefusesAndPairsNothing()
    {
        // Without the key that Register copies from Kkkkkk, Start is expected to raise only the
        // 'DllKey Hatalı' message and list no devices, and Esleme(1) then fails.
        var rst = new RstPairingClass { DllKey = "YOUR_DLL_KEY", FisLimiti = 6500 };
        var messages = new System.Collections.Generic.List<string>();
        int devices = 0;
        rst.MesajEvent += messages.Add;
        rst.CihazListEvent += (n, s) => devices++;
        rst.Start();
        Assert.Equal(new[] { "DllKey Hatalı" }, messages);
        Assert.Equal(0, devices);
        Assert.False(rst.Esleme(1));
    }

    [Fact]
    public void Start_ListsDevicesAndRefusesAZeroLimit()
    {
        var r = new Register(pair: false);
        // Start reports interface handles through CihazListEvent, and handle 1 is expected among
        // them before any pairing.
        Assert.Contains(1u, r.Devices);
        // A receipt limit of zero is refused on the next Start, and the refusal is the last
        // message.
        r.Rst.FisLimiti = 0;
        r.Rst.Start();
        Assert.Equal("Fiş Limiti Hatalı", r.Messages.Last());
    }

    [Fact]
    public void CihazOlustur_AddsAnInterfaceThatAnswers()
    {
        var r = new Register(pair: false);
        // After CihazOlustur, CurrentInterface is expected to differ from the listed handle 1, and
        // Ping on it answers OK and reports 'Ping_Ok'.
        Assert.NotEqual(1u, RstPairingClass.CurrentInterface);
        Assert.Equal("OK", r.Rst.Ping());
        Assert.Contains("Ping_Ok", r.Messages);
    }

    [Fact]
    public void Esleme_LoadsDepartmentsAndBanks()
    {
        var r = new Register();
        Assert.True(r.Rst.CihazEsleme);
        // Pairing fills twelve department VAT entries and three bank entries. The bank text is
        // compared as a whole string, so its spacing and separators matter.
        Assert.Equal(12, r.Rst.DepartmanKdvListe.Count);
        Assert.Equal("1.00", r.Rst.DepartmanKdvListe[1]);
        Assert.Equal(3, r.Rst.BankaListe.Count);
        Assert.Equal("ORNEK BANK  #10#1001#1#1#TYPE_ODEME#", r.Rst.BankaListe[0]);
    }

    [Fact]
    public void Esleme_RefusesNoDeviceAndAnUnknownOne()
    {
        var r = new Register(pair: false);
        // Handle 0 counts as no device chosen. 0xFFFF names no interface, so the echo fails with
        // the F003 no-answer text and CihazEsleme stays false.
        Assert.False(r.Rst.Esleme(0));
        Assert.Contains("Cihaz Seçilmedi.", r.Messages);
        Assert.False(r.Rst.Esleme(0xFFFF));
        Assert.Contains("FP3_Echo :F003 : Cihaz Cevap Vermiyor", r.Messages);
        Assert.False(r.Rst.CihazEsleme);
    }

    [Fact]
    public void UnpairedDevice_ReportsNoPairingAndNoDepartments()
    {
        var r = new Register(pair: false);
        // Without Esleme, device commands report the missing pairing, and a sale finds no
        // department VAT list, since pairing is what loads it.
        r.Rst.CekmeceAc();
        Assert.Contains("Eşleme Yapılmamış", r.Messages);
        Assert.Equal("Kdv Departmanları Bulunamadı", r.Sell(1));
    }

    [Fact]
    public void Esleme_VoidsAPendingReceipt_OrReloadsItWhenAPaymentStands()
    {
        var r = new Register();
        r.Sell(10);
        // Re-pairing while an unpaid receipt is open voids that receipt and raises FisiptalEvent
        // once.
        Assert.True(r.Rst.Esleme(RstPairingClass.CurrentInterface));
        Assert.Equal(1, r.Voided);
        r.Sell(10);
        Assert.True(r.Rst.Nakit(4));
        // With 4 of 10 paid, re-pairing reports 'BekleyenFis' and reloads the receipt instead of
        // voiding it: the ticket still shows 400 paid and the void count stays at 1.
        Assert.True(r.Rst.Esleme(RstPairingClass.CurrentInterface));
        Assert.Contains("BekleyenFis", r.Messages);
        Assert.Equal(400u, r.Ticket.TotalReceiptPayment);
        Assert.Equal(1, r.Voided);
    }

    [Fact]
    public void Ping_AnswersOk_AndTimeoutForAnUnknownDevice()
    {
        var r = new Register();
        Assert.Equal("OK", r.Rst.Ping());
        // CurrentInterface is static and shared by all instances. Here it is pointed at 0xFFFF,
        // which no interface has, so Ping answers TIMEOUT.
        RstPairingClass.CurrentInterface = 0xFFFF;
        Assert.Equal("TIMEOUT", r.Rst.Ping());
    }
}

public class SaleTests
{
    [Fact]
    public void SatisGonder_SellsTheLines_AndCashClosesTheReceipt()
    {
        var r = new Register();
        // An empty string from SatisGonder means success: 1.5 + 2.5 = 4.00 gives a total of 400.
        Assert.Equal("", r.Sell(1.5, 2.5));
        Assert.Equal(400u, r.Ticket.TotalReceiptAmount);
        Assert.Contains("<FisYazdirmaTamam>", r.Messages);
        // Once cash closes this receipt, the next sale must carry this receipt number plus one.
        uint receipt = r.Ticket.FNo;
        Assert.True(r.Rst.Nakit(4));
        Assert.Equal(400u, r.Ticket.TotalReceiptPayment);
        r.Sell(1);
        Assert.Equal(receipt + 1, r.Ticket.FNo);
        // Cash over the total is change, not a remainder.
        Assert.True(r.Rst.Nakit(5));
        // 5 paid on a sale of 1 leaves 4,00 in change, written with a comma decimal.
        Assert.Contains(r.Messages, m => m.EndsWith("CASHBACK : 4,00 TL"));
    }

    [Fact]
    public void SatisGonder_OverTheLimit_AsksForAnInvoiceAndSendsNothing()
    {
        var r = new Register();
        // With a limit of 3, two lines of 2 make 4 and exceed it, so InvoiceAsked rises while
        // SatisGonder still returns empty. Below, one line of quantity 2 at 2 trips the limit
        // again, so quantity counts toward the total. No ticket is recorded in either case.
        r.Rst.FisLimiti = 3;
        Assert.Equal("", r.Sell(2, 2));
        Assert.Equal(1, r.InvoiceAsked);
        r.Rst.SatisClear();
        r.Rst.SatisEkle("1", "A", 1, 2, EItemUnitTypes.Adet, 2, 0, "");
        Assert.Equal("", r.Rst.SatisGonder());
        Assert.Equal(2, r.InvoiceAsked);
        Assert.Empty(r.Tickets);
    }

    [Fact]
    public void SatisGonder_SendsAFractionalQuantity()
    {
        var r = new Register();
        r.Rst.SatisClear();
        // Quantity 2.5 at a price of 10 gives 25.00, a total of 2500.
        r.Rst.SatisEkle("1", "A", 1, 2.5, EItemUnitTypes.Adet, 10, 0, "");
        Assert.Equal("", r.Rst.SatisGonder());
        Assert.Equal(2500u, r.Ticket.TotalReceiptAmount);
    }

    [Fact]
    public void SatisEkle_DropsDepartmentsOutsideOneToTwelve()
    {
        var r = new Register();
        r.Rst.SatisClear();
        // Departments 13 and 0 fall outside 1 to 12 and are dropped. Department 12, with quantity
        // 2 at 3 and a discount of 1, gives 6 − 1 = 5, a total of 500.
        r.Rst.SatisEkle("1", "A", 13, 1, EItemUnitTypes.Adet, 5, 0, "");
        r.Rst.SatisEkle("1", "B", 0, 1, EItemUnitTypes.Adet, 5, 0, "");
        r.Rst.SatisEkle("1", "C", 12, 2, EItemUnitTypes.Adet, 3, 1, "indirim");
        Assert.Equal("", r.Rst.SatisGonder());
        Assert.Equal(500u, r.Ticket.TotalReceiptAmount);
    }

    [Fact]
    public void FaturaSatisGonder_NeedsATcOrTaxNumber_ThenSellsOnAnInvoice()
    {
        var r = new Register();
        r.Rst.SatisClear();
        r.Rst.SatisEkle("1", "A", 2, 1, EItemUnitTypes.Adet, 10, 0, "");
        // The lines make 10 + 0.5 × 10 = 15, so 1500. The first call, with empty TC and tax
        // numbers, is refused and no ticket arrives.
        r.Rst.SatisEkle("1", "B", 2, 0.5, EItemUnitTypes.Adet, 10, 0, "");
        Assert.Equal("Müşteri TC Kimlik No yada Vergi Kimlik No Gerekli.",
            r.Rst.FaturaSatisGonder(RstPairingClass.FaturaTuru.EARSIV, "<1>A1", "", "", DateTime.Today));
        Assert.Empty(r.Tickets);
        Assert.Equal("", r.Rst.FaturaSatisGonder(RstPairingClass.FaturaTuru.EARSIV, "<1>A1", "12345678901", "", DateTime.Today));
        Assert.Contains("<FaturaTamam>", r.Messages);
        Assert.Equal(1500u, r.Ticket.TotalReceiptAmount);
    }

    [Fact]
    public void Aratoplam_ReportsTheOpenTicket()
    {
        var r = new Register();
        r.Sell(3);
        // Tickets is emptied first, so the ticket checked can only come from aratoplam, which
        // reports the open receipt's 300.
        r.Tickets.Clear();
        r.Rst.aratoplam();
        Assert.Equal(300u, r.Ticket.TotalReceiptAmount);
    }

    [Fact]
    public void Satiriptal_VoidsALineOnce()
    {
        var r = new Register();
        r.Sell(1, 2);
        Assert.Equal("", r.Rst.Satiriptal(1));
        Assert.Equal(200u, r.Ticket.TotalReceiptAmount);
        Assert.Equal("1 Nolu Satır İptal Edilemedi", r.Rst.Satiriptal(1));
        Assert.Equal("Satır No 1'den Başlamalıdır", r.Rst.Satiriptal(0));
    }

    [Fact]
    public void Satisiptal_VoidsTheReceipt_ButNotWhileAPaymentStands()
    {
        var r = new Register();
        r.Sell(1);
        // Cancelling an unpaid receipt succeeds and raises FisiptalEvent.
        Assert.True(r.Rst.Satisiptal());
        Assert.Equal(2, r.Voided);
        r.Sell(10);
        r.Rst.Nakit(4);
        // Once 4 of 10 is paid, cancelling is refused with a 'Bekleyen Fiş Var.' message.
        Assert.False(r.Rst.Satisiptal());
        Assert.Contains(r.Messages, m => m.StartsWith("Bekleyen Fiş Var."));
    }

    [Fact]
    public void CariHesapTahsilat_NeedsItsFields_ThenCollectsTheAmount()
    {
        var r = new Register();
        // An empty customer name is refused. With the fields filled, 25 becomes a collection
        // receipt of 2500.
        Assert.False(r.Rst.CariHesapTahsilat("", "12345678901", "", "B1", DateTime.Today, 25));
        Assert.True(r.Rst.CariHesapTahsilat("Musteri", "12345678901", "", "B1", DateTime.Today, 25));
        r.Rst.aratoplam();
        Assert.Equal(2500u, r.Ticket.TotalReceiptAmount);
        // A sale cannot join the unpaid collection receipt, nor close it: it stops.
        var sale = System.Threading.Tasks.Task.Run(() => r.Sell(10));
        // The sale runs on a task that is waited on for at most five seconds, so a sale that
        // blocked would fail the test instead of hanging it.
        Assert.True(sale.Wait(5000));
        Assert.StartsWith("Satış Durduruldu.", sale.Result);
        // Paying the full 25 in cash closes the collection receipt.
        Assert.True(r.Rst.Nakit(25));
    }
}

public class PaymentTests
{
    [Fact]
    public void PartialCash_ThenCard_ClosesTheReceipt()
    {
        var r = new Register();
        r.Sell(10);
        // 4 in cash on a total of 10 leaves 6, and while the receipt is open the payment table
        // holds the cash row.
        Assert.True(r.Rst.Nakit(4));
        Assert.Equal(400u, r.Ticket.TotalReceiptPayment);
        Assert.Equal("NAKIT", r.Payments.Rows[0]["ODEMETIPI"]);
        // Card for the remaining 6 in 3 instalments brings the paid total to 1000 and closes the
        // receipt, after which the payment table is empty. The second payment carries the name
        // from the first BankaListe entry.
        Assert.True(r.Rst.kredi(0, 6, RstPairingClass.cekimturu.TaksitliSatis, 3));
        Assert.Equal(1000u, r.Ticket.TotalReceiptPayment);
        Assert.Equal("ORNEK BANK", r.Ticket.stPayment[1].stBankPayment.bankName);
        Assert.Equal(0, r.Payments.Rows.Count);
        Assert.Contains(r.Messages, m => m.StartsWith("TAKSIT SAYISI : 3"));
    }

    [Fact]
    public void Payment_IsRefusedOnAnEmptyTicket()
    {
        var r = new Register();
        // No sale is open, so cash is refused with the '-Odemevazgec-' message.
        Assert.False(r.Rst.Nakit(4));
        Assert.Contains("-Odemevazgec-", r.Messages);
    }

    [Fact]
    public void DigerOdeme_PaysByCheque()
    {
        var r = new Register();
        r.Sell(10);
        // A cheque for the full 10 is reported as '-OdemeOk-CEK-10,00-0-'.
        Assert.True(r.Rst.DigerOdeme(10, RstPairingClass.DigerOdemeTuru.PAYMENT_CEK, ""));
        Assert.Contains("-OdemeOk-CEK-10,00-0-", r.Messages);
    }

    [Fact]
    public void Odemeiptali_VoidsAPaymentOnce()
    {
        var r = new Register();
        r.Sell(10);
        r.Rst.Nakit(4);
        // Payment index 0 is the 4 in cash, and voiding it returns the paid total to 0. A second
        // void of the same index fails as no longer in use, and a non-numeric index fails as well.
        Assert.True(r.Rst.odemeiptali("0"));
        Assert.Contains("-OdemeiptalOk-NAKIT-4,00-0-", r.Messages);
        Assert.Equal(0u, r.Ticket.TotalReceiptPayment);
        Assert.False(r.Rst.odemeiptali("0"));
        Assert.Contains("Odeme Numarası Kullanılmıyor.", r.Messages);
        Assert.False(r.Rst.odemeiptali("x"));
    }

    [Fact]
    public void Bankaiade_NeedsItsFields_AndARecordedCardPayment()
    {
        var r = new Register();
        r.Sell(10);
        // A card payment of the full 10 records a terminal id, a batch and a stan, and the refund
        // below must quote all three.
        r.Rst.kredi(1, 10, RstPairingClass.cekimturu.Satıs, 0);
        var bank = r.Ticket.stPayment[0].stBankPayment;
        // An empty terminal id is refused with a prompt for it. A stan of 999 matches no recorded
        // card payment. The recorded terminal, batch and stan are accepted.
        Assert.False(r.Rst.Bankaiade(1000, 20, "", "1", "1"));
        Assert.Contains("TERMINALID Giriniz", r.Messages);
        Assert.False(r.Rst.Bankaiade(1000, 20, bank.terminalId, bank.batchNo.ToString(), "999"));
        Assert.True(r.Rst.Bankaiade(1000, 20, bank.terminalId, bank.batchNo.ToString(), bank.stan.ToString()));
        Assert.Contains(r.Messages, m => m.StartsWith("Banka İptali Tamamlandı."));
    }

    [Fact]
    public void BankaGunSonu_RunsForAKnownBankOnly()
    {
        var r = new Register();
        // Bank 10 is known and its end-of-day succeeds. 99 is unknown and reports F056 'Kayıt
        // Bulunamadı'.
        r.Rst.BankaGunSonu(10);
        Assert.Contains("HandleErrorCode :24: 0000 : İşlem Başarılı", r.Messages);
        r.Rst.BankaGunSonu(99);
        Assert.Contains("HandleErrorCode :24: F056 : Kayıt Bulunamadı", r.Messages);
    }
}

public class ReportTests
{
    [Fact]
    public void ZRapor_StartsANewDay_ButNotWhileAReceiptIsOpen()
    {
        var r = new Register();
        r.Sell(1);
        uint z = r.Ticket.ZNo;
        // A Z report is refused while the sale of 1 is unpaid. After cash closes the receipt it
        // succeeds, and the next sale opens with Z number plus one and receipt number 1.
        r.Rst.Okcislem("0000", "ZRapor", "");
        Assert.DoesNotContain("ZRapor Alındı.", r.Messages);
        r.Rst.Nakit(1);
        r.Rst.Okcislem("0000", "ZRapor", "");
        Assert.Contains("ZRapor Alındı.", r.Messages);
        r.Sell(1);
        Assert.Equal(z + 1, r.Ticket.ZNo);
        Assert.Equal(1u, r.Ticket.FNo);
    }

    [Fact]
    public void SonFisKopya_CopiesOnlyAReceiptInTheJournal()
    {
        var r = new Register();
        r.Sell(1);
        // A receipt is named as '(#)Z(#)F' from the ticket. Receipt 999 of Z 1 is not in the
        // journal, so no copy is made for it.
        string receipt = "(#)" + r.Ticket.ZNo + "(#)" + r.Ticket.FNo;
        r.Rst.Nakit(1);
        r.Rst.Okcislem("0000", "SonFisKopya", "(#)1(#)999");
        Assert.DoesNotContain("SonFisKopya Alındı.", r.Messages);
        r.Rst.Okcislem("0000", "SonFisKopya", receipt);
        Assert.Contains("SonFisKopya Alındı.", r.Messages);
    }

    /// <summary>
    /// Each case gives an Okcislem function name, its '(#)'-separated parameters and the message
    /// expected once it runs.
    /// </summary>
    [Theory]
    [InlineData("XRapor", "(#)(#)(#)1(#)01.12.2026(#)15.12.2026", "ZRapor Alındı.")]
    [InlineData("MaliRapor", "", "MaliRapor Alındı.")]
    [InlineData("MaliKumulatifRapor", "", "MaliKumulatifRapor Alındı.")]
    [InlineData("AylikRapor", "(#)(#)(#)1(#)01.12.2026(#)15.12.2026", "HandleErrorCode :23: 0000 : İşlem Başarılı")]
    [InlineData("CekmeceAc", "", "HandleErrorCode :23: 0000 : İşlem Başarılı")]
    [InlineData("KagitCikar", "", "HandleErrorCode :23: 0000 : İşlem Başarılı")]
    [InlineData("BankaGunSonuRapor", "(#)(#)(#)(#)(#)(#)10", "HandleErrorCode :24: 0000 : İşlem Başarılı")]
    [InlineData("OkcParametreYukle", "", "HandleErrorCode :24: 0000 : İşlem Başarılı")]
    [InlineData("BankaParametreYukle", "", "HandleErrorCode :24: 0000 : İşlem Başarılı")]
    public void Okcislem_RunsEachFunction(string tip, string parametre, string expected)
    {
        var r = new Register();
        r.Rst.Okcislem("0000", tip, parametre);
        Assert.Contains(expected, r.Messages);
    }

    [Fact]
    public void VergiNoKontrol_ChecksLengthDigitsAndCheckDigit()
    {
        var rst = new RstPairingClass();
        // A valid number has ten digits with a matching last check digit. Changing the final 0 to
        // 1 fails it, as do five digits or a letter.
        Assert.True(rst.VergiNoKontrol("1234567890"));
        Assert.False(rst.VergiNoKontrol("1234567891"));
        Assert.False(rst.VergiNoKontrol("12345"));
        Assert.False(rst.VergiNoKontrol("12345678a0"));
    }
}
