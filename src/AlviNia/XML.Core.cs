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
        public string get_URIUniversalCommunication([Optional, DefaultParameterValue(true)] bool UseSeller, [Optional, DefaultParameterValue("")] ref string schemeID)
        {
            throw new NotImplementedException();
        }

        public void set_URIUniversalCommunication(string URI, string schemeID, bool UseSeller = true)
        {
            throw new NotImplementedException();
        }

        public void remove_URIUniversalCommunication()
        {
            throw new NotImplementedException();
        }

        public void WriteBuyerContactPerson(string Person_Name, string Department = "", string email = "", string Telephone = "", string FAX = "")
        {
            throw new NotImplementedException();
        }

        public void WriteSellerContactPerson(string Person_Name, string Department = "", string email = "", string Telephone = "", string FAX = "")
        {
            throw new NotImplementedException();
        }

        public void GetShipToTradeParty(ref string CompanyName, ref string PostCode, ref string City, ref string Streetline1, [Optional, DefaultParameterValue("")] ref string Streetline2, [Optional, DefaultParameterValue("")] ref string CountryCode_2Letter_ISO, [Optional, DefaultParameterValue("")] ref string CustomerNo, [Optional, DefaultParameterValue("")] ref string VAT_No, [Optional, DefaultParameterValue("")] ref string Leitweg_ID, [Optional, DefaultParameterValue("")] ref string Streetline3, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDSchemeID)
        {
            throw new NotImplementedException();
        }

        public void GetShipFromTradeParty(ref string CompanyName, ref string PostCode, ref string City, ref string Streetline1, [Optional, DefaultParameterValue("")] ref string Streetline2, [Optional, DefaultParameterValue("")] ref string CountryCode_2Letter_ISO, [Optional, DefaultParameterValue("")] ref string CustomerNo, [Optional, DefaultParameterValue("")] ref string VAT_No, [Optional, DefaultParameterValue("")] ref string Leitweg_ID, [Optional, DefaultParameterValue("")] ref string Streetline3, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDSchemeID)
        {
            throw new NotImplementedException();
        }

        public void WriteShipToTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string LocationID = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "")
        {
            throw new NotImplementedException();
        }

        public void WriteShipFromTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "")
        {
            throw new NotImplementedException();
        }

        public void WriteInvoiceeTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "")
        {
            throw new NotImplementedException();
        }

        public void WriteBuyer(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "")
        {
            throw new NotImplementedException();
        }

        public void WriteSeller(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string VAT_No = "", string Streetline3 = "")
        {
            throw new NotImplementedException();
        }

        public string get_VATNumber(bool Buyer)
        {
            throw new NotImplementedException();
        }

        public string get_TAXNumber(bool Buyer)
        {
            throw new NotImplementedException();
        }

        public void setZUGFeRD_StructureOBJ(ref object ZugferdObj)
        {
            throw new NotImplementedException();
        }

        public void AddDocumentNote(string Content, string SubjectCode = "", string ContentCode = "")
        {
            throw new NotImplementedException();
        }

        public void ReadSellerLegalID(ref string LegalID, [Optional, DefaultParameterValue("")] ref string Schema)
        {
            throw new NotImplementedException();
        }

        public void ReadBuyerLegalID(ref string LegalID, [Optional, DefaultParameterValue("")] ref string Schema)
        {
            throw new NotImplementedException();
        }

        public string get_SellerLegalID(string Schema = "")
        {
            throw new NotImplementedException();
        }

        public void set_SellerLegalID([Optional, DefaultParameterValue("")] string Schema, string value)
        {
            throw new NotImplementedException();
        }

        public string get_BuyerLegalID(string Schema = "")
        {
            throw new NotImplementedException();
        }

        public void set_BuyerLegalID([Optional, DefaultParameterValue("")] string Schema, string value)
        {
            throw new NotImplementedException();
        }

        public string ShipToName { get { throw new NotImplementedException(); } set { throw new NotImplementedException(); } }

        public string ShipFromName { get { throw new NotImplementedException(); } set { throw new NotImplementedException(); } }

        public void AddBuyerGlobalID(string IDVal, string IDType)
        {
            throw new NotImplementedException();
        }

        public void AddSellerGlobalID(string IDVal, string IDType)
        {
            throw new NotImplementedException();
        }

        public void AddInvoiceeTradePartyTAX(string TAXNumber, string TAXType)
        {
            throw new NotImplementedException();
        }

        public void AddShipToTradePartyTAX(string TAXNumber, string TAXType)
        {
            throw new NotImplementedException();
        }

        public void AddShipFromTradePartyTAX(string TAXNumber, string TAXType)
        {
            throw new NotImplementedException();
        }

        public void AddBuyerTAX(string TAXNumber, string TAXType)
        {
            throw new NotImplementedException();
        }

        public void AddSellerTAX(string TAXNumber, string TAXType)
        {
            throw new NotImplementedException();
        }

        public iXML.DocumentNote get_Invoice_Document_Note(int Index)
        {
            throw new NotImplementedException();
        }

        public void set_Invoice_Document_Note(int Index, iXML.DocumentNote value)
        {
            throw new NotImplementedException();
        }

        public void getDocumentNote(int Index, ref string Content, [Optional, DefaultParameterValue("")] ref string ContentCode, [Optional, DefaultParameterValue("")] ref string SubjectCode)
        {
            throw new NotImplementedException();
        }

        public void GetPayeeTradeParty([Optional, DefaultParameterValue("")] ref string ID, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDScheme, [Optional, DefaultParameterValue("")] ref string CompanyName, [Optional, DefaultParameterValue("")] ref string RoleCode, [Optional, DefaultParameterValue("")] ref string VAT, [Optional, DefaultParameterValue("")] ref string PersonName, [Optional, DefaultParameterValue("")] ref string DepartmentName, [Optional, DefaultParameterValue("")] ref string PhoneNumber, [Optional, DefaultParameterValue("")] ref string FAXNumber, [Optional, DefaultParameterValue("")] ref string email, [Optional, DefaultParameterValue("")] ref string Street1, [Optional, DefaultParameterValue("")] ref string Street2, [Optional, DefaultParameterValue("")] ref string Street3, [Optional, DefaultParameterValue("")] ref string PostCode, [Optional, DefaultParameterValue("")] ref string City, [Optional, DefaultParameterValue("")] ref string Country, [Optional, DefaultParameterValue("")] ref string CountrySubDivisionName)
        {
            throw new NotImplementedException();
        }

        public void SetPayeeTradeParty(string ID, string GlobalID, string GlobalIDScheme, string CompanyName, string RoleCode, string VAT, string PersonName, string DepartmentName, string PhoneNumber, string FAXNumber, string email, string Street1, string Street2, string Street3, string PostCode, string City, string Country, string CountrySubDivisionName)
        {
            throw new NotImplementedException();
        }

        public void Create_Invoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "")
        {
            throw new NotImplementedException();
        }

        public object CreateInvoiceObject(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "")
        {
            throw new NotImplementedException();
        }

        public bool CreateNewInvoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "")
        {
            throw new NotImplementedException();
        }

        public iXML.ZUGFeRD CreateInvoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "")
        {
            throw new NotImplementedException();
        }

        public void Add_Invoice_Document_Note(string Content, string SubjectCode)
        {
            throw new NotImplementedException();
        }

        public void SetIncludedNote(string Content, string SubjectCode = "", string ContentCode = "")
        {
            throw new NotImplementedException();
        }

        public void UnloadEverything()
        {
            throw new NotImplementedException();
        }

        public bool Save_XMLDoc(string XMLPath, string LicenseKey)
        {
            throw new NotImplementedException();
        }

        public bool SaveXML(string XMLPath,
            [Optional, DefaultParameterValue("")] string LicenseKey,
            [Optional, DefaultParameterValue(iXML.ZUGFeRDVersion.xInvoice)] ref iXML.ZUGFeRDVersion ZUGFeRDInvoiceStandard)
        {
            throw new NotImplementedException();
        }

        public XmlDocument LoadXML(string XMLPath, string LicenseKey = "")
        {
            throw new NotImplementedException();
        }

        public iXML.ZUGFeRD get_ZUGFeRDStructure(string InputFile)
        {
            throw new NotImplementedException();
        }

        public bool FillZUGFeRD_Structure(string XMLPath, string Licensekey = "")
        {
            throw new NotImplementedException();
        }
    }
}
