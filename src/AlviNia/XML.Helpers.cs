/*
 * Gathers the helpers of XML that stand apart from the invoice lines: conversions between code
 * strings and the iXML enums, reshaping dates into CII forms, file reads and writes, XML signing
 * and XSD validation, and binary serialization of the whole object. Most public methods report
 * failure by setting LastError and returning an empty, null, false or Unknown value instead of
 * throwing. Attempt does this for the file helpers, and KnownCode does it for the enum-to-string
 * methods. GetObjectData and the protected constructor store the invoice as a byte array made by
 * InvoiceFormatter, whose FieldsSurrogate lets the invoice model types go without [Serializable].
 * DoStartupWork adds an unhandled-exception handler and Dispose removes the same one.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace AlviNia;

[Serializable]
public partial class XML
{
    /// <summary>
    /// A table indexed by the number of an iXML.VAT_Category. get_VatCategoryCode reads
    /// VatCodes[(int)VatType], and GetVatTypeByCategoryCode casts a found position back to the
    /// enum. For both to agree, each category's number must equal its code's position here: S at 0,
    /// Z at 1, AE at 3.
    /// </summary>
    static readonly string[] VatCodes = { "S", "Z", "E", "AE", "K", "G", "O", "L", "M" };

    /// <summary>What an electronic address looks like, by scheme; the first match wins.</summary>
    static readonly (string Pattern, iXML.ElectronicAddressSchemes Scheme)[] AddressPatterns =
    {
        (@"^[^@\s]+@[^@\s]+$", iXML.ElectronicAddressSchemes.EM),
        (@"^\d{2,12}(-[A-Za-z0-9]{1,30})?-\d{2}$", iXML.ElectronicAddressSchemes.LeitwegID_0204),
        (@"^DE\d{9}$", iXML.ElectronicAddressSchemes.DE_VAT_9930),
        (@"^ATU\d{8}$", iXML.ElectronicAddressSchemes.AT_VAT_9914),
        (@"^FR[0-9A-Z]{2}\d{9}$", iXML.ElectronicAddressSchemes.FR_VAT_9957),
        (@"^IT\d{11}$", iXML.ElectronicAddressSchemes.IT_VAT_9906),
        (@"^NL\d{9}B\d{2}$", iXML.ElectronicAddressSchemes.NL_VAT_9944),
        (@"^[A-Z]{2}\d{2}[A-Z0-9]{11,30}$", iXML.ElectronicAddressSchemes.IBAN_9918),
        (@"^\d{13}$", iXML.ElectronicAddressSchemes.GLN_0088),
        (@"^\d{9}$", iXML.ElectronicAddressSchemes.DUNS_0060)
    };

    /// <summary>Date forms a caller may hand in: CII, UBL and as typed in a form.</summary>
    static readonly string[] DateForms = { "yyyyMMdd", "yyyy-MM-dd", "dd.MM.yyyy", "d.M.yyyy", "dd.MM.yy", "d.M.yy", "dd/MM/yyyy", "d/M/yyyy" };

    /// <summary>
    /// Holds the messages of the last ValidateXmlAgainstXsd run. That method replaces the list on
    /// each run, GetXSDValidationErrors hands out a copy, and Dispose clears it.
    /// </summary>
    List<string> xsdErrors = new();

    /// <summary>Rebuilds an object that GetObjectData wrote, with its invoice.</summary>
    protected XML(SerializationInfo Info, StreamingContext Context)
    {
        Standard = (iXML.ZUGFeRDVersion)Info.GetInt32("Standard");
        LastError = Info.GetString("LastError");
        if (Info.GetValue("Invoice", typeof(byte[])) is byte[] invoice)
            Invoice = (iXML.ZUGFeRD)InvoiceFormatter.Deserialize(new MemoryStream(invoice));
    }

    /// <summary>
    /// A new formatter is built on each use, each with its own FieldsSurrogate as selector. Writing
    /// and reading must both use this setup, because the surrogate's numbered entries can only be
    /// read back by the surrogate.
    /// </summary>
    static BinaryFormatter InvoiceFormatter => new BinaryFormatter { SurrogateSelector = new FieldsSurrogate() };

    /// <summary>
    /// Serializes the invoice model's types field by field, since they carry no [Serializable]
    /// (and XmlSerializer refuses types nested in an interface).
    /// </summary>
    sealed class FieldsSurrogate : SurrogateSelector, ISerializationSurrogate
    {
        /// <summary>
        /// Collects the instance fields of every class in the chain: first the base's fields, then
        /// each class's own declared ones. The numbering used by GetObjectData and SetObjectData
        /// therefore matches for as long as the type's fields stay the same. The recursion ends at
        /// a type with no base, which adds nothing.
        /// </summary>
        static IEnumerable<FieldInfo> Fields(Type t) => t.BaseType == null ? Enumerable.Empty<FieldInfo>()
            : Fields(t.BaseType).Concat(t.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly));

        /// <summary>
        /// Takes over only the types of this assembly that lack [Serializable]. For every other
        /// type it returns null, so the formatter handles framework types such as strings and lists
        /// as usual. selector is set to this either way.
        /// </summary>
        public override ISerializationSurrogate GetSurrogate(Type type, StreamingContext context, out ISurrogateSelector selector)
        {
            selector = this;
            return type.Assembly == typeof(XML).Assembly && !type.IsSerializable ? this : null;
        }

        /// <summary>
        /// Writes each field under its position as the name ("0", "1", ...) with the declared field
        /// type. Nested model objects therefore pass through GetSurrogate again.
        /// </summary>
        public void GetObjectData(object obj, SerializationInfo info, StreamingContext context)
        {
            int i = 0;
            foreach (var f in Fields(obj.GetType()))
                info.AddValue((i++).ToString(), f.GetValue(obj), f.FieldType);
        }

        /// <summary>
        /// Fills the object the formatter created, using the same numbering, and returns that
        /// object. The fields' order and count must match the writing side.
        /// </summary>
        public object SetObjectData(object obj, SerializationInfo info, StreamingContext context, ISurrogateSelector selector)
        {
            int i = 0;
            foreach (var f in Fields(obj.GetType()))
                f.SetValue(obj, info.GetValue((i++).ToString(), f.FieldType));
            return obj;
        }
    }

    /// <summary>
    /// Keeps only the message of an unhandled exception in LastError. A thrown object that is not
    /// an Exception is turned into text instead.
    /// </summary>
    public void MyHandler(object sender, UnhandledExceptionEventArgs args) => LastError = (args.ExceptionObject as Exception)?.Message ?? Convert.ToString(args.ExceptionObject);

    /// <summary>
    /// Returns true when the write succeeds; on failure Attempt returns false and puts the
    /// exception's message in LastError.
    /// </summary>
    public bool WriteAllBytes(string path, Byte[] bytes) => Attempt(false, () =>
    {
        File.WriteAllBytes(path, bytes);
        return true;
    });

    public byte[] ReadAllBytes(string path) => Attempt(null, () => File.ReadAllBytes(path));

    public string GetElectronicAddressSchemeNameFromValue(string value)
    {
        // With whitespace removed, "DE 123 456 789" is tested as DE123456789 and gives the
        // DE_VAT_9930 scheme's code, which is the part after its last underscore. A null value is
        // tested as empty and ends with LastError set.
        string v = Regex.Replace(value ?? "", @"\s", "");
        foreach (var p in AddressPatterns)
            if (Regex.IsMatch(v, p.Pattern))
                return ElectronicAddressSchemeToString(p.Scheme);
        LastError = "No electronic address scheme fits: " + value;
        return "";
    }

    /// <summary>
    /// Enum.TryParse also accepts numbers, so the IsDefined test is needed: a digit string that
    /// parses to a number no member has must not pass.
    /// </summary>
    public iXML.GlobalIDSchemas GlobalIDFromString(string s)
    {
        // Takes the ICD code ("0088") or the name ("GLN").
        bool known = Enum.TryParse((s ?? "").Trim(), true, out iXML.GlobalIDSchemas r)
            && Enum.IsDefined(typeof(iXML.GlobalIDSchemas), r) && r != iXML.GlobalIDSchemas.Unknown;
        if (!known)
            LastError = "Unknown global ID scheme: " + s;
        return known ? r : iXML.GlobalIDSchemas.Unknown;
    }

    /// <summary>
    /// Pads the enum's number to four digits, so 88 gives "0088". Unknown or undefined values give
    /// "" and set LastError.
    /// </summary>
    public string GlobalID2String(iXML.GlobalIDSchemas c) => KnownCode(c, iXML.GlobalIDSchemas.Unknown) ? ((int)c).ToString("0000") : "";

    public iXML.ElectronicAddressSchemes ElectronicAddressSchemeFromString(string s)
    {
        // Compares the input with each scheme's code string rather than with its name, after
        // trimming and upper-casing, so " em " finds EM. Unknown is left out of the search.
        var eas = Enum.GetValues(typeof(iXML.ElectronicAddressSchemes)).Cast<iXML.ElectronicAddressSchemes>()
            .FirstOrDefault(e => e != iXML.ElectronicAddressSchemes.Unknown && ElectronicAddressSchemeToString(e) == (s ?? "").Trim().ToUpperInvariant());
        if (eas == iXML.ElectronicAddressSchemes.Unknown)
            LastError = "Unknown electronic address scheme: " + s;
        return eas;
    }

    // VATEX_EU_79_C is VATEX-EU-79-C.
    public string TaxExemptionReasonCodeStr(iXML.TaxExemptionReasonCodes WhichCode) => KnownCode(WhichCode, (iXML.TaxExemptionReasonCodes)(-1)) ? WhichCode.ToString().Replace('_', '-') : "";

    // The code is the part of the name after the last '_' (EM has no number).
    public string ElectronicAddressSchemeToString(iXML.ElectronicAddressSchemes eas) => KnownCode(eas, iXML.ElectronicAddressSchemes.Unknown) ? eas.ToString().Split('_').Last() : "";

    public int info()
    {
        // The library's version as one number: 1.2.3 is 10203.
        Version v = typeof(XML).Assembly.GetName().Version;
        // Minor and Build each get two decimal places, so the number stays unambiguous only while
        // both are below 100. The revision part is not used.
        return v.Major * 10000 + v.Minor * 100 + v.Build;
    }

    public string AssemblyVersion() => typeof(XML).Assembly.GetName().Version.ToString();

    public void Check18Digits(ref string inputnumber)
    {
        // An 18-digit number (such as an SSCC) gets its leading zeros; anything else stays as it is.
        string n = (inputnumber ?? "").Trim();
        // Only 1 to 18 digits pass, checked after trimming; "12345" becomes thirteen zeros
        // followed by 12345. Letters, or more than 18 digits, leave inputnumber exactly as it was
        // passed in.
        if (Regex.IsMatch(n, @"^\d{1,18}$"))
            inputnumber = n.PadLeft(18, '0');
        else
            LastError = "Not a number of up to 18 digits: " + inputnumber;
    }

    public void DoStartupWork()
    {
        // Removing the handler before adding it keeps it on the event only once, however often
        // this runs. Reading TempFolder creates the temp folder up front.
        AppDomain.CurrentDomain.UnhandledException -= MyHandler;
        AppDomain.CurrentDomain.UnhandledException += MyHandler;
        _ = TempFolder;
    }

    public bool get_Licensed(string LicenseKey = "") => is_Licensed(LicenseKey);

    public bool is_Licensed(string LicenseKey)
    {
        // The vendor's key scheme is not part of this code: no key passes.
        LastError = "Licence key not accepted.";
        return false;
    }

    public void GetObjectData(SerializationInfo Info, StreamingContext Context)
    {
        // Writes the entries the protected constructor reads back, under the same names. The
        // invoice is stored as InvoiceFormatter's bytes, or as null when there is none.
        Info.AddValue("Standard", (int)Standard);
        Info.AddValue("LastError", LastError);
        var invoice = new MemoryStream();
        if (Invoice != null)
            InvoiceFormatter.Serialize(invoice, Invoice);
        Info.AddValue("Invoice", Invoice == null ? null : invoice.ToArray());
    }

    public void EnableXmlSerializationCompileSwitch(int Level = -1)
    {
        // Sets the framework's switch "XmlSerialization.Compilation" as its line in a config file
        // would: any level but 0 keeps the serializer files XmlSerializer generates in the temp folder.
        var keep = typeof(XmlSerializer).Assembly.GetType("System.Xml.DiagnosticsSwitches")?
            .GetProperty("KeepTempFiles", BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic)?.GetValue(null) as BooleanSwitch;
        // The switch is found by reflection on a framework-internal type. When that type or
        // property is missing, only LastError is set.
        if (keep == null)
            LastError = "This runtime has no XmlSerialization.Compilation switch.";
        else
            keep.Enabled = Level != 0;
    }

    public string ReplaceUmlautsWithAscii(string input)
    {
        // Umlauts and ß are spelled out first, because decomposition would turn ä into a plain a.
        // FormD then splits every other accented letter into its base and a mark, and dropping the
        // NonSpacingMark characters keeps only the base: "Müller Café" gives "Mueller Cafe".
        string s = (input ?? "").Replace("ä", "ae").Replace("ö", "oe").Replace("ü", "ue")
            .Replace("Ä", "Ae").Replace("Ö", "Oe").Replace("Ü", "Ue").Replace("ß", "ss");
        // Other accented letters lose their accent (é to e).
        return new string(s.Normalize(NormalizationForm.FormD)
            .Where(c => CharUnicodeInfo.GetUnicodeCategory(c) != UnicodeCategory.NonSpacingMark).ToArray());
    }

    /// <summary>
    /// Accepts only the form yyyy-MM-dd and returns yyyyMMdd. Any other input gives "" and sets
    /// LastError.
    /// </summary>
    public string convertUBLdateToCII(string UBLDate) => CIIDate(UBLDate, "yyyy-MM-dd");

    /// <summary>
    /// Tries every form in DateForms. Two-digit years are placed in a century by the invariant
    /// culture's calendar rule.
    /// </summary>
    public string convertFormsdateToCII(string FormDate) => CIIDate(FormDate, DateForms);

    public byte[] SignXML(string XMLPath, string CertHash, [Optional, DefaultParameterValue(null)] ref XmlElement XMLData, string Licensekey = "")
    {
        // An enveloped XML signature (RSA-SHA256) over the whole file with the certificate of
        // that thumbprint from CurrentUser\My; XMLData gets the signature element.
        try
        {
            X509Certificate2 cert;
            using (var store = new X509Store(StoreName.My, StoreLocation.CurrentUser))
            {
                store.Open(OpenFlags.ReadOnly);
                // Whitespace is removed from the thumbprint before the search. Because validOnly
                // is false, the match is not limited to valid certificates, and the first match
                // that has a private key is used.
                cert = store.Certificates.Find(X509FindType.FindByThumbprint, Regex.Replace(CertHash ?? "", @"\s", ""), false)
                    .OfType<X509Certificate2>().FirstOrDefault(c => c.HasPrivateKey);
            }
            if (cert == null)
                throw new Exception("No certificate with a private key for hash " + CertHash + " in CurrentUser\\My.");
            // PreserveWhitespace keeps the text exactly as loaded, which the digest covers. The
            // empty Reference URI together with the enveloped transform signs the whole document
            // except the signature itself.
            var doc = new XmlDocument { PreserveWhitespace = true };
            doc.Load(XMLPath);
            var signed = new SignedXml(doc) { SigningKey = cert.GetRSAPrivateKey() };
            signed.SignedInfo.SignatureMethod = SignedXml.XmlDsigRSASHA256Url;
            var reference = new Reference("") { DigestMethod = SignedXml.XmlDsigSHA256Url };
            reference.AddTransform(new XmlDsigEnvelopedSignatureTransform());
            signed.AddReference(reference);
            signed.KeyInfo = new KeyInfo();
            signed.KeyInfo.AddClause(new KeyInfoX509Data(cert));
            signed.ComputeSignature();
            // The signature is appended as the last child of the root element. XMLData receives
            // that element as placed in this document.
            XMLData = (XmlElement)doc.DocumentElement.AppendChild(doc.ImportNode(signed.GetXml(), true));
            var ms = new MemoryStream();
            // The document is saved as UTF-8 without a byte order mark. Any exception along the
            // way ends in catch, which sets LastError and returns null.
            using (var writer = XmlWriter.Create(ms, new XmlWriterSettings { Encoding = new UTF8Encoding(false) }))
                doc.Save(writer);
            return ms.ToArray();
        }
        catch (Exception ex)
        {
            LastError = ex.Message;
            return null;
        }
    }

    public bool Sign_XML(string XMLInputPath, string XMLOutPutPath, string CertHash, bool DoOverWrite = false, string LicenseKey = "")
    {
        // An existing output file is replaced only with DoOverWrite. The bytes are written only
        // when SignXML returned some, and a failure in either step leaves its message in
        // LastError.
        if (File.Exists(XMLOutPutPath) && !DoOverWrite)
        {
            LastError = "The file exists already: " + XMLOutPutPath;
            return false;
        }
        XmlElement signature = null;
        return SignXML(XMLInputPath, CertHash, ref signature, LicenseKey) is byte[] bytes && WriteAllBytes(XMLOutPutPath, bytes);
    }

    public string get_DateFormat(string DateSTR, string DateFormatSTR = "102")
    {
        // The date in the UNTDID 2379 format CII takes: 102 CCYYMMDD, 610 CCYYMM, 616 CCYYWW.
        string d = CIIDate(DateSTR, DateForms);
        // An unreadable date returns "" at once. An empty or null format code counts as 102.
        if (d == "" || DateFormatSTR is "102" or "" or null)
            return d;
        // Code 610 keeps the year and month, which are the first six characters of yyyyMMdd.
        if (DateFormatSTR == "610")
            return d.Substring(0, 6);
        if (DateFormatSTR == "616")
        {
            // (DayOfWeek+6)%7 makes Monday 0 and Sunday 6, so a Sunday moves back three days to
            // that week's Thursday. The Thursday's year and ((DayOfYear-1)/7)+1 give the ISO week:
            // a Thursday on day 1 is week 01 and one on day 8 is week 02. A Sunday whose Thursday
            // falls in the year before is therefore counted in that year's last week.
            DateTime day = DateTime.ParseExact(d, "yyyyMMdd", CultureInfo.InvariantCulture);
            DateTime thursday = day.AddDays(3 - ((int)day.DayOfWeek + 6) % 7);  // ISO week: its Thursday's year
            return thursday.Year.ToString("0000") + ((thursday.DayOfYear - 1) / 7 + 1).ToString("00");
        }
        LastError = "Unknown date format code: " + DateFormatSTR;
        return "";
    }

    public iXML.DocumentDate get_MakeDocumentDate(string DateStr)
    {
        // Returns null when the date cannot be read; otherwise Date builds the DocumentDate from
        // the 102 form.
        string d = get_DateFormat(DateStr);
        return d == "" ? null : Date(d, "102");
    }

    /// <summary>
    /// The code is the enum's number as decimal text. The value 0 counts as no code.
    /// </summary>
    public string get_PaymentMeansCode(iXML.Payment_Means PaymentMeansType) => KnownCode(PaymentMeansType, (iXML.Payment_Means)0) ? ((int)PaymentMeansType).ToString() : "";

    public string get_VatCategoryCode(iXML.VAT_Category VatType) => KnownCode(VatType, iXML.VAT_Category.Unknown) ? VatCodes[(int)VatType] : "";

    public iXML.VAT_Category GetVatTypeByCategoryCode(string code)
    {
        // Trims and upper-cases the input, so " ae " finds AE at position 3 and returns the
        // VAT_Category numbered 3.
        int i = Array.IndexOf(VatCodes, (code ?? "").Trim().ToUpperInvariant());
        if (i < 0)
            LastError = "Unknown VAT category code: " + code;
        return i < 0 ? iXML.VAT_Category.Unknown : (iXML.VAT_Category)i;
    }

    /// <summary>
    /// Returns null, with LastError set, when the file cannot be read; otherwise the stream wraps
    /// the bytes read in one go.
    /// </summary>
    public MemoryStream GetFileAsMemoryStream(ref string FileName) => ReadAllBytes(FileName) is byte[] bytes ? new MemoryStream(bytes) : null;

    public byte[] GetStreamAsByteArray(ref Stream InputStream)
    {
        // The ref stream is copied to a local because a lambda cannot capture a ref parameter. A
        // seekable stream is rewound first so that all of it is handed to PdfFile.Bytes; a
        // non-seekable one is handed over from its current position.
        Stream input = InputStream;
        return Attempt(null, () =>
        {
            if (input.CanSeek)
                input.Position = 0;
            return PdfFile.Bytes(input);
        });
    }

    /// <summary>The folder for files the caller leaves unnamed; made when missing.</summary>
    public string TempFolder
    {
        get
        {
            // The folder lies under the user's temp path. CreateDirectory does nothing when the
            // folder already exists, so each read can repeat it.
            string dir = Path.Combine(Path.GetTempPath(), "AlviNia");
            Directory.CreateDirectory(dir);
            return dir;
        }
    }

    /// <summary>Runs job; an exception becomes LastError and the failed value.</summary>
    T Attempt<T>(T failed, Func<T> job)
    {
        try { return job(); }
        catch (Exception ex) { LastError = ex.Message; return failed; }
    }

    bool KnownCode<T>(T value, T unknown)
    {
        // Requires a defined enum value that is not the given sentinel, so a number cast to the
        // enum that names no member fails here. The message names the enum type and the value.
        if (Enum.IsDefined(typeof(T), value) && !value.Equals(unknown))
            return true;
        LastError = "Not a code of " + typeof(T).Name + ": " + value;
        return false;
    }

    /// <summary>The date as CII's CCYYMMDD, read in one of the given forms; "" when it is none.</summary>
    string CIIDate(string date, params string[] forms)
    {
        // Parses exactly, with the invariant culture and no whitespace allowed inside; spaces
        // around the date are trimmed first.
        if (DateTime.TryParseExact((date ?? "").Trim(), forms, CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime d))
            return d.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
        LastError = "Not a date: " + date;
        return "";
    }

    public bool WaitForFile(string filePath, int waitTimeInMilliseconds)
    {
        // Waits until the file exists and can be opened alone (the writer has closed it).
        DateTime until = DateTime.Now.AddMilliseconds(waitTimeInMilliseconds);
        while (true)
        {
            try
            {
                // FileShare.None throws an IOException while any other handle is open, so success
                // means no one else holds the file. The handle is closed again before returning
                // true.
                if (File.Exists(filePath))
                    using (File.Open(filePath, FileMode.Open, FileAccess.Read, FileShare.None))
                        return true;
            }
            catch (IOException) { }
            // The deadline is checked after each attempt, so a zero or negative wait still tries
            // once. Otherwise the method polls every 100 ms.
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
        // Errors and warnings (an element the schema does not know) all count as failures.
        xsdErrors = new();
        try
        {
            var settings = new XmlReaderSettings { ValidationType = ValidationType.Schema };
            settings.ValidationFlags |= XmlSchemaValidationFlags.ReportValidationWarnings;
            // A null schemaNamespace takes the target namespace from the schema file itself.
            settings.Schemas.Add(schemaNamespace, xsdPath);
            // Each validation event adds one message with its line and position. Reading the
            // document to its end is what drives the validation.
            settings.ValidationEventHandler += (o, e) =>
                xsdErrors.Add("Line " + e.Exception.LineNumber + ", position " + e.Exception.LinePosition + ": " + e.Message);
            using (var reader = XmlReader.Create(xmlPath, settings))
                while (reader.Read()) { }
        }
        catch (Exception ex)
        {
            // Failures such as a missing file or a schema that does not load are added as one more
            // message instead of being thrown, so they count as failures too.
            xsdErrors.Add(ex.Message);
        }
        // LastError gets only the first message; GetXSDValidationErrors gives the full list.
        if (xsdErrors.Count > 0)
            LastError = xsdErrors[0];
        return xsdErrors.Count == 0;
    }

    public List<string> GetXSDValidationErrors() => new(xsdErrors);

    public void Dispose()
    {
        // Undoes the event subscription made in DoStartupWork and drops the invoice and the error
        // list. Removing a handler that was never added does nothing.
        AppDomain.CurrentDomain.UnhandledException -= MyHandler;
        Invoice = null;
        xsdErrors.Clear();
        GC.SuppressFinalize(this);
    }
}
