/*
 * Adds lines through the Basic, Comfort and quick methods, attaches notes, allowances, tax,
 * characteristics, classifications, origin, periods, dates and references to each, and checks they
 * survive a save and load. Each adding method returns the new line's index, counted from zero in
 * adding order, and every per-line getter and setter takes that index. Missing lines or allowances
 * give null, empty, zero or -1 and set LastError.
 */
using System.Globalization;
using Xunit;

namespace AlviNia.Tests;

public class LinesTests
{
    static XML NewInvoice()
    {
        XML x = new();
        x.CreateInvoice("R-4");
        return x;
    }

    [Fact]
    public void LinesSavedAndLoadedComeBack()
    {
        XML x = NewInvoice();
        int[] lines =
        {
            x.AddProduct_Basic("2", "H87", "Basic", "", "12.00", "10.00"),
            x.AddProduct_Comfort(20, "", "", "5", "C62", "Comfort", "", "20.00", "", "", "", false, "2.00", "", "Rebate", "18.00", "", "", "", "VAT", "S", "7", "", "90.00", ""),
            x.AddProduct_Comfort_Quick("30", "Quick", "", "", "", 3, "H87", 9.95, "EUR", 0.5, "")
        };
        // Indexes follow adding order from zero.
        Assert.Equal(new[] { 0, 1, 2 }, lines);
        foreach (int i in lines)
        {
            x.Add_Trade_ItemTradeNote(i, "Note " + i, "", "AAI");
            // The allowance (false) is added before the charge (true), and the read-back list must
            // keep that order.
            x.addItemSpecifiedTradeAllowanceCharge(i, false, "", "", "1.00", "95", "");
            x.addItemSpecifiedTradeAllowanceCharge(i, true, "", "", "2.00", "FC", "");
            x.WriteItemTradeTax(i, "19", "S");
            x.addApplicableProductCharacteristics(i, "Colour", "Red " + i);
            x.addDesignatedProductClassification(i, "4320" + i, "TST", "2.1");
            x.WriteLineItemOriginTradeCountry(i, "FR");
            x.ItemWriteBillingPeriod(i, "20240301", "2024033" + i);
            x.setActualDeliveryDateItem(i, "2024031" + i);
            // Setting the ID on the returned object changes the line itself, as the loaded copy
            // shows.
            x.get_Trade_ItemTradeReferencedDocument(i).IssuerAssignedID = "DOC-" + i;
        }
        XML y = CoreTests.SaveAndLoad(x, iXML.ZUGFeRDVersion.xInvoice);
        foreach (int i in lines)
        {
            iXML.TradeProduct p = y.get_TradeItemTradeProduct(i);
            var ac = y.get_Trade_ItemAllowanceCharges(i);
            // All values are joined into one string so a single compare shows which field differs.
            Assert.Equal($"Note {i} False True 19 Red {i} 4320{i} FR 2024033{i} 2024031{i} DOC-{i}", string.Join(" ", y.get_TradeItemNoteLine(i, y.get_TradeItemNotesCount(i) - 1),
                ac[0].ChargeIndicator, ac[1].ChargeIndicator, y.get_TradeItemTax(i).RateApplicablePercent, p.Characteristics[0].Value,
                p.Classifications[0].ClassCode, p.OriginCountry, y.get_TradeItemBillingPeriod(i).EndDateTime.DateTimeString,
                y.get_ActualDeliveryDateItem(i).DateTimeString, y.get_TradeItemReferencedDocument(i).IssuerAssignedID));
            // Both getters return the same stored object, not copies.
            Assert.Same(y.get_Trade_Item(i), y.get_Invoice_TradeItem(i));
        }
        // The quick line's total is 3 × (9.95 − 0.5) = 28.35.
        Assert.Equal("Rebate 28.35", y.get_ItemTradeAgreement(1).GrossPrice.AllowanceCharges[0].Reason + " " + y.get_Trade_ItemTradeSettlement(2).LineTotalAmount);
    }

