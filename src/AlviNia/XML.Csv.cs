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
        public bool SaveAsXeroCSV(string OutputCSV, bool DoOverwrite = false)
        {
            throw new NotImplementedException();
        }

        public string ReadTotalsCSV(string Seperator_Char = ",")
        {
            throw new NotImplementedException();
        }

        public string ReadTradeItemCSV(string Seperator_Char = ",")
        {
            throw new NotImplementedException();
        }

        public string ReadTradeAllowanceChargesCSV(string Seperator_Char = ",")
        {
            throw new NotImplementedException();
        }

        public bool CreateCSV([Optional, DefaultParameterValue("")] ref string SellerPath, [Optional, DefaultParameterValue("")] ref string BuyerPath, [Optional, DefaultParameterValue("")] ref string ItemsPath, [Optional, DefaultParameterValue("")] ref string TotalsPath, [Optional, DefaultParameterValue("")] ref string AllowancesPath, bool DoOverWriteFiles = false, string Seperator_Char = ",")
        {
            throw new NotImplementedException();
        }

        public bool ImportCSV([Optional, DefaultParameterValue("")] ref string SellerPath, [Optional, DefaultParameterValue("")] ref string BuyerPath, [Optional, DefaultParameterValue("")] ref string ItemsPath, [Optional, DefaultParameterValue("")] ref string TotalsPath, [Optional, DefaultParameterValue("")] ref string AllowancesPath, string SeperatorChar = ",", string ImportCharacterSet = "", string deliverto = "", string deliverfrom = "")
        {
            throw new NotImplementedException();
        }
    }
}
