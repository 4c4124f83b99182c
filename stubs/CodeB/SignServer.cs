// Stand-in for the CodeB remote signing service on 127.0.0.1, speaking the exchange in the README.
// It seals with a test certificate made at start: PAdES B-B, or B-T with a time-stamp authority.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Ess;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Generators;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Math;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.Tsp;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;
using Attribute = Org.BouncyCastle.Asn1.Cms.Attribute;
using AttributeTable = Org.BouncyCastle.Asn1.Cms.AttributeTable;
using X509Certificate = Org.BouncyCastle.X509.X509Certificate;

namespace CodeB;

public static class SignServer
{
    static readonly string[] Levels = { "B-B", "B-T", "B-LT", "B-LTA" };
    const string Name = "CodeB stand-in test seal";
    static string user, password, tsa;
    static AsymmetricCipherKeyPair key;
    static X509Certificate cert;

    /// <summary>Makes the test certificate, listens on 127.0.0.1:port and returns.</summary>
    public static void Start(int port, string userName, string passWord, string tsaUrl)
    {
        user = userName; password = passWord; tsa = tsaUrl;
        var keys = new RsaKeyPairGenerator();
        keys.Init(new KeyGenerationParameters(new SecureRandom(), 2048));
        key = keys.GenerateKeyPair();
        var name = new X509Name("CN=" + Name);
        var gen = new Org.BouncyCastle.X509.X509V3CertificateGenerator();
        gen.SetSerialNumber(BigInteger.ValueOf(DateTime.UtcNow.Ticks));
        gen.SetIssuerDN(name); gen.SetSubjectDN(name);
        gen.SetNotBefore(DateTime.UtcNow.AddDays(-1)); gen.SetNotAfter(DateTime.UtcNow.AddYears(1));
        gen.SetPublicKey(key.Public);
        cert = gen.Generate(new Asn1SignatureFactory("SHA256WithRSA", key.Private));
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        listener.Start();
        Task.Run(() => { while (true) { var c = listener.GetContext(); Task.Run(() => Serve(c)); } });
    }

