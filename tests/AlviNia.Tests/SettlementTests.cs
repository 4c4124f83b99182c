/*
 * Fills the settlement part of an invoice (payment means, terms, taxes, allowances, logistics
 * charges, advance payments, periods, dates and totals), saves and loads it, and reads each value
 * back by index. Other tests check the culture used for totals, which account fields each payment
 * means fills, and what missing indexes return.
 */
using System.Globalization;
using Xunit;

namespace AlviNia.Tests;

public class SettlementTests
{
    static XML MakeInvoice()
    {
        XML x = new();
        x.CreateInvoice("R-5", "", "", "", "", "", "EUR");
        // Means 0 is given as an enum and means 1 as the code "59"; both forms are accepted.
        x.AddPaymentMeans(iXML.Payment_Means.SEPACreditTransfer, "", "DE02", "S", "", "BYLA");
        x.AddPaymentMeans("59", "", "DE75", "B", "", "SOGE", "", "Bank", true, "DE98ZZZ");
        x.AddTradePaymentTerms("Skonto", "20240429", "", "", "DAY", "7", "2", "10.00");
        x.AddTradeTax("47.50", "EUR", "250.00", "EUR", "VAT", "S", "19");
        x.AddTradeAllowanceCharge(true, "", "", "25.00", "EUR", "VAT", "S", "10", "Pack");
        x.AddLogisticsServiceCharge("Fr", "12.00", "EUR", "VAT", "S", "19");
        x.AddSpecifiedAdvancePayment("100.00", "15.97", "20240301", "102", "19");
        x.WriteBillingPeriod("20240301", "20240331");
        x.SetActualDeliveryDate("20240405");
        x.SetCompleteDate("20240331");
        x.WriteTotals(500, 595, 495, 500, 95, 0, 100);
        return x;
    }

    [Fact]
    public void SettlementSavedAndLoadedComesBack()
    {
        XML y = CoreTests.SaveAndLoad(MakeInvoice(), iXML.ZUGFeRDVersion.Version2);
        // Read back, code 59 is SEPADirectDebit and SEPACreditTransfer is 58.
        Assert.Equal(iXML.Payment_Means.SEPADirectDebit, y.get_InvoicePaymentMeansCode(1));
        Assert.Equal(58, y.get_InvoicePaymentMeansCodeINT(0));
        string a = "", b = "", c = "", d = "", e = "", f = "", g = "";
        y.TradePaymentTerm(0, ref a, ref b, ref c, ref d, ref e, ref f, ref g);
        // Only some outputs are checked; the rest land in d and e.
        Assert.Equal("Skonto|10.00|2|7|20240429", string.Join("|", a, b, c, f, g));
        // The total given as the number 95 reads back with two decimals.
        Assert.Equal("95.00", y.GetMonetarySummation(iXML.SummationType.TaxTotalAmount));
        y.GetTradeAllowanceChargeTax(0, 0, ref a, ref b, ref c, ref d, ref e);
        Assert.Equal("10|S|VAT|Pack|19", string.Join("|", a, b, c, y.get_TradeAllowanceChargeItem(0).Reason, y.get_TradeTaxPercent(0)));
        y.GetLogisticsServiceCharge(0, ref a, ref b, ref c, "", ref d, ref e);
        Assert.Equal("Fr|12.00|EUR|19", string.Join("|", a, b, c, e));
        y.GetSpecifiedAdvancePaymentTax(0, 0, ref a, ref b, ref c, ref d, ref e);
        Assert.Equal("15.97|VAT|S|19", string.Join("|", a, b, d, e));
        y.GetBillingPeriod(ref a, ref b, ref g);
        y.GetActualDeliveryDate(ref c, ref g);
        y.GetCompleteDate(ref d, ref g);
        // g is set by each of the three calls, so only the last value is checked.
        Assert.Equal("20240301|20240331|20240405|20240331|102", string.Join("|", a, b, c, d, g));
    }

    [Fact]
    public void StringTotalsStayAsSetAndNumbersUseTheInvariantCulture()
    {
        CultureInfo culture = CultureInfo.CurrentCulture;
        CultureInfo.CurrentCulture = new CultureInfo("de-DE");
        XML x = MakeInvoice();
        string n = "", t = "", d = "", b = "", e = "";
        // Numbers are written in the invariant culture with two decimals and no group separator:
        // 1234.5 becomes 1234.50, and the fourth total, not given, reads 0.00.
        x.WriteTotals(1234.5, 2, 7);
        x.getTotals(ref n, ref t, ref d, ref b, ref e, ref e, ref e, ref e, ref e, ref e);
        CultureInfo.CurrentCulture = culture;
        Assert.Equal("1234.50|2.00|7.00|0.00", string.Join("|", n, t, d, b));
        // The string overload keeps text as given, even a comma or an empty value.
        x.WriteTotals("1.5", "2,5", "");
        x.getTotals(ref n, ref t, ref d, ref b, ref e, ref e, ref e, ref e, ref e, ref e);
        Assert.Equal("1.5|2,5||0.00", string.Join("|", n, t, d, b));
    }

    [Fact]
    public void CreditorAndDebtorAccountsAreKeptApart()
    {
        XML x = MakeInvoice();
        // Means 0 holds its IBAN under true and means 1 its BIC, bank and account name under
        // false; the other side stays empty.
        Assert.Equal("DE02|||SOGE|Bank|B", string.Join("|", x.get_InvoicePaymentMeansIBAN(0, true), x.get_InvoicePaymentMeansIBAN(0, false),
            x.get_InvoicePaymentMeansBIC(1, true), x.get_InvoicePaymentMeansBIC(1, false), x.get_InvoicePaymentMeansBankName(1, false), x.get_InvoicePaymentMeansAccountName(1, false)));
    }

    [Fact]
    public void MissingIndexesGiveEmptyValuesAndAReason()
    {
        XML x = MakeInvoice();
        // Only means 0 and 1 exist, so index 2 gives "" and a reason.
        Assert.Equal("", x.get_InvoicePaymentMeansIBAN(2, true));
        Assert.Contains("payment means 2", x.LastError);
        // Only one trade tax exists.
        Assert.Null(x.get_TradeTaxItem(1));
        string a = "x", b = "x";
        x.GetSpecifiedAdvancePaymentTax(0, 1, ref a, ref b, ref b, ref b, ref b);
        // Both outputs, preset to "x", are cleared when the tax index is missing.
        Assert.Equal("|", a + "|" + b);
        Assert.Contains("tax of advance payment 0 1", x.LastError);
        x.GetSpecifiedAdvancePaymentTax(4, 0, ref a, ref b, ref b, ref b, ref b);
        Assert.Contains("advance payment 4", x.LastError);
    }
}
