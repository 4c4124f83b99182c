using System.IO;
using System.Xml;
using Xunit;

namespace AlviNia.Tests;

public class ReferencesTests
{
    static XML New()
    {
        XML x = new();
        x.CreateInvoice("R");
        x.AddProduct_Basic("1", "", "", "", "", "");
        return x;
    }

    [Fact]
    public void ReferencesAndFilesComeBack()
    {
        string p = Path.GetTempFileName() + ".png", r = "", a = "";
        File.WriteAllBytes(p, new byte[] { 137, 80 });
        XML x = New();
        x.AddBuyerOrderReferencedDocument("PO", "", "");
        x.AddContractReferencedDocument("CT");
        x.AddDeliveryNote("DN", "", "");
        x.SetDespatchAdviceReferencedDocument("DA");
        x.SetReceivingAdviceReferencedDocument("RA");
        x.AddInvoiceReferencedDocument("R5", "380");
        x.AddSellerAssignedID("SO");
        x.AddSpecifiedProcuringProject("PJ", "B");
        x.AddAdditionalReferencedDocument("OB", "AAG");
        x.Add_AdditionalReferencedFile(p, "F1", "");
        x.Add_ReferencedFileVBA(1, 0, p, "F2", "", "", "", "", "", "", "", "");
        XML y = CoreTests.SaveAndLoad(x, iXML.ZUGFeRDVersion.Version2);
        string got = y.get_OrderNumber(false);
        // Header references (-1) of types 0 to 5 are read in turn, each ID appended to got after
        // its call; r takes all unused values.
        for (int w = 0; w < 6; w++, got += a) y.Read_ReferencedDocument((iXML.WhichReferencedDocument)w, -1, ref a, ref r, ref r, ref r);
        y.GetSpecifiedProcuringProject(ref a, ref r);
        // After the seller's order ID come the six header references, the project ID and name, and
        // a count of 2 additional documents, the referenced file among them.
        Assert.Equal("SOPOCTDNDARAR5PJB2", got + a + r + y.AdditionalReferencedDocumentCount());
        Assert.Equal(File.ReadAllBytes(p), y.GetAdditionalReferencedFile(0, ref r, ref r, ref r, ref r, ref r, ref r, ref r, ref r, ref r));
        Assert.Equal(File.ReadAllBytes(p), y.GetLineItemReferencedDocument(0, ref r, ref r, ref a, ref r, ref r, ref r, ref r, ref r));
        Assert.Equal("image/png", a);
    }

    [Fact]
    public void DocumentTypesGoToTheirPlaces()
    {
        XML x = New();
        string f = Path.GetTempFileName(), got = "";
        for (int w = 0; w < 6; w++)
            if (!x.Add_ReferencedDocumentVBA(w, -1, "H", "", "", "") | !x.Add_ReferencedDocumentVBA(w, 0, "L", "", "", "")) got += w;
        x.Save_XMLDoc(f, "");
        var doc = new XML().LoadXML(f);
        for (int w = 0; w < 6; w++)
            foreach (XmlNode e in doc.GetElementsByTagName("ram:" + (iXML.WhichReferencedDocument)w)) got += e.ParentNode.LocalName.Replace("ApplicableHeaderTrade", " H").Replace("SpecifiedLineTrade", " L");
        // Types 1, 3 and 4 are accepted at header level only; 0, 2 and 5 at both.
        Assert.Equal("134 LAgreement HAgreement HAgreement LDelivery HDelivery HDelivery HDelivery LSettlement HSettlement", got);
        Assert.False(x.Add_AdditionalReferencedFile(f + ".no", "F", ""));
        // A missing file is refused, and LastError names it.
        Assert.Contains(".no", x.LastError);
    }
}
