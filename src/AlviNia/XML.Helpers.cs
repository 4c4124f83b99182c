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
        public void MyHandler(object sender, UnhandledExceptionEventArgs args)
        {
            throw new NotImplementedException();
        }

        public bool WriteAllBytes(string path, Byte[] bytes)
        {
            throw new NotImplementedException();
        }

        public byte[] ReadAllBytes(string path)
        {
            throw new NotImplementedException();
        }

        public string GetElectronicAddressSchemeNameFromValue(string value)
        {
            throw new NotImplementedException();
        }

        public iXML.GlobalIDSchemas GlobalIDFromString(string s)
        {
            throw new NotImplementedException();
        }

        public string GlobalID2String(iXML.GlobalIDSchemas c)
        {
            throw new NotImplementedException();
        }

        public iXML.ElectronicAddressSchemes ElectronicAddressSchemeFromString(string s)
        {
            throw new NotImplementedException();
        }

        public string TaxExemptionReasonCodeStr(iXML.TaxExemptionReasonCodes WhichCode)
        {
            throw new NotImplementedException();
        }

        public string ElectronicAddressSchemeToString(iXML.ElectronicAddressSchemes eas)
        {
            throw new NotImplementedException();
        }

        public int info()
        {
            throw new NotImplementedException();
        }

        public string AssemblyVersion()
        {
            throw new NotImplementedException();
        }

        public void Check18Digits(ref string inputnumber)
        {
            throw new NotImplementedException();
        }

        public void DoStartupWork()
        {
            throw new NotImplementedException();
        }

        public bool get_Licensed(string LicenseKey = "")
        {
            throw new NotImplementedException();
        }

        public bool is_Licensed(string LicenseKey)
        {
            throw new NotImplementedException();
        }

        public void GetObjectData(SerializationInfo Info, StreamingContext Context)
        {
            throw new NotImplementedException();
        }

        public void EnableXmlSerializationCompileSwitch(int Level = (int)-1)
        {
            throw new NotImplementedException();
        }

        public string ReplaceUmlautsWithAscii(string input)
        {
            throw new NotImplementedException();
        }

        public string convertUBLdateToCII(string UBLDate)
        {
            throw new NotImplementedException();
        }

        public string convertFormsdateToCII(string FormDate)
        {
            throw new NotImplementedException();
        }

        public byte[] SignXML(string XMLPath,
            string CertHash,
            [Optional, DefaultParameterValue(null)] ref XmlElement XMLData,
            string Licensekey = "")
        {
            throw new NotImplementedException();
        }

        public bool Sign_XML(string XMLInputPath, string XMLOutPutPath, string CertHash, bool DoOverWrite = false, string LicenseKey = "")
        {
            throw new NotImplementedException();
        }

        public string get_DateFormat(string DateSTR, string DateFormatSTR = "102")
        {
            throw new NotImplementedException();
        }

        public iXML.DocumentDate get_MakeDocumentDate(string DateStr)
        {
            throw new NotImplementedException();
        }

        public string get_PaymentMeansCode(iXML.Payment_Means PaymentMeansType)
        {
            throw new NotImplementedException();
        }

        public string get_VatCategoryCode(iXML.VAT_Category VatType)
        {
            throw new NotImplementedException();
        }

        public iXML.VAT_Category GetVatTypeByCategoryCode(string code)
        {
            throw new NotImplementedException();
        }

        public MemoryStream GetFileAsMemoryStream(ref string FileName)
        {
            throw new NotImplementedException();
        }

        public byte[] GetStreamAsByteArray(ref Stream InputStream)
        {
            throw new NotImplementedException();
        }

        public string TempFolder { get { throw new NotImplementedException(); } }

        public bool WaitForFile(string filePath, int waitTimeInMilliseconds)
        {
            throw new NotImplementedException();
        }

        public bool ValidateXmlAgainstXsd(string xmlPath, string xsdPath, string schemaNamespace = null)
        {
            throw new NotImplementedException();
        }

        public List<string> GetXSDValidationErrors()
        {
            throw new NotImplementedException();
        }

        public void Dispose()
        {
            throw new NotImplementedException();
        }
    }
}
