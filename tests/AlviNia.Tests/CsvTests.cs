/*
 * Exports an invoice to the five CSV files and imports them into a new object, comparing the XML
 * both objects save; also checks the Xero export layout. The first line's name holds a semicolon,
 * quotes and a comma, and its description a line break, to exercise quoting.
 */
using System.IO;
using Xunit;

namespace AlviNia.Tests;

public class CsvTests
{
    static XML MakeInvoice()
    {
        XML x = new();
        x.CreateInvoice("R-8", "", "20240315", "", "", "", "EUR");
        x.WriteSeller("Seller GmbH", "10115", "Berlin", "Street 1", "", "DE", "DE123456789");
        x.WriteBuyer("Buyer AG", "80331", "Munich", "Square 2", "", "DE", "K-1");
        // Net price 2.5 less 0.5 is 2.00, times 10 gives 20; with 8.00 and 7 the lines make 35,
        // less the 5.00 allowance a 30.00 basis, 5.70 tax at 19% and 35.70 due.
        x.AddProduct_Comfort_Quick("1", "Bolt; \"M6\", zinc", "Box\nof 100", "A-1", "", 10, "C62", 2.5, "EUR", 0.5, "Rebate", "19", "VAT", "", "S");
        x.AddProduct_Comfort_Quick("2", "Nut", "", "A-2", "", 20, "C62", 0.4, "EUR", 0, "", "19", "VAT", "", "S");
        x.AddProduct_Comfort_Quick("3", "Freight", "", "", "", 1, "C62", 7, "EUR", 0, "", "19", "VAT", "", "S");
        x.AddTradeAllowanceCharge(false, "35.00", "EUR", "5.00", "EUR", "VAT", "S", "19", "Loyalty");
        x.AddTradePaymentTerms("14 days", "20240329");
        x.WriteTotals("35.00", "35.70", "35.70", "30.00", "5.70", "5.00");
        return x;
    }

    static string Xml(XML x) => File.ReadAllText(CoreTests.Save(x, iXML.ZUGFeRDVersion.Version2));

    [Fact]
    public void CsvFilesBringTheInvoiceBackAndAreNotOverwrittenUnasked()
    {
        XML x = MakeInvoice();
        x.addItemSpecifiedTradeAllowanceCharge(1, false, "10", "8.00", "0.80", "95", "Discount");
        string d = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        string[] p = { d + "s", d + "b", d + "i", d + "t", d + "a" };
        Assert.True(x.CreateCSV(ref p[0], ref p[1], ref p[2], ref p[3], ref p[4], false, ";"));
        // The field is quoted, inner quotes are doubled and the line break stays inside the
        // quotes.
        Assert.Contains("\"Bolt; \"\"M6\"\", zinc\";\"Box\nof 100\"", File.ReadAllText(p[2]));
        // false forbids overwriting, so a second export into the same files fails.
        Assert.False(x.CreateCSV(ref p[0], ref p[1], ref p[2], ref p[3], ref p[4], false, ";"));
        Assert.Contains("exists", x.LastError);
        XML y = new();
        Assert.True(y.ImportCSV(ref p[0], ref p[1], ref p[2], ref p[3], ref p[4], ";"));
        Assert.Equal("Bolt; \"M6\", zinc", y.get_Trade_ItemTradeProductName(0));
        Assert.Equal(Xml(x), Xml(y));
        // A lone quote inside an unquoted field must not swallow the next row; the second name
        // still lands on line index 1.
        File.WriteAllText(p[2], "Product.Name\nRohr 12\" lang\nNut\n");
        Assert.True(y.ImportCSV(ref p[0], ref p[1], ref p[2], ref p[3], ref p[4], ";"));
        Assert.Equal("Nut", y.get_Trade_ItemTradeProductName(1));
    }

    [Fact]
    public void XeroFileHasOneRowPerLineUnderXerosHeadings()
    {
        XML x = MakeInvoice();
        string path = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Assert.True(x.SaveAsXeroCSV(path));
        string[] rows = File.ReadAllText(path).Split(new[] { "\r\n" }, System.StringSplitOptions.RemoveEmptyEntries);
        // One header row plus one row per line item; the file starts with a byte order mark and
        // rows end in CRLF.
        Assert.Equal(4, rows.Length);
        Assert.StartsWith("\uFEFF*ContactName,EmailAddress,POAddressLine1", rows[0]);
        Assert.Contains("*InvoiceDate,*DueDate,Total,InventoryItemCode,*Description,*Quantity,*UnitAmount", rows[0]);
        // Dates come out as day/month/year with slashes, and UnitAmount is the net price 2.00, not
        // the gross 2.5.
        Assert.Contains("R-8,,15/03/2024,29/03/2024,35.70,A-1,\"Bolt; \"\"M6\"\", zinc\",10,2.00", rows[1]);
        Assert.EndsWith(",19,,,,,,EUR,", rows[3]);
        Assert.False(x.SaveAsXeroCSV(path));
    }
}
