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
            try
            {
                File.WriteAllBytes(path, bytes);
                return true;
            }
            catch (Exception ex)
            {
                LastError = ex.Message;
                return false;
            }
        }

        public byte[] ReadAllBytes(string path)
        {
            try
            {
                return File.ReadAllBytes(path);
            }
            catch (Exception ex)
            {
                LastError = ex.Message;
                return null;
            }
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

        /// <summary>The folder for files the caller leaves unnamed; made when missing.</summary>
        public string TempFolder
        {
            get
            {
                string dir = Path.Combine(Path.GetTempPath(), "AlviNia");
                Directory.CreateDirectory(dir);
                return dir;
            }
        }

        public bool WaitForFile(string filePath, int waitTimeInMilliseconds)
        {
            // Waits until the file exists and can be opened alone (the writer has closed it).
            DateTime until = DateTime.Now.AddMilliseconds(waitTimeInMilliseconds);
            while (true)
            {
                try
                {
                    if (File.Exists(filePath))
                        using (File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.None))
                            return true;
                }
                catch (IOException) { }
                if (DateTime.Now >= until)
                {
                    LastError = "File not available: " + filePath;
                    return false;
                }
                System.Threading.Thread.Sleep(100);
            }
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
