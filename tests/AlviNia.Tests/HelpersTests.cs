using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Xml;
using Xunit;

namespace AlviNia.Tests
{
    public class HelpersTests
    {
        readonly XML x = new XML();
        readonly string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;

        string Write(string name, string text) { string p = Path.Combine(dir, name); File.WriteAllText(p, text); return p; }

        const string Invoice = "<Invoice xmlns='urn:t'><ID>R-1</ID><Total>10.00</Total></Invoice>";

        [Fact]
        public void CodeListsGoBothWaysAndRefuseUnknownCodes()
        {
            foreach (var c in new[] { "S", "AE", "K" })
                Assert.Equal(c, x.get_VatCategoryCode(x.GetVatTypeByCategoryCode(c)));
            foreach (var c in new[] { "0088", "0060", "0204" })
                Assert.Equal(c, x.GlobalID2String(x.GlobalIDFromString(c)));
            foreach (var c in new[] { "EM", "9930", "0204" })
                Assert.Equal(c, x.ElectronicAddressSchemeToString(x.ElectronicAddressSchemeFromString(c)));
            Assert.Equal("58", x.get_PaymentMeansCode(iXML.Payment_Means.SEPACreditTransfer));
            Assert.Equal("VATEX-EU-79-C", x.TaxExemptionReasonCodeStr(iXML.TaxExemptionReasonCodes.VATEX_EU_79_C));
            Assert.Equal(new[] { "EM", "0204", "9930", "" }, new[] { "a@b.de", "04011000-12345-03", "DE123456789", "no address" }
                .Select(x.GetElectronicAddressSchemeNameFromValue));

            Assert.Equal(iXML.VAT_Category.Unknown, x.GetVatTypeByCategoryCode("X"));
            Assert.Equal(iXML.GlobalIDSchemas.Unknown, x.GlobalIDFromString("1234"));
            Assert.Equal(iXML.ElectronicAddressSchemes.Unknown, x.ElectronicAddressSchemeFromString("ZZ"));
            Assert.Equal("", x.TaxExemptionReasonCodeStr((iXML.TaxExemptionReasonCodes)99));
            Assert.NotEqual("", x.LastError);
        }

        [Fact]
        public void DatesAndTextComeOutAsCIIWants()
        {
            Assert.Equal("20240331", x.convertUBLdateToCII("2024-03-31"));
            Assert.Equal("20240331", x.convertFormsdateToCII("31.03.2024"));
            Assert.Equal("", x.convertFormsdateToCII("31.13.2024"));
            Assert.Equal("202501", x.get_DateFormat("30.12.2024", "616"));
            Assert.Equal("Groesse Cafe", x.ReplaceUmlautsWithAscii("Größe Café"));
            string n = "12345";
            x.Check18Digits(ref n);
            Assert.Equal("000000000000012345", n);
        }

        [Fact]
        public void XsdValidationListsWhatFailed()
        {
            string xsd = Write("t.xsd", "<xs:schema xmlns:xs='http://www.w3.org/2001/XMLSchema' targetNamespace='urn:t' elementFormDefault='qualified'>" +
                "<xs:element name='Invoice'><xs:complexType><xs:sequence><xs:element name='ID' type='xs:string'/>" +
                "<xs:element name='Total' type='xs:decimal'/></xs:sequence></xs:complexType></xs:element></xs:schema>");
            Assert.True(x.ValidateXmlAgainstXsd(Write("ok.xml", Invoice), xsd, "urn:t"));
            Assert.Empty(x.GetXSDValidationErrors());
            Assert.False(x.ValidateXmlAgainstXsd(Write("bad.xml", Invoice.Replace("10.00", "ten")), xsd, "urn:t"));
            Assert.Contains("Total", Assert.Single(x.GetXSDValidationErrors()));
        }

        static void Run(string file, string args)
        {
            using (var p = Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true }))
            {
                p.StandardError.ReadToEnd();
                p.WaitForExit();
                Assert.Equal(0, p.ExitCode);
            }
        }

        [Fact]
        public void SignedXmlVerifiesUntilAValueChanges()
        {
            string pfx = Path.Combine(dir, "t.pfx"), k = Path.Combine(dir, "k.pem"), c = Path.Combine(dir, "c.pem");
            Run("openssl", $"req -x509 -newkey rsa:2048 -nodes -keyout {k} -out {c} -days 1 -subj /CN=AlviNiaTest");
            Run("openssl", $"pkcs12 -export -in {c} -inkey {k} -out {pfx} -passout pass:pw -certpbe PBE-SHA1-3DES -keypbe PBE-SHA1-3DES -macalg sha1");
            Run("certmgr", $"-importKey -c -p pw My {pfx}");
            Run("certmgr", $"-add -c -p pw My {pfx}");
            var cert = new X509Certificate2(pfx, "pw");
            var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            try
            {
                string signedPath = Path.Combine(dir, "signed.xml");
                Assert.True(x.Sign_XML(Write("in.xml", Invoice), signedPath, cert.Thumbprint), x.LastError);
                Assert.False(x.Sign_XML(Write("in.xml", Invoice), signedPath, cert.Thumbprint));
                string signedText = File.ReadAllText(signedPath);
                Assert.True(Check(signedText));
                Assert.False(Check(signedText.Replace("10.00", "99.00")));
            }
            finally
            {
                store.Open(OpenFlags.ReadWrite);
                store.Remove(cert);
                store.Close();
            }
        }

        static bool Check(string xml)
        {
            var doc = new XmlDocument { PreserveWhitespace = true };
            doc.LoadXml(xml);
            var signed = new SignedXml(doc);
            signed.LoadXml((XmlElement)doc.GetElementsByTagName("Signature", SignedXml.XmlDsigNamespaceUrl)[0]);
            return signed.CheckSignature();
        }

        [Fact]
        public void SerializedObjectKeepsItsInvoice()
        {
            // The invoice is set the way CreateInvoice (Invoice core) sets it.
            typeof(XML).GetField("Invoice", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(x, new iXML.ZUGFeRD());
            var f = new BinaryFormatter();
            var ms = new MemoryStream();
            f.Serialize(ms, x);
            ms.Position = 0;
            var copy = (XML)f.Deserialize(ms);
            Func<XML, object> saved = o => { var i = new SerializationInfo(typeof(XML), new FormatterConverter()); o.GetObjectData(i, default); return i.GetString("Invoice"); };
            Assert.NotNull(saved(copy));
            Assert.Equal(saved(x), saved(copy));
        }

        [Fact]
        public void FilesAndStreams()
        {
            string p = Path.Combine(dir, "late.txt");
            Assert.False(x.WaitForFile(p, 200));
            var writer = System.Threading.Tasks.Task.Delay(300).ContinueWith(_ => File.WriteAllText(p, "abc"));
            Assert.True(x.WaitForFile(p, 5000));
            Stream s = x.GetFileAsMemoryStream(ref p);
            Assert.Equal(new byte[] { 97, 98, 99 }, x.GetStreamAsByteArray(ref s));
        }

        [Fact]
        public void StartupHooksTheHandlerAndNoLicenceKeyPasses()
        {
            x.DoStartupWork();
            Assert.True(Directory.Exists(x.TempFolder));
            x.MyHandler(this, new UnhandledExceptionEventArgs(new InvalidOperationException("boom"), false));
            Assert.Equal("boom", x.LastError);
            Assert.False(x.get_Licensed("ANY-KEY") || x.is_Licensed(""));
            x.Dispose();
        }
    }
}
