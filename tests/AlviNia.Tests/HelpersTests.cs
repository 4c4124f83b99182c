/*
 * Checks standalone helpers on one XML object: code list conversions both ways, date and text
 * formatting, XSD validation, XML signing, binary serialization, waiting for files and the
 * exception handler. Failing calls are expected to set LastError rather than throw.
 */
using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;
using Xunit;

namespace AlviNia.Tests;

public class HelpersTests
{
    readonly XML x = new();
    readonly string dir = Directory.CreateDirectory(Path.GetTempPath() + Path.GetRandomFileName()).FullName + "/";
    const string Invoice = "<t:Invoice xmlns:t='urn:t'><ID>R-1</ID><Total>10.00</Total></t:Invoice>";

    string Write(string name, string text) { File.WriteAllText(dir + name, text); return dir + name; }

    [Fact]
    public void CodeListsGoBothWays()
    {
        // Each code goes through its enum and back unchanged.
        foreach (var c in new[] { "S", "AE", "K" }) Assert.Equal(c, x.get_VatCategoryCode(x.GetVatTypeByCategoryCode(c)));
        foreach (var c in new[] { "0088", "0060", "0204" }) Assert.Equal(c, x.GlobalID2String(x.GlobalIDFromString(c)));
        foreach (var c in new[] { "EM", "9930", "0204" }) Assert.Equal(c, x.ElectronicAddressSchemeToString(x.ElectronicAddressSchemeFromString(c)));
        Assert.Equal("VATEX-EU-79-C", x.TaxExemptionReasonCodeStr(iXML.TaxExemptionReasonCodes.VATEX_EU_79_C));
        // The scheme is picked from the shape of the value; text that matches no scheme gives "".
        Assert.Equal("0204", x.GetElectronicAddressSchemeNameFromValue("04011000-12345-03"));

        Assert.Equal("", x.GetElectronicAddressSchemeNameFromValue("no address"));
        Assert.Equal(iXML.VAT_Category.Unknown, x.GetVatTypeByCategoryCode("X"));
        Assert.NotEqual("", x.LastError);
    }

    [Fact]
    public void DatesAndTextComeOutAsCIIWants()
    {
        Assert.Equal("20240331", x.convertUBLdateToCII("2024-03-31"));
        Assert.Equal("20240331", x.convertFormsdateToCII("31.03.2024"));
        // Format 616 gives year and week; the expected value counts weeks the ISO way, so a day
        // late in December falls in week 01 of the next year.
        Assert.Equal("202501", x.get_DateFormat("30.12.2024", "616"));
        Assert.Equal("20240331", x.get_DateFormat("31.03.2024", ""));
        // Umlauts and ß become two letters, and accented letters lose the accent.
        Assert.Equal("Groesse Cafe", x.ReplaceUmlautsWithAscii("Größe Café"));
        string n = "12345";
        // Pads on the left with zeros to 18 digits: 12345 gets 13 zeros.
        x.Check18Digits(ref n);
        Assert.Equal("000000000000012345", n);
    }

    [Fact]
    public void XsdValidationListsWhatFailed()
    {
        string xsd = Write("t.xsd", "<schema xmlns='http://www.w3.org/2001/XMLSchema' targetNamespace='urn:t'><element name='Invoice'>" +
            "<complexType><sequence><element name='ID'/><element name='Total' type='decimal'/></sequence></complexType></element></schema>");
        Assert.True(x.ValidateXmlAgainstXsd(Write("ok.xml", Invoice), xsd, "urn:t"));
        Assert.False(x.ValidateXmlAgainstXsd(Write("bad.xml", Invoice.Replace("10.00", "ten")), xsd, "urn:t"));
        Assert.Contains("Total", Assert.Single(x.GetXSDValidationErrors()));
    }

    [Fact]
    public void SignedXmlVerifiesUntilChanged()
    {
        SigningTests.TestCert(dir);
        var cert = new X509Certificate2(dir + "c.pfx", "p");
        string input = Write("in.xml", Invoice), output = dir + "s.xml";
        // The second call writes to the output the first one made and is expected to fail.
        bool signed = x.Sign_XML(input, output, cert.Thumbprint), again = x.Sign_XML(input, output, cert.Thumbprint);
        var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
        store.Open(OpenFlags.ReadWrite);
        // The certificate leaves the store before any assert, so a failing test does not leave it
        // behind.
        store.Remove(cert);
        Assert.True(signed && !again, x.LastError);
        foreach (var total in new[] { "10.00", "99.00" })
        {
            var doc = new XmlDocument();
            doc.LoadXml(File.ReadAllText(output).Replace("10.00", total));
            var sx = new SignedXml(doc);
            // The signature is read from the root's last child; changing the total after signing
            // must break it.
            sx.LoadXml((XmlElement)doc.DocumentElement.LastChild);
            Assert.Equal(total == "10.00", sx.CheckSignature());
        }
    }

    [Fact]
    public void SerializedObjectKeepsItsInvoice()
    {
        x.CreateInvoice("R-1");
        var f = new BinaryFormatter();
        Func<object, MemoryStream> save = o => { var m = new MemoryStream(); f.Serialize(m, o); m.Position = 0; return m; };
        var ms = save(x);
        // Serializing the deserialized copy must give the same bytes, so the invoice state
        // survives the trip.
        Assert.Equal(ms.ToArray(), save(f.Deserialize(ms)).ToArray());
    }

    [Fact]
    public void FilesStartupAndLicence()
    {
        string p = dir + "late.txt";
        // No file within 200 ms gives false; the write after 300 ms is caught by the longer wait.
        Assert.False(x.WaitForFile(p, 200));
        System.Threading.Tasks.Task.Delay(300).ContinueWith(_ => File.WriteAllText(p, "abc"));
        Assert.True(x.WaitForFile(p, 5000));
        Stream s = x.GetFileAsMemoryStream(ref p);
        Assert.Equal(3, x.GetStreamAsByteArray(ref s).Length);

        x.DoStartupWork();
        // The handler stores the exception message in LastError.
        x.MyHandler(this, new UnhandledExceptionEventArgs(new Exception("boom"), false));
        Assert.Equal("boom", x.LastError);
        // Neither an arbitrary key nor an empty one counts as licensed.
        Assert.False(x.get_Licensed("ANY-KEY") || x.is_Licensed(""));
        x.Dispose();
    }
}
