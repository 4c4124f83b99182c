// Stand-in for the maker's PDF library SelravioPDF.NET: the static signing call. PDFsharp writes
// the signature field, BouncyCastle the CMS signature and its RFC 3161 time stamp.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Threading.Tasks;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Ess;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Asn1.X509;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Operators;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.Tsp;
using Org.BouncyCastle.X509;
using Org.BouncyCastle.X509.Extension;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Annotations;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;
using Attribute = Org.BouncyCastle.Asn1.Cms.Attribute;
using AttributeTable = Org.BouncyCastle.Asn1.Cms.AttributeTable;
using X509Certificate = Org.BouncyCastle.X509.X509Certificate;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CodeB")]

namespace SelravioPDF.NET;

public partial class PDF
{
    /// <summary>
    /// Signs InputPDF with a certificate from the user's store (by serial number) and writes
    /// OutputPDF (InputPDF itself when empty). Returns False with the reason in LastErrorSTR.
    /// SignatureHashtype: 1 SHA-1, 2 SHA-256, 3 SHA-384, 4 SHA-512. The place of a visible
    /// signature counts from the page's top left, in points or in percent of the page.
    /// IncludeCRL embeds the CRLs of the certificate's distribution points. ForceSettingsGUI and
    /// PIN find nothing to act on here: Mono has no certificate picker, and its store's keys no PIN.
    /// </summary>
    public static bool Sign_PDF(string InputPDFPath, string Licensekey, string CertificateSerialNumber, int SignatureHashtype, string SignReason, string SignContact, string SignLocation, string OutputPDFPath, string SignatureImagePath, double SignatureLeft, double SignatureTop, double SignatureWidth, double SignatureHeight, int SignPage, string InputPDFPassword, bool DoOverWrite, string TSAURL, int signatureLength, bool SizeIsPercent, bool ForceSettingsGUI, bool StopIfCertNotFound, ref string LastErrorSTR, bool DoCAdES, bool IncludeCRL, string PIN, ref string CertificateEmailAddress, ref X509Certificate2 Usedx509)
    {
        LastErrorSTR = "";
        try
        {
            if (string.IsNullOrEmpty(OutputPDFPath)) OutputPDFPath = InputPDFPath;
            if (!DoOverWrite && File.Exists(OutputPDFPath)) throw new IOException("The output file exists already: " + OutputPDFPath);
            Usedx509 = FindCertificate(CertificateSerialNumber, StopIfCertNotFound);
            CertificateEmailAddress = Usedx509.GetNameInfo(X509NameType.EmailName, false);
            PdfDocument doc = PdfReader.Open(new MemoryStream(File.ReadAllBytes(InputPDFPath)), InputPDFPassword, PdfDocumentOpenMode.Modify);
            PdfPage page = doc.Pages[SignPage - 1];
            double fx = SizeIsPercent ? page.Width.Point / 100 : 1, fy = SizeIsPercent ? page.Height.Point / 100 : 1;
            if (SignatureImagePath != "" && SignatureWidth * SignatureHeight <= 0)
            {
                XImage img = XImage.FromFile(SignatureImagePath);
                SignatureWidth = img.PointWidth / fx;
                SignatureHeight = img.PointHeight / fy;
            }
            // PDFsharp counts from the bottom; an empty rectangle is an invisible signature.
            bool visible = SignatureWidth > 0 && SignatureHeight > 0;
            var signer = new Signer { Doc = doc, Cert = DotNetUtilities.FromX509Certificate(Usedx509), Key = DotNetUtilities.GetKeyPair(Usedx509.PrivateKey).Private, Image = SignatureImagePath, Contact = SignContact, CAdES = DoCAdES, IncludeCRL = IncludeCRL, Tsa = TSAURL, Size = signatureLength,
                Digest = new[] { "SHA-1", "SHA-256", "SHA-384", "SHA-512" }[SignatureHashtype >= 1 && SignatureHashtype <= 4 ? SignatureHashtype - 1 : 1] };
            DigitalSignatureHandler.ForDocument(doc, signer, new DigitalSignatureOptions
            {
                Reason = SignReason, Location = SignLocation, PageIndex = SignPage - 1, AppearanceHandler = visible ? signer : null,
                Rectangle = visible ? new XRect(SignatureLeft * fx, page.Height.Point - (SignatureTop + SignatureHeight) * fy, SignatureWidth * fx, SignatureHeight * fy) : new XRect(),
            });
            var output = new MemoryStream();
            doc.Save(output);
            File.WriteAllBytes(OutputPDFPath, output.ToArray());
            return true;
        }
        catch (Exception ex)
        {
            LastErrorSTR = ex.Message;
            return false;
        }
    }

    /// <summary>The one with the serial, else (unless stopIfNotFound) the first valid one.</summary>
    static X509Certificate2 FindCertificate(string serial, bool stopIfNotFound)
    {
        var store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
        store.Open(OpenFlags.ReadOnly);
        var withKey = store.Certificates.Cast<X509Certificate2>().Where(c => c.HasPrivateKey).ToArray();
        store.Close();
        // A serial is a number: a leading zero (DER's sign byte) may be shown or not.
        serial = serial.Replace(" ", "");
        var found = withKey.FirstOrDefault(c => c.SerialNumber.TrimStart('0').Equals(serial.TrimStart('0'), StringComparison.OrdinalIgnoreCase));
        if (found == null && serial != "" && stopIfNotFound) throw new CryptographicException("No certificate with the serial number " + serial + " and a private key.");
        return found ?? withKey.FirstOrDefault(c => c.NotBefore <= DateTime.Now && DateTime.Now <= c.NotAfter) ?? throw new CryptographicException("No valid certificate with a private key.");
    }