    [Fact]
    public void QuickLineComputesNetPriceAndTotal()
    {
        CultureInfo before = CultureInfo.CurrentCulture;
        // A German culture would write 9,50; the expected strings show points are used anyway. The
        // culture is restored before the asserts so a failure does not leave it changed.
        CultureInfo.CurrentCulture = new CultureInfo("de-DE");
        XML x = NewInvoice();
        int q = x.AddProduct_Comfort_Quick("Quick", "", "SA", "", 2.5, "KGM", 9.95, "EUR", 0.45, "Discount");
        int given = x.AddProduct_Comfort_Quick("Quick", "", "SA", "", 3, "H87", 5, "EUR", 0, "", TotalAmount: "14.99");
        CultureInfo.CurrentCulture = before;
        iXML.TradeAgreement a = x.get_Trade_ItemTradeAgreement(q);
        // 9.95 less the 0.45 discount is a net 9.50, and 2.5 of them give 23.75.
        Assert.Equal("9.95 9.50 0.45 Discount 23.75 2.5", string.Join(" ", a.GrossPrice.ChargeAmount, a.NetPrice.ChargeAmount, a.GrossPrice.AllowanceCharges[0].ActualAmount,
            a.GrossPrice.AllowanceCharges[0].Reason, x.get_ItemTradeItemSettlement(q).LineTotalAmount, x.get_Trade_ItemTradeDelivery(q).BilledQuantity));
        // A given TotalAmount is kept instead of 3 × 5 = 15, a zero allowance adds none, and the
        // second line gets LineID 2.
        Assert.Equal("14.99 0 2", string.Join(" ", x.get_ItemTradeItemSettlement(given).LineTotalAmount, x.get_ItemTradeAgreement(given).GrossPrice.AllowanceCharges.Count, x.get_Trade_Item(given).LineID));
    }

    [Fact]
    public void AMissingLineGivesNoValueAndAReason()
    {
        XML x = NewInvoice();
        x.AddProduct_Basic("1", "H87", "One");
        Assert.Null(x.get_Trade_Item(5));
        Assert.Equal("There is no line item 5.", x.LastError);
        Assert.Equal("0 -1", x.get_Trade_ItemTradeProductName(1) + x.get_TradeItemAllowanceCount(-1) + " " + x.Add_Trade_ItemTradeNote(1, ""));
        Assert.Equal("There is no line item 1.", x.LastError);
        Assert.Null(x.get_Trade_ItemAllowance(0, 0));
        Assert.Equal("There is no allowance or charge 0.", x.LastError);
        // Without an invoice no line can be added.
        Assert.Equal(-1, new XML().AddProduct_Basic("1", "H87", "None"));
    }

    [Fact]
    public void AllowanceAndChargeStayApart()
    {
        XML x = NewInvoice();
        int i = x.AddProduct_Basic("1", "H87", "One");
        x.AddItemAllowancePercent(i, "5");
        x.addItemSpecifiedTradeAllowanceCharge(i, true, "", "", "3.00", "FC", "Freight");
        // The basis amount goes to the allowance at index 0, so the charge at index 1 has an empty
        // basis, seen as two spaces below.
        x.AddItemAllowanceBasisAmount(i, "60.00");
        bool isCharge = false;
        string percent = "", basis = "", amount = "", code = "", reason = "";
        x.getItemSpecifiedTradeAllowanceCharge(i, 1, ref isCharge, ref percent, ref basis, ref amount, ref code, ref reason);
        Assert.Equal("True  3.00 Freight", string.Join(" ", isCharge, basis, amount, reason));
        Assert.Equal("False 5 60.00", x.get_TradeItemAllowances(i)[0].ChargeIndicator + " " + x.get_Trade_ItemAllowance(i, 0).CalculationPercent + " " + x.get_Trade_ItemAllowance(i, 0).BasisAmount);
    }
}
