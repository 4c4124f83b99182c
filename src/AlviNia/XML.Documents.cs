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
        public bool Ascii2PDF(string AsciiText,
            string OutputFile = "",
            string Font_name = "",
            double Font_Size = (double)0.0,
            double Line_Distance = (double)0.0,
            string LetterHeadPath = "",
            bool LetterheadOnFirstPageOnly = false)
        {
            throw new NotImplementedException();
        }

        public bool PrintPDFDocument(string FileName, string LicenseKey,
            [Optional, DefaultParameterValue("")] ref string PrinterName,
            [Optional, DefaultParameterValue(true)] bool AutoRotate,
            [Optional, DefaultParameterValue(true)] bool AutoScaling,
            [Optional, DefaultParameterValue("")] ref string PrintTitle,
            string Password = "",
            int StartPage = (int)-1,
            int EndPage = (int)-1)
        {
            throw new NotImplementedException();
        }

        public bool CreateDocFromXML(string XMLPath,
            string OutputDocPath,
            [Optional, DefaultParameterValue("")] ref string DocxTemplatePath,
            string Licensekey = "",
            bool DoOverWrite = true,
            string AdditionalAttachment = "",
            bool ConverDecimalDot2Comma = false)
        {
            throw new NotImplementedException();
        }

        public bool ConvertDOCX2PDF(string Input_DOCX_Path,
            [Optional, DefaultParameterValue("")] ref string Output_PDF_Path,
            bool DoOverWrite = true,
            string Licensekey = "",
            bool ConverDecimalDot2Comma = false)
        {
            throw new NotImplementedException();
        }
    }
}