    /// <summary>
    /// The CMS signature and the signature's image for PDFsharp; CAdES with signing-certificate-v2
    /// and no signing time; with a TSA URL an RFC 3161 signature time stamp. The CodeB stand-in
    /// seals with it too.
    /// </summary>
    internal class Signer : IDigitalSigner, IAnnotationAppearanceHandler
    {
        internal PdfDocument Doc;
        internal X509Certificate Cert;
        internal AsymmetricKeyParameter Key;
        internal string Digest = "SHA-256", Tsa = "", Image = "", Contact = "";
        internal bool CAdES, IncludeCRL;
        internal int Size;

        public string CertificateName { get { Complete(); return Cert.SubjectDN.GetValueList(X509Name.CN).FirstOrDefault(); } }

        public Task<int> GetSignatureSizeAsync() => Task.FromResult(Size);

        public void DrawAppearance(XGraphics gfx, XRect rect)
        {
            Complete();
            if (Image != "") gfx.DrawImage(XImage.FromFile(Image), 0, 0, rect.Width, rect.Height);
        }

        // PDFsharp writes no /ContactInfo and no other sub-filter. It asks for the appearance (or
        // the signer's name) right after making the signature dictionary.
        void Complete()
        {
            var sig = Doc.Internals.GetAllObjects().OfType<PdfSignature2>().Last();
            if (Contact != "") sig.Elements["/ContactInfo"] = new PdfString(Contact);
            if (CAdES) sig.Elements["/SubFilter"] = new PdfName("/ETSI.CAdES.detached");
        }

        public Task<byte[]> GetSignatureAsync(Stream stream)
        {
            // Under Mono the stream of the signed ranges can't seek and starts at its end.
            stream.Position = 0;
            byte[] data = new BinaryReader(stream).ReadBytes((int)stream.Length);
            var builder = new SignerInfoGeneratorBuilder();
            if (CAdES)
                builder.WithSignedAttributeGenerator(new PadesAttributes(new AttributeTable(new Asn1EncodableVector(new Attribute(PkcsObjectIdentifiers.IdAASigningCertificateV2,
                    new DerSet(new SigningCertificateV2(new EssCertIDv2(DigestUtilities.CalculateDigest("SHA-256", Cert.GetEncoded())))))))));
            var gen = new CmsSignedDataGenerator();
            gen.AddSignerInfoGenerator(builder.Build(new Asn1SignatureFactory(Digest.Replace("-", "") + "WithRSA", Key), Cert));
            gen.AddCertificate(Cert);
            if (IncludeCRL)
                foreach (string url in CrlUrls()) gen.AddCrl(new X509CrlParser().ReadCrl(new WebClient().DownloadData(url)));
            CmsSignedData signed = gen.Generate(new CmsProcessableByteArray(data), false);
            return Task.FromResult((Tsa == "" ? signed : TimeStamp(signed)).GetEncoded("DER"));
        }

        /// <summary>The addresses of the certificate's CRL distribution points.</summary>
        IEnumerable<string> CrlUrls()
        {
            Asn1OctetString ext = Cert.GetExtensionValue(X509Extensions.CrlDistributionPoints);
            if (ext == null) yield break;
            foreach (DistributionPoint point in CrlDistPoint.GetInstance(X509ExtensionUtilities.FromExtensionValue(ext)).GetDistributionPoints())
                if (point.DistributionPointName?.Name is GeneralNames names)
                    foreach (GeneralName name in names.GetNames())
                        if (name.TagNo == GeneralName.UniformResourceIdentifier) yield return name.Name.ToString();
        }

        /// <summary>Asks the time-stamp authority to stamp the signature value.</summary>
        CmsSignedData TimeStamp(CmsSignedData signed)
        {
            SignerInformation si = signed.GetSignerInfos().GetSigners().First();
            var request = new TimeStampRequestGenerator();
            request.SetCertReq(true);
            TimeStampRequest tsq = request.Generate(TspAlgorithms.Sha256, DigestUtilities.CalculateDigest("SHA-256", si.GetSignature()));
            var web = new WebClient();
            web.Headers[HttpRequestHeader.ContentType] = "application/timestamp-query";
            var tsr = new TimeStampResponse(web.UploadData(Tsa, tsq.GetEncoded()));
            tsr.Validate(tsq);
            TimeStampToken token = tsr.TimeStampToken ?? throw new CryptographicException("The time-stamp authority refused: " + tsr.GetStatusString());
            si = SignerInformation.ReplaceUnsignedAttributes(si, new AttributeTable(new Asn1EncodableVector(new Attribute(PkcsObjectIdentifiers.IdAASignatureTimeStampToken, new DerSet(token.ToCmsSignedData().ContentInfo)))));
            return CmsSignedData.ReplaceSigners(signed, new SignerInformationStore(si));
        }
    }

    /// <summary>The standard signed attributes without the signing time, which PAdES leaves out.</summary>
    class PadesAttributes(AttributeTable attrs) : DefaultSignedAttributeTableGenerator(attrs)
    {
        protected override IDictionary<DerObjectIdentifier, object> CreateStandardAttributeTable(IDictionary<CmsAttributeTableParameter, object> parameters)
        {
            var table = base.CreateStandardAttributeTable(parameters);
            table.Remove(CmsAttributes.SigningTime);
            return table;
        }
    }
}
