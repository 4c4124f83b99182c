// Stand-in for the maker's PDF library SelravioPDF.NET: the static signing call.
using System;
using System.Security.Cryptography.X509Certificates;

namespace SelravioPDF.NET
{
    public partial class PDF
    {
        /// <summary>
        /// Signs InputPDF with a certificate from the user's store (by serial number) and writes
        /// OutputPDF. Returns False with the reason in LastErrorSTR.
        /// </summary>
        public static bool Sign_PDF(string InputPDFPath, string Licensekey, string CertificateSerialNumber, int SignatureHashtype, string SignReason, string SignContact, string SignLocation, string OutputPDFPath, string SignatureImagePath, double SignatureLeft, double SignatureTop, double SignatureWidth, double SignatureHeight, int SignPage, string InputPDFPassword, bool DoOverWrite, string TSAURL, int signatureLength, bool SizeIsPercent, bool ForceSettingsGUI, bool StopIfCertNotFound, ref string LastErrorSTR, bool DoCAdES, bool IncludeCRL, string PIN, ref string CertificateEmailAddress, ref X509Certificate2 Usedx509)
        {
            throw new NotImplementedException();
        }
    }
}
