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
        public string get_OrderNumber(bool Buyer)
        {
            throw new NotImplementedException();
        }

        public void AddDeliveryNote(string DocumentID, string DocumentDate, string DocumentDateFormat, string LineID = "")
        {
            throw new NotImplementedException();
        }

        public void AddContractReferencedDocument(string IssuerAssignedID, string DocumentDate = "", string DocumentDateFormat = "")
        {
            throw new NotImplementedException();
        }

        public void GetContractReferencedDocument(ref string IssuerAssignedID, [Optional, DefaultParameterValue("")] ref string DocumentDate, [Optional, DefaultParameterValue("")] ref string DocumentDateFormat)
        {
            throw new NotImplementedException();
        }

        public void GetSpecifiedProcuringProject(ref string ProjectID, [Optional, DefaultParameterValue("")] ref string ProjectName)
        {
            throw new NotImplementedException();
        }

        public void AddSpecifiedProcuringProject(string ProjectID, string ProjectName = "")
        {
            throw new NotImplementedException();
        }

        public void AddSellerAssignedID(string SellerAssignedID, string DocumentDate = "", string DocumentDateFormat = "")
        {
            throw new NotImplementedException();
        }

        public void AddBuyerAssignedID(string BuyerAssignedID, string DocumentDate = "", string DocumentDateFormat = "")
        {
            throw new NotImplementedException();
        }

        public void AddBuyerOrderReferencedDocument(string IssuerAssignedID, string DocumentDate, string DocumentDateFormat, string DocumentID = "", string LineID = "")
        {
            throw new NotImplementedException();
        }

        public int InvoiceReferencedDocuments()
        {
            throw new NotImplementedException();
        }

        public void GetInvoiceReferencedDocument(int Index, ref string InvoiceReferencedDocument,
            ref string InvoiceReferencedDocumentDate,
           [Optional, DefaultParameterValue("")] ref string InvoiceReferencedDocumentDateFormat,
            [Optional, DefaultParameterValue("")] ref string TypeCode)
        {
            throw new NotImplementedException();
        }

        public int AdditionalReferencedFileCount()
        {
            throw new NotImplementedException();
        }

        public byte[] GetAdditionalReferencedFile(int Index, ref string ID, ref string FileName, ref string MimeType,
			   ref string IssuerAssignedID,
			   [Optional, DefaultParameterValue("")] ref string LineID,
			   [Optional, DefaultParameterValue("")] ref string TypeCode,
			   [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode,
			   [Optional, DefaultParameterValue("")] ref string Document_Date,
			   [Optional, DefaultParameterValue("")] ref string Name)
        {
            throw new NotImplementedException();
        }

        public byte[] GetLineItemReferencedDocument(int LineIndex, ref string URIID,
              ref string FileName,
              ref string MimeType,
              ref string IssuerAssignedID,
              [Optional, DefaultParameterValue("")] ref string LineID,
              [Optional, DefaultParameterValue("")] ref string TypeCode,
              [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode,
              [Optional, DefaultParameterValue("")] ref string Document_Date)
        {
            throw new NotImplementedException();
        }

        public bool Add_ReferencedFileVBA(int ReferencedFileType,
            int PositionNO,
            string FilePath,
            string IssuerAssignedID,
            string URIID,
            string LineID,
            string TypeCode,
            string Name,
            string ReferenceTypeCode,
            string IssueDateTime,
            string Document_DateFormat,
            string MimeType)
        {
            throw new NotImplementedException();
        }

        public bool Add_ReferencedFile(iXML.WhichReferencedFile ReferencedFileType,
          long PositionNO,
          string FilePath,
          string IssuerAssignedID,
          string URIID,
          string LineID,
          string TypeCode,
          string Name = "",
          string ReferenceTypeCode = "",
          string IssueDateTime = "",
          string Document_DateFormat = "",
          string MimeType = "")
        {
            throw new NotImplementedException();
        }

        public bool Add_AdditionalReferencedFile(string FilePath,
           string IssuerAssignedID,
           string URIID,
           string TypeCode = "916",
           string Name = "",
           string ReferenceTypeCode = "",
           string IssueDateTime = "",
           string Document_DateFormat = "",
           string MimeType = "")
        {
            throw new NotImplementedException();
        }

        public bool Add_ReferencedDocumentVBA(int Doctype,
            int PositionNo,
            string IssuerAssignedID,
            string ReferencedLineID,
            string IssueDateTime,
            string Document_DateFormat)
        {
            throw new NotImplementedException();
        }

        public void Read_ReferencedDocument(iXML.WhichReferencedDocument Doctype, long PositionNo,
            ref string IssuerAssignedID,
            ref string ReferencedLineID,
            [Optional, DefaultParameterValue("")] ref string IssueDateTime,
            [Optional, DefaultParameterValue("")] ref string Document_DateFormat)
        {
            throw new NotImplementedException();
        }

        public bool Add_ReferencedDocument(iXML.WhichReferencedDocument Doctype, long PositionNo,
            string IssuerAssignedID,
            string ReferencedLineID,
           string IssueDateTime = "",
            string Document_DateFormat = "")
        {
            throw new NotImplementedException();
        }

        public int AdditionalReferencedDocumentCount()
        {
            throw new NotImplementedException();
        }

        public void ReadAdditionalReferencedDocument(int Index, ref string IssuerAssignedID, ref string URIID,
          [Optional, DefaultParameterValue("")] ref string TypeCode,
          [Optional, DefaultParameterValue("")] ref string Name,
          [Optional, DefaultParameterValue("")] ref string MimeCode,
          [Optional, DefaultParameterValue("")] ref string FileName,
          [Optional, DefaultParameterValue("")] ref string IssueDateTime,
          [Optional, DefaultParameterValue("")] ref string Document_DateFormat,
          [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode,
          [Optional, DefaultParameterValue("")] ref string MimeType)
        {
            throw new NotImplementedException();
        }

        public void Add_AdditionalReferencedDocument(
           string IssuerAssignedID,
           string URIID,
            string TypeCode = "916",
           string Name = "",
           string MimeCode = "",
           string FileName = "",
           string IssueDateTime = "",
           string Document_DateFormat = "",
           string ReferenceTypeCode = "",
           string MimeType = "")
        {
            throw new NotImplementedException();
        }

        public void AddInvoiceReferencedDocument(string IssuerAssignedID,
          string ReferenceTypeCode,
          string IssueDateTime = "",
          string Document_DateFormat = "102")
        {
            throw new NotImplementedException();
        }

        public void AddAdditionalReferencedDocument(
           string ID,
           string ReferenceTypeCode,
           string IssueDateTime = "",
           string Document_DateFormat = "",
           string LineID = "")
        {
            throw new NotImplementedException();
        }

        public string getDespatchAdviceReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime,
            [Optional, DefaultParameterValue("")] ref string Format)
        {
            throw new NotImplementedException();
        }

        public void SetDespatchAdviceReferencedDocument(string IssuerAssignedID,
           string FormattedIssueDateTime = "",
           string Format = "")
        {
            throw new NotImplementedException();
        }

        public string getReceivingAdviceReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime, [Optional, DefaultParameterValue("")] ref string Format)
        {
            throw new NotImplementedException();
        }

        public string getDeliveryNoteReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime, [Optional, DefaultParameterValue("")] ref string Format)
        {
            throw new NotImplementedException();
        }

        public void SetReceivingAdviceReferencedDocument(string IssuerAssignedID,
            string FormattedIssueDateTime = "",
            string Format = "")
        {
            throw new NotImplementedException();
        }
    }
}
