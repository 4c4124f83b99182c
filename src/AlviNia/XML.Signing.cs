using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Security.Cryptography.X509Certificates;
using System.Xml;

namespace AlviNia
{
    public partial class XML
    {
        public bool SignPDF(string InputPDFPath,
            string Licensekey,
            [Optional, DefaultParameterValue("")] string CertificateSerialNumber,
            [Optional, DefaultParameterValue(2)] int SignatureHashtype,
            [Optional, DefaultParameterValue("I have seen this document")] string SignReason,
            [Optional, DefaultParameterValue("")] string SignContact,
            [Optional, DefaultParameterValue("")] string SignLocation,
            [Optional, DefaultParameterValue("")] string OutputPDFPath,
            [Optional, DefaultParameterValue("")] string SignatureImagePath,
            [Optional, DefaultParameterValue((double)0.0d)] double SignatureLeft,
            [Optional, DefaultParameterValue((double)0.0)] double SignatureTop,
            [Optional, DefaultParameterValue((double)0.0)] double SignatureWidth,
            [Optional, DefaultParameterValue((double)0.0)] double SignatureHeight,
            [Optional, DefaultParameterValue((int)1)] int SignPage,
            [Optional, DefaultParameterValue("")] string InputPDFPassword,
            [Optional, DefaultParameterValue(true)] bool DoOverWrite,
            [Optional, DefaultParameterValue("")] string TSAURL,
            [Optional, DefaultParameterValue((int)30000)] int signatureLength,
            [Optional, DefaultParameterValue(false)] bool SizeIsPercent,
            [Optional, DefaultParameterValue(false)] bool ForceSettingsGUI,
            [Optional, DefaultParameterValue(false)] bool StopIfCertNotFound,
            [Optional, DefaultParameterValue("")] ref string LastErrorSTR,
            [Optional, DefaultParameterValue(false)] bool DoCAdES,
            [Optional, DefaultParameterValue(false)] bool IncludeCRL,
            [Optional, DefaultParameterValue("")] string PIN,
            [Optional, DefaultParameterValue("")] ref string CertificateEmailAddress,
            [Optional, DefaultParameterValue("")] string RenderText,
            [Optional, DefaultParameterValue(false)] bool RenderOnImage,
             [Optional, DefaultParameterValue(true)] bool StichOnTopOfEachOther,
             [Optional, DefaultParameterValue(null)] ref X509Certificate2 Usedx509)
        {
            throw new NotImplementedException();
        }
    }
}