    static void Serve(HttpListenerContext c)
    {
        var rs = c.Response;
        byte[] body;
        try
        {
            var pdf = new MemoryStream();
            c.Request.InputStream.CopyTo(pdf);
            string Get(string n) => Uri.UnescapeDataString(c.Request.Headers["X-CodeB-" + n] ?? "");
            int asked = Rank(Get("Level")), min = Rank(Get("MinLevel")), reach = tsa == "" ? 1 : 2;
            string why = tsa == "" ? "no time-stamp authority here, which B-T and above need"
                : "no validation data (revocation information, archive time stamp) added here, which B-LT and B-LTA need";
            int got = Math.Min(asked, reach);
            if (c.Request.Headers["Authorization"] != "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(user + ":" + password)))
                body = Refuse(rs, 401, "Login refused: wrong user name or password.");
            else if (asked == 0)
                body = Refuse(rs, 400, "Unknown level " + Get("Level"));
            else if (got < min)
                body = Refuse(rs, 422, "The minimum level " + Levels[min - 1] + " can't be reached: " + why + ".");
            else
            {
                body = Seal(pdf.ToArray(), got > 1, Get("Reason"), Get("Location"), Get("Contact"));
                rs.ContentType = "application/pdf";
                rs.Headers["X-CodeB-Level"] = Levels[got - 1];
                if (got < asked)
                    rs.Headers["X-CodeB-Note"] = Uri.EscapeDataString(Levels[asked - 1] + " was asked, " + Levels[got - 1] + " reached: " + why + ".");
            }
        }
        catch (Exception e)
        {
            body = Refuse(rs, 500, "Sealing failed: " + e.Message);
        }
        rs.ContentLength64 = body.Length;
        rs.OutputStream.Write(body, 0, body.Length);
        rs.Close();
    }

    static int Rank(string level) => Array.IndexOf(Levels, level.Trim().ToUpperInvariant().Replace("PADES-", "")) + 1;

    static byte[] Refuse(HttpListenerResponse rs, int status, string reason)
    {
        rs.StatusCode = status;
        rs.ContentType = "text/plain; charset=utf-8";
        return Encoding.UTF8.GetBytes(reason);
    }

    static byte[] Seal(byte[] pdf, bool stamp, string reason, string location, string contact)
    {
        using var doc = PdfReader.Open(new MemoryStream(pdf), PdfDocumentOpenMode.Modify);
        var output = new MemoryStream();
        DigitalSignatureHandler.ForDocument(doc, new Signer { Output = output, Stamp = stamp },
            new DigitalSignatureOptions { Reason = reason, Location = location, ContactInfo = contact });
        doc.Save(output, false);
        return output.ToArray();
    }

    /// <summary>CAdES: signing-certificate-v2, no signing-time; for B-T a signature time stamp.</summary>
    class Signer : IDigitalSigner
    {
        public MemoryStream Output;
        public bool Stamp;
        public string CertificateName => Name;
        public Task<int> GetSignatureSizeAsync() => Task.FromResult(16000);

        public Task<byte[]> GetSignatureAsync(Stream stream)
        {
            // PDFsharp writes /adbe.pkcs7.detached, PAdES wants this name of the same length.
            int at = Encoding.GetEncoding(28591).GetString(Output.GetBuffer(), 0, (int)Output.Length).IndexOf("/adbe.pkcs7.detached", StringComparison.Ordinal);
            if (at >= 0) Encoding.ASCII.GetBytes("/ETSI.CAdES.detached").CopyTo(Output.GetBuffer(), at);
            stream.Position = 0;
            var data = new BinaryReader(stream).ReadBytes((int)stream.Length);
            var essCert = new SigningCertificateV2(new EssCertIDv2(DigestUtilities.CalculateDigest("SHA-256", cert.GetEncoded())));
            var attrs = new AttributeTable(new Asn1EncodableVector(
                new Attribute(PkcsObjectIdentifiers.IdAASigningCertificateV2, new DerSet(essCert))));
            var gen = new CmsSignedDataGenerator();
            gen.AddSignerInfoGenerator(new SignerInfoGeneratorBuilder().WithSignedAttributeGenerator(new PadesAttributes(attrs))
                .Build(new Asn1SignatureFactory("SHA256WithRSA", key.Private), cert));
            gen.AddCertificate(cert);
            var signed = gen.Generate(new CmsProcessableByteArray(data), false);
            return Task.FromResult((Stamp ? TimeStamp(signed) : signed).GetEncoded("DER"));
        }
    }

    class PadesAttributes(AttributeTable attrs) : DefaultSignedAttributeTableGenerator(attrs)
    {
        protected override IDictionary<DerObjectIdentifier, object> CreateStandardAttributeTable(IDictionary<CmsAttributeTableParameter, object> parameters)
        {
            var table = base.CreateStandardAttributeTable(parameters);
            table.Remove(CmsAttributes.SigningTime);
            return table;
        }
    }

    /// <summary>Asks the time-stamp authority to stamp the signature value (RFC 3161).</summary>
    static CmsSignedData TimeStamp(CmsSignedData signed)
    {
        var signer = signed.GetSignerInfos().GetSigners().First();
        var reqGen = new TimeStampRequestGenerator();
        reqGen.SetCertReq(true);
        var request = reqGen.Generate(TspAlgorithms.Sha256, DigestUtilities.CalculateDigest("SHA-256", signer.GetSignature()), BigInteger.ValueOf(DateTime.UtcNow.Ticks));
        var web = new WebClient();
        web.Headers[HttpRequestHeader.ContentType] = "application/timestamp-query";
        var response = new TimeStampResponse(web.UploadData(tsa, request.GetEncoded()));
        response.Validate(request);
        var token = response.TimeStampToken ?? throw new Exception("the time-stamp authority refused: " + response.GetStatusString());
        var attr = new Attribute(PkcsObjectIdentifiers.IdAASignatureTimeStampToken, new DerSet(token.ToCmsSignedData().ContentInfo));
        signer = SignerInformation.ReplaceUnsignedAttributes(signer, new AttributeTable(new Asn1EncodableVector(attr)));
        return CmsSignedData.ReplaceSigners(signed, new SignerInformationStore(signer));
    }
}
