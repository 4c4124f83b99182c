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
        public string ExtractXML(string InvoicePath)
        {
            throw new NotImplementedException();
        }

        public void AddFile2Attach(string FilePath)
        {
            throw new NotImplementedException();
        }

        public iXML.PDFAttachment[] get_PDFAttachments(string InputPDFPath,
            string OwnwerPass = "",
            string Licensekey = "")
        {
            throw new NotImplementedException();
        }

        public string get_PDFMetaData_STR(string InputPDF,
            string Licensekey = "")
        {
            throw new NotImplementedException();
        }

        public bool PDFAMetaProperties(string InputPDF, ref string ZUGFeRD_Version, ref string ZUGFeRD_Level, ref string ZUGFeRD_FileName,
            [Optional, DefaultParameterValue("")] string Licensekey, [Optional, DefaultParameterValue("")] ref string ZUGFeRD_DocumentType, [Optional, DefaultParameterValue("")] ref string XMLMetaDataSTR)
        {
            throw new NotImplementedException();
        }

        public XmlDocument get_PDFMetaData_XML(string InputPDF, string Licensekey = "")
        {
            throw new NotImplementedException();
        }

        public SelravioPDF.NET.PDF.File_Attachment[] FileAttachments(string InputPDF,
            string OwnwerPass = "",
            bool ForceLiveCycleMode = false,
            string Licensekey = "")
        {
            throw new NotImplementedException();
        }

        public bool ExportZUGFeRDXML2Disk(string InputPDFPath, string OutputXMLPath,
            string Licensekey = "",
            bool DoOverwrite = false)
        {
            throw new NotImplementedException();
        }

        public byte[] GetZUGFeRD_XMLfromPDF(string InputPDF,
            [Optional, DefaultParameterValue("")] string Licensekey,
            [Optional, DefaultParameterValue(0)] ref int DataLenght)
        {
            throw new NotImplementedException();
        }

        public bool ConvertPDF2PDFA(string InputPDF,
            string OutputPDF,
            string Licensekey,
            bool ConverDecimalDot2Comma = false)
        {
            throw new NotImplementedException();
        }

        public bool AddAttachments2PDF(string InputPDF, string[] AttachmentFileList, string OutPutPDF, bool DoOverWrite, string Licensekey)
        {
            throw new NotImplementedException();
        }

        public byte[] GetZUGFeRD_XMLfromPDFStream(Stream InputPDFStream, string Licensekey = "")
        {
            throw new NotImplementedException();
        }

        public Stream GetZUGFeRD_XMLStreamfromPDFStream(Stream InputPDFStream, string Licensekey = "")
        {
            throw new NotImplementedException();
        }

        public bool MergeXMLStreamIntoPDFStream(Stream XMLData, Stream PDFInputStream, ref Stream PDFOutputStream, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "")
        {
            throw new NotImplementedException();
        }

        public bool MergeXMLIntoTargetPDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "")
        {
            throw new NotImplementedException();
        }

        public bool MergeXMLIntoPDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "")
        {
            throw new NotImplementedException();
        }

        public bool MergeXMLIntoPDFWait4PDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, int waitTimeInMilliseconds = 0, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "")
        {
            throw new NotImplementedException();
        }

        public byte[] ChangePDF_hashFingerPrint(byte[] InputBytes,
            string PDFPassword = "",
            string Licensekey = "")
        {
            throw new NotImplementedException();
        }

        public bool LoadPDF2Mem(string PDFFilePath, string OwnwerPass = "", string LicenseKey = "")
        {
            throw new NotImplementedException();
        }

        public void CloseAll()
        {
            throw new NotImplementedException();
        }

        public int get_AttachmentCount(string InputPDF = "", string OwnwerPass = "", string LicenseKey = "")
        {
            throw new NotImplementedException();
        }

        public byte[] get_AttachmentBytes(int Index)
        {
            throw new NotImplementedException();
        }

        public string get_AttachmentName(int Index)
        {
            throw new NotImplementedException();
        }

        public bool SaveAttachment(string TargetPath, int Index, bool DoOverWrite = false)
        {
            throw new NotImplementedException();
        }
    }
}
