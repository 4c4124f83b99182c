// Stand-in for the maker's PDF library SelravioPDF.NET: the static signing call. PDFsharp writes
// the signature field, BouncyCastle the CMS signature and its RFC 3161 time stamp.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Threading.Tasks;
using Org.BouncyCastle.Asn1;
using Org.BouncyCastle.Asn1.Cms;
using Org.BouncyCastle.Asn1.Pkcs;
using Org.BouncyCastle.Cms;
using Org.BouncyCastle.Security;
using Org.BouncyCastle.Tsp;
using Org.BouncyCastle.Utilities.Collections;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Annotations;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;

namespace SelravioPDF.NET;

public partial class PDF
{
    /// <summary>
    /// Signs InputPDF with a certificate from the user's store (by serial number) and writes
    /// OutputPDF (InputPDF itself when empty). Returns False with the reason in LastErrorSTR.
    /// SignatureHashtype: 1 SHA-1, 2 SHA-256, 3 SHA-384, 4 SHA-512. The place of a visible
    /// signature counts from the page's top left, in points or in percent of the page.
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
            var signer = new Signer { Doc = doc, Cert = Usedx509, Image = SignatureImagePath, Contact = SignContact, CAdES = DoCAdES, Tsa = TSAURL, Size = signatureLength,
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
        serial = serial.Replace(" ", "");
        var found = withKey.FirstOrDefault(c => c.SerialNumber.Equals(serial, StringComparison.OrdinalIgnoreCase));
        if (found == null && serial != "" && stopIfNotFound) throw new CryptographicException("No certificate with the serial number " + serial + " and a private key.");
        return found ?? withKey.FirstOrDefault(c => c.NotBefore <= DateTime.Now && DateTime.Now <= c.NotAfter) ?? throw new CryptographicException("No valid certificate with a private key.");
    }

    /// <summary>The CMS signature and the signature's image for PDFsharp.</summary>
    class Signer : IDigitalSigner, IAnnotationAppearanceHandler
    {
        internal PdfDocument Doc;
        internal X509Certificate2 Cert;
        internal string Digest, Tsa, Image, Contact;
        internal bool CAdES;
        internal int Size;

        public string CertificateName { get { Complete(); return Cert.GetNameInfo(X509NameType.SimpleName, false); } }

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
            sig.Elements["/ContactInfo"] = new PdfString(Contact);
            if (CAdES) sig.Elements["/SubFilter"] = new PdfName("/ETSI.CAdES.detached");
        }

        public Task<byte[]> GetSignatureAsync(Stream stream)
        {
            var cert = DotNetUtilities.FromX509Certificate(Cert);
            var gen = new CmsSignedDataGenerator();
            gen.AddSigner(DotNetUtilities.GetKeyPair(Cert.PrivateKey).Private, cert, DigestUtilities.GetObjectIdentifier(Digest).Id);
            gen.AddCertificates(CollectionUtilities.CreateStore(new[] { cert }));
            stream.Position = 0;
            CmsSignedData data = gen.Generate(new CmsProcessableInputStream(stream), false);
            if (Tsa == "") return Task.FromResult(data.GetEncoded());
            SignerInformation si = data.GetSignerInfos().GetSigners().First();
            var request = new TimeStampRequestGenerator();
            request.SetCertReq(true);
            TimeStampRequest tsq = request.Generate(TspAlgorithms.Sha256, DigestUtilities.CalculateDigest("SHA-256", si.GetSignature()));
            var web = new WebClient();
            web.Headers[HttpRequestHeader.ContentType] = "application/timestamp-query";
            var tsr = new TimeStampResponse(web.UploadData(Tsa, tsq.GetEncoded()));
            tsr.Validate(tsq);
            var token = (tsr.TimeStampToken ?? throw new CryptographicException("The time-stamp authority refused: " + tsr.GetStatusString())).GetEncoded();
            si = SignerInformation.ReplaceUnsignedAttributes(si, new AttributeTable(new Asn1EncodableVector()).Add(PkcsObjectIdentifiers.IdAASignatureTimeStampToken, Asn1Object.FromByteArray(token)));
            return Task.FromResult(CmsSignedData.ReplaceSigners(data, new SignerInformationStore(si)).GetEncoded());
        }
    }
}
