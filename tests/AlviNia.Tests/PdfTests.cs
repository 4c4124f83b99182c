/*
 * Embeds invoice XML and other files into a one-page PDF made with PdfSharp and reads them back,
 * along with the PDF/A metadata. Each test works in its own temporary folder; Pdf() rewrites
 * in.pdf there on each call.
 */
using System.IO;
using PdfSharp.Pdf;
using Xunit;

namespace AlviNia.Tests;

public class PdfTests
{
    readonly string dir = Directory.CreateDirectory(Path.GetTempPath() + Path.GetRandomFileName()).FullName + "/";
    readonly XML x = new();

    string Write(string name, string text)
    {
        string path = dir + name;
        File.WriteAllText(path, text);
        return path;
    }

    string Pdf()
    {
        var doc = new PdfDocument();
        doc.AddPage();
        string path = dir + "in.pdf";
        doc.Save(path);
        return path;
    }

    static string Invoice(iXML.ZUGFeRDVersion standard)
    {
        XML x = new();
        x.CreateInvoice("R-1");
        return CoreTests.Save(x, standard);
    }

    [Fact]
    public void MergedInvoiceComesBackUnchangedWithItsPdfAMetadata()
    {
        string xml = Invoice(iXML.ZUGFeRDVersion.Version2), output = dir + "out.pdf";
        Assert.True(x.MergeXMLIntoPDF(xml, Pdf(), output, false, "", "", "Author", "Title"), x.LastError);
        int length = 0;
        // The embedded XML comes back byte for byte, and its length is returned by reference.
        Assert.Equal(File.ReadAllBytes(xml), x.GetZUGFeRD_XMLfromPDF(output, "", ref length));
        Assert.Equal(new FileInfo(xml).Length, length);
        string version = "", level = "", name = "", type = "", xmp = "";
        Assert.True(x.PDFAMetaProperties(output, ref version, ref level, ref name, "", ref type, ref xmp), x.LastError);
        // A Version2 invoice is embedded as factur-x.xml with the EN 16931 profile, and the XMP
        // declares PDF/A part 3.
        Assert.Equal(new[] { "1.0", "EN 16931", "factur-x.xml", "INVOICE" }, new[] { version, level, name, type });
        Assert.Contains("<pdfaid:part>3</pdfaid:part>", xmp);
    }

    [Fact]
    public void AddedAttachmentsAreCountedAndSavedBackByteForByte()
    {
        string a = Write("a.txt", "first"), b = Write("b.csv", "1;2"), output = dir + "att.pdf";
        Assert.True(x.AddAttachments2PDF(Pdf(), new[] { a, b }, output, false, ""), x.LastError);
        Assert.Equal(2, x.get_AttachmentCount(output));
        for (int i = 0; i < 2; i++)
        {
            // get_AttachmentName and SaveAttachment take only an index, so they work on the
            // attachments get_AttachmentCount read from output.
            string name = x.get_AttachmentName(i), back = dir + "back";
            Assert.True(x.SaveAttachment(Directory.CreateDirectory(back).FullName, i), x.LastError);
            Assert.Equal(File.ReadAllBytes(dir + name), File.ReadAllBytes(Path.Combine(back, name)));
        }
        Assert.Equal("text/csv", x.get_PDFAttachments(output)[1].MimeType);
    }

    [Fact]
    public void XRechnungIsEmbeddedAsXrechnungXml()
    {
        string output = dir + "xr.pdf";
        Assert.True(x.MergeXMLIntoPDF(Invoice(iXML.ZUGFeRDVersion.xInvoice), Pdf(), output));
        iXML.PDFAttachment invoice = x.get_PDFAttachments(output)[0];
        // An xInvoice invoice gets its own file name and the Alternative relationship.
        Assert.Equal(new[] { "xrechnung.xml", "text/xml", "Alternative" }, new[] { invoice.FileName, invoice.MimeType, invoice.AFRelationship });
    }

    [Fact]
    public void AnExistingOutputIsKeptUnlessDoOverWrite()
    {
        string output = Write("out.pdf", "keep"), xml = Invoice(iXML.ZUGFeRDVersion.Version2);
        // Without DoOverWrite an existing output is refused and left as it was.
        Assert.False(x.MergeXMLIntoPDF(xml, Pdf(), output));
        Assert.Contains("DoOverWrite", x.LastError);
        Assert.Equal("keep", File.ReadAllText(output));
        Assert.True(x.MergeXMLIntoPDF(xml, Pdf(), output, true), x.LastError);
    }

    [Fact]
    public void APdfWithoutInvoiceOrNoPdfGivesNothing()
    {
        // length starts at 7 to show that a failed read resets it to 0.
        int length = 7;
        Assert.Null(x.GetZUGFeRD_XMLfromPDF(Pdf(), "", ref length));
        Assert.Equal(0, length);
        Assert.Contains("no ZUGFeRD", x.LastError);
        // A file that is not a PDF fails, and no XML file is written.
        Assert.False(x.ExportZUGFeRDXML2Disk(Write("no.pdf", "no pdf"), dir + "x.xml"));
        Assert.False(File.Exists(dir + "x.xml"));
    }
}
