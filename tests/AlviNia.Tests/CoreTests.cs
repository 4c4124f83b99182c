/*
 * Builds one invoice with every party filled in, saves it to a temporary XML file and loads it
 * into a fresh XML object, checking that party, tax, note and reference values come back. Save and
 * SaveAndLoad are also used by the other test classes, so changing them affects every round trip
 * there. Further tests compare how the two standards write the buyer reference, and check that
 * failed saves and loads return false or null with a reason in LastError.
 */
using System.IO;
using Xunit;

namespace AlviNia.Tests;

public class CoreTests
{
    /// <summary>
    /// Sets a routing reference as the buyer's last argument and adds a second note after the
    /// header's, so note indexes and the reference's placement can be checked.
    /// </summary>
    static XML MakeInvoice()
    {
        XML x = new();
        x.CreateInvoice("R-1", "First note", "20240331", "", "Rechnung", "de", "EUR");
        x.WriteSeller("Seller GmbH", "10115", "Berlin", "Street 1", "Floor 2", "DE", "DE123456789");
        x.AddSellerTAX("12/345/67890", "FC");
        x.WriteSellerContactPerson("Sam Seller", "Sales", "sam@seller.example", "+49 30 1", "+49 30 2");
        x.set_SellerLegalID("0088", "4000001000005");
        x.set_URIUniversalCommunication("sam@seller.example", "EM", true);
        x.WriteBuyer("Buyer AG", "80331", "München", "Way 2", "", "DE", "C-77", "DE987654321", "04011000-12345-67");
        x.WriteBuyerContactPerson("Bea Buyer", "", "bea@buyer.example");
        x.WriteShipToTradeParty("Depot", "20095", "Hamburg", "Dock 3", "", "DE", "LOC-1", "", "", "", "4000001000012", "0088");
        x.WriteShipFromTradeParty("Plant", "01067", "Dresden", "Hall 4", "", "DE", "", "", "");
        x.WriteInvoiceeTradeParty("Accounts", "50667", "Köln", "Desk 5", "", "DE", "INV-9");
        x.SetPayeeTradeParty("P-1", "", "", "Payee Bank", "", "DE111", "Pat", "", "", "", "", "Road 6", "", "", "60311", "Frankfurt", "DE", "Hessen");
        x.AddDocumentNote("Second note", "AAI");
        return x;
    }

    /// <summary>The invoice saved in a new file; its path.</summary>
    internal static string Save(XML x, iXML.ZUGFeRDVersion standard)
    {
        // GetTempFileName creates an empty file, which SaveXML is expected to overwrite.
        string path = Path.GetTempFileName();
        Assert.True(x.SaveXML(path, "", ref standard));
        return path;
    }

    internal static XML SaveAndLoad(XML x, iXML.ZUGFeRDVersion standard)
    {
        XML y = new();
        Assert.True(y.FillZUGFeRD_Structure(Save(x, standard)));
        return y;
    }

    [Fact]
    public void InvoiceSavedAndLoadedGivesItsValuesBack()
    {
        XML y = SaveAndLoad(MakeInvoice(), iXML.ZUGFeRDVersion.xInvoice);
        // Here true selects the buyer and false the seller: the buyer's VAT number and the
        // seller's tax number are expected.
        Assert.Equal("DE987654321", y.get_VATNumber(true));
        Assert.Equal("12/345/67890", y.get_TAXNumber(false));
        Assert.Equal("4000001000005", y.get_SellerLegalID("0088"));
        string scheme = "";
        Assert.Equal("sam@seller.example", y.get_URIUniversalCommunication(true, ref scheme));
        Assert.Equal("EM", scheme);
        string name = "", city = "", id = "", vat = "", gid = "", gscheme = "", e = "";
        // Unused values all go into the scratch variable e; only name, city, ID and the global ID
        // with its scheme are checked.
        y.GetShipToTradeParty(ref name, ref e, ref city, ref e, ref e, ref e, ref id, ref vat, ref e, ref e, ref gid, ref gscheme);
        Assert.Equal(new[] { "Depot", "Hamburg", "LOC-1", "4000001000012", "0088" }, new[] { name, city, id, gid, gscheme });
        string content = "", contentCode = "", subject = "";
        // Notes count from zero, and the one added by AddDocumentNote comes back at index 1 with
        // its subject code.
        y.getDocumentNote(1, ref content, ref contentCode, ref subject);
        Assert.Equal("Second note", content);
        Assert.Equal("AAI", subject);
        string pid = "", region = "", pcity = "";
        y.GetPayeeTradeParty(ref pid, ref e, ref e, ref name, ref e, ref vat, ref e, ref e, ref e, ref e, ref e, ref e, ref e, ref e, ref e, ref pcity, ref e, ref region);
        Assert.Equal(new[] { "P-1", "Payee Bank", "DE111", "Frankfurt", "Hessen" }, new[] { pid, name, vat, pcity, region });
    }

    [Fact]
    public void TheTwoStandardsDifferInGuidelineAndBuyerReference()
    {
        XML x = MakeInvoice();
        foreach (iXML.ZUGFeRDVersion v in new[] { iXML.ZUGFeRDVersion.xInvoice, iXML.ZUGFeRDVersion.Version2 })
        {
            string path = Save(x, v), xml = File.ReadAllText(path);
            bool xr = v == iXML.ZUGFeRDVersion.xInvoice;
            // Only xInvoice output names the XRechnung guideline and puts the routing reference in
            // BuyerReference; Version2 writes it as a GlobalID with scheme 0204, and both read
            // back as Buyer.LeitwegID.
            Assert.Equal(xr, xml.Contains("xrechnung"));
            Assert.Equal(xr, xml.Contains("<ram:BuyerReference>04011000-12345-67</ram:BuyerReference>"));
            Assert.Equal(!xr, xml.Contains("<ram:GlobalID schemeID=\"0204\">04011000-12345-67</ram:GlobalID>"));
            Assert.Equal("04011000-12345-67", new XML().get_ZUGFeRDStructure(path).Buyer.LeitwegID);
        }
    }

    [Fact]
    public void FailuresReturnFalseWithAReason()
    {
        XML x = new();
        iXML.ZUGFeRDVersion standard = iXML.ZUGFeRDVersion.Version2;
        string path = Path.GetTempFileName();
        Assert.False(x.SaveXML(path, "", ref standard));
        Assert.Contains("No invoice", x.LastError);
        x.CreateNewInvoice("R-2");
        // path is a file, so no folder can exist beneath it and the save must fail with some
        // reason.
        Assert.False(x.SaveXML(Path.Combine(path, "missing", "r.xml"), "", ref standard));
        Assert.NotEqual("", x.LastError);
        File.WriteAllText(path, "<order/>");
        // Well-formed XML that is not a Cross Industry Invoice loads as null.
        Assert.Null(x.LoadXML(path));
        Assert.Contains("no Cross Industry Invoice", x.LastError);
    }
}
