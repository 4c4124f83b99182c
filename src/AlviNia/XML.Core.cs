/*
 * Gives COM callers members to create, load, save and edit the one invoice held in the Invoice
 * field. Nearly all editing members reach it through Inv, which without an invoice sets LastError
 * and hands out a fresh blank invoice. An invoice must therefore be created with CreateInvoice or
 * loaded with LoadXML first. Party members map their parameters onto TradeParty fields through
 * SetParty, GetParty and SetContact, keeping the VAT number as the party's VA tax registration.
 * Saving passes the invoice to WriteInvoice and XmlDocument.Save; loading goes through OpenXml,
 * which also accepts a PDF, and ReadInvoice, with failures reported by false or null returns and
 * the reason in LastError.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Security.Cryptography.X509Certificates;
using System.Xml;

namespace AlviNia;

public partial class XML
{
    /// <summary>
    /// With UseSeller false the buyer's URI is read. The scheme comes back through the ref
    /// parameter, which COM callers may omit.
    /// </summary>
    public string get_URIUniversalCommunication([Optional, DefaultParameterValue(true)] bool UseSeller, [Optional, DefaultParameterValue("")] ref string schemeID)
    {
        iXML.TradeParty p = UseSeller ? Inv.Seller : Inv.Buyer;
        schemeID = p.URIScheme;
        return p.URI;
    }

    public void set_URIUniversalCommunication(string URI, string schemeID, bool UseSeller = true)
    {
        iXML.TradeParty p = UseSeller ? Inv.Seller : Inv.Buyer;
        p.URI = URI;
        p.URIScheme = schemeID;
    }

    /// <summary>
    /// Clears URI and scheme on both seller and buyer at once; other parties keep theirs.
    /// </summary>
    public void remove_URIUniversalCommunication() => Inv.Seller.URI = Inv.Seller.URIScheme = Inv.Buyer.URI = Inv.Buyer.URIScheme = "";

    public void WriteBuyerContactPerson(string Person_Name, string Department = "", string email = "", string Telephone = "", string FAX = "")
    {
        // SetContact overwrites all five contact fields, so omitted arguments clear earlier values
        // to "".
        SetContact(Inv.Buyer, Person_Name, Department, email, Telephone, FAX);
    }

    public void WriteSellerContactPerson(string Person_Name, string Department = "", string email = "", string Telephone = "", string FAX = "")
    {
        SetContact(Inv.Seller, Person_Name, Department, email, Telephone, FAX);
    }

    /// <summary>
    /// GetParty returns the first VA registration as VAT_No, and CustomerNo receives the party ID.
    /// </summary>
    public void GetShipToTradeParty(ref string CompanyName, ref string PostCode, ref string City, ref string Streetline1, [Optional, DefaultParameterValue("")] ref string Streetline2, [Optional, DefaultParameterValue("")] ref string CountryCode_2Letter_ISO, [Optional, DefaultParameterValue("")] ref string CustomerNo, [Optional, DefaultParameterValue("")] ref string VAT_No, [Optional, DefaultParameterValue("")] ref string Leitweg_ID, [Optional, DefaultParameterValue("")] ref string Streetline3, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDSchemeID) => GetParty(Inv.ShipTo, ref CompanyName, ref PostCode, ref City, ref Streetline1, ref Streetline2, ref CountryCode_2Letter_ISO, ref CustomerNo, ref VAT_No, ref Leitweg_ID, ref Streetline3, ref GlobalID, ref GlobalIDSchemeID);

    public void GetShipFromTradeParty(ref string CompanyName, ref string PostCode, ref string City, ref string Streetline1, [Optional, DefaultParameterValue("")] ref string Streetline2, [Optional, DefaultParameterValue("")] ref string CountryCode_2Letter_ISO, [Optional, DefaultParameterValue("")] ref string CustomerNo, [Optional, DefaultParameterValue("")] ref string VAT_No, [Optional, DefaultParameterValue("")] ref string Leitweg_ID, [Optional, DefaultParameterValue("")] ref string Streetline3, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDSchemeID) => GetParty(Inv.ShipFrom, ref CompanyName, ref PostCode, ref City, ref Streetline1, ref Streetline2, ref CountryCode_2Letter_ISO, ref CustomerNo, ref VAT_No, ref Leitweg_ID, ref Streetline3, ref GlobalID, ref GlobalIDSchemeID);

    /// <summary>
    /// LocationID becomes the party ID. Because the defaults are "" rather than null, omitted IDs
    /// clear the earlier values.
    /// </summary>
    public void WriteShipToTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string LocationID = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "")
    {
        SetParty(Inv.ShipTo, CompanyName, PostCode, City, Streetline1, Streetline2, CountryCode_2Letter_ISO, LocationID, VAT_No, Leitweg_ID, Streetline3, GlobalID, GlobalIDSchemeID);
    }

    public void WriteShipFromTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "", string GlobalID = "", string GlobalIDSchemeID = "")
    {
        SetParty(Inv.ShipFrom, CompanyName, PostCode, City, Streetline1, Streetline2, CountryCode_2Letter_ISO, CustomerNo, VAT_No, Leitweg_ID, Streetline3, GlobalID, GlobalIDSchemeID);
    }

    /// <summary>
    /// This writer passes no GlobalID, so the invoicee's GlobalID and scheme stay as they were.
    /// </summary>
    public void WriteInvoiceeTradeParty(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "")
    {
        SetParty(Inv.Invoicee, CompanyName, PostCode, City, Streetline1, Streetline2, CountryCode_2Letter_ISO, CustomerNo, VAT_No, Leitweg_ID, Streetline3);
    }

    public void WriteBuyer(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string CustomerNo = "", string VAT_No = "", string Leitweg_ID = "", string Streetline3 = "")
    {
        SetParty(Inv.Buyer, CompanyName, PostCode, City, Streetline1, Streetline2, CountryCode_2Letter_ISO, CustomerNo, VAT_No, Leitweg_ID, Streetline3);
    }

    public void WriteSeller(string CompanyName, string PostCode, string City, string Streetline1, string Streetline2 = "", string CountryCode_2Letter_ISO = "", string VAT_No = "", string Streetline3 = "")
    {
        // The seller writer passes null for ID and Leitweg-ID, so those keep their earlier values.
        // An empty VAT_No leaves the VA registration as it is.
        SetParty(Inv.Seller, CompanyName, PostCode, City, Streetline1, Streetline2, CountryCode_2Letter_ISO, null, VAT_No, null, Streetline3);
    }

    /// <summary>
    /// get_VATNumber reads the first VA registration and get_TAXNumber below reads the first FC
    /// one. Either gives "" when there is none.
    /// </summary>
    public string get_VATNumber(bool Buyer) => TaxID(Buyer ? Inv.Buyer : Inv.Seller, "VA");

    public string get_TAXNumber(bool Buyer) => TaxID(Buyer ? Inv.Buyer : Inv.Seller, "FC");

    public void setZUGFeRD_StructureOBJ(ref object ZugferdObj)
    {
        // The given object becomes the current invoice itself, not a copy, so later changes
        // through either reference show in both. Any other object leaves the current invoice in
        // place and sets LastError.
        if (ZugferdObj is iXML.ZUGFeRD inv) Invoice = inv;
        else LastError = "The object is no invoice structure (iXML.ZUGFeRD).";
    }

    public void AddDocumentNote(string Content, string SubjectCode = "", string ContentCode = "")
    {
        // Notes are appended at the end, so they are written in the order they were added.
        Inv.Notes.Add(new iXML.DocumentNote { Content = Content, SubjectCode = SubjectCode, ContentCode = ContentCode });
    }

    /// <summary>
    /// Returns the ID and its scheme whatever the scheme is, unlike get_SellerLegalID.
    /// </summary>
    public void ReadSellerLegalID(ref string LegalID, [Optional, DefaultParameterValue("")] ref string Schema)
    {
        LegalID = Inv.Seller.LegalID;
        Schema = Inv.Seller.LegalIDScheme;
    }

    public void ReadBuyerLegalID(ref string LegalID, [Optional, DefaultParameterValue("")] ref string Schema)
    {
        LegalID = Inv.Buyer.LegalID;
        Schema = Inv.Buyer.LegalIDScheme;
    }

    /// <summary>
    /// With a Schema, only a matching scheme returns the ID. For example, seller ID "A" with scheme
    /// "0002" gives "A" for Schema "" or "0002", and "" for "0088".
    /// </summary>
    public string get_SellerLegalID(string Schema = "") => LegalID(Inv.Seller, Schema);

    /// <summary>
    /// The ID and the scheme are replaced together; an omitted Schema stores an empty scheme.
    /// </summary>
    public void set_SellerLegalID([Optional, DefaultParameterValue("")] string Schema, string value)
    {
        Inv.Seller.LegalID = value;
        Inv.Seller.LegalIDScheme = Schema;
    }

    public string get_BuyerLegalID(string Schema = "") => LegalID(Inv.Buyer, Schema);

    public void set_BuyerLegalID([Optional, DefaultParameterValue("")] string Schema, string value)
    {
        Inv.Buyer.LegalID = value;
        Inv.Buyer.LegalIDScheme = Schema;
    }

    public string ShipToName { get { return Inv.ShipTo.Name; } set { Inv.ShipTo.Name = value; } }

    public string ShipFromName { get { return Inv.ShipFrom.Name; } set { Inv.ShipFrom.Name = value; } }

    /// <summary>
    /// A party holds one GlobalID besides its Leitweg-ID, so this replaces the earlier one instead
    /// of adding a second.
    /// </summary>
    public void AddBuyerGlobalID(string IDVal, string IDType)
    {
        Inv.Buyer.GlobalID = IDVal;
        Inv.Buyer.GlobalIDScheme = IDType;
    }

    public void AddSellerGlobalID(string IDVal, string IDType)
    {
        Inv.Seller.GlobalID = IDVal;
        Inv.Seller.GlobalIDScheme = IDType;
    }

    /// <summary>
    /// These append without checking for duplicates, unlike SetParty, which keeps a single VA
    /// registration.
    /// </summary>
    public void AddInvoiceeTradePartyTAX(string TAXNumber, string TAXType) => Inv.Invoicee.TaxRegistrations.Add(new iXML.TaxRegistration { ID = TAXNumber, Scheme = TAXType });

    public void AddShipToTradePartyTAX(string TAXNumber, string TAXType) => Inv.ShipTo.TaxRegistrations.Add(new iXML.TaxRegistration { ID = TAXNumber, Scheme = TAXType });

    public void AddShipFromTradePartyTAX(string TAXNumber, string TAXType) => Inv.ShipFrom.TaxRegistrations.Add(new iXML.TaxRegistration { ID = TAXNumber, Scheme = TAXType });

    public void AddBuyerTAX(string TAXNumber, string TAXType) => Inv.Buyer.TaxRegistrations.Add(new iXML.TaxRegistration { ID = TAXNumber, Scheme = TAXType });

    public void AddSellerTAX(string TAXNumber, string TAXType) => Inv.Seller.TaxRegistrations.Add(new iXML.TaxRegistration { ID = TAXNumber, Scheme = TAXType });

    /// <summary>
    /// An index outside the list gives null with LastError set.
    /// </summary>
    public iXML.DocumentNote get_Invoice_Document_Note(int Index) => Item(Inv.Notes, Index, "note");

    public void set_Invoice_Document_Note(int Index, iXML.DocumentNote value)
    {
        // Only an existing note is replaced; an index equal to the count does not append.
        if (Item(Inv.Notes, Index, "note") != null) Inv.Notes[Index] = value;
    }

    public void getDocumentNote(int Index, ref string Content, [Optional, DefaultParameterValue("")] ref string ContentCode, [Optional, DefaultParameterValue("")] ref string SubjectCode)
    {
        // For a bad index, the fields come from a new DocumentNote and Item sets LastError.
        iXML.DocumentNote note = Item(Inv.Notes, Index, "note") ?? new iXML.DocumentNote();
        Content = note.Content;
        ContentCode = note.ContentCode;
        SubjectCode = note.SubjectCode;
    }

    public void GetPayeeTradeParty([Optional, DefaultParameterValue("")] ref string ID, [Optional, DefaultParameterValue("")] ref string GlobalID, [Optional, DefaultParameterValue("")] ref string GlobalIDScheme, [Optional, DefaultParameterValue("")] ref string CompanyName, [Optional, DefaultParameterValue("")] ref string RoleCode, [Optional, DefaultParameterValue("")] ref string VAT, [Optional, DefaultParameterValue("")] ref string PersonName, [Optional, DefaultParameterValue("")] ref string DepartmentName, [Optional, DefaultParameterValue("")] ref string PhoneNumber, [Optional, DefaultParameterValue("")] ref string FAXNumber, [Optional, DefaultParameterValue("")] ref string email, [Optional, DefaultParameterValue("")] ref string Street1, [Optional, DefaultParameterValue("")] ref string Street2, [Optional, DefaultParameterValue("")] ref string Street3, [Optional, DefaultParameterValue("")] ref string PostCode, [Optional, DefaultParameterValue("")] ref string City, [Optional, DefaultParameterValue("")] ref string Country, [Optional, DefaultParameterValue("")] ref string CountrySubDivisionName)
    {
        iXML.TradeParty p = Inv.Payee;
        // The payee members have no Leitweg-ID, so GetParty's value goes into this local and is
        // discarded.
        string LeitwegID = "";
        GetParty(p, ref CompanyName, ref PostCode, ref City, ref Street1, ref Street2, ref Country, ref ID, ref VAT, ref LeitwegID, ref Street3, ref GlobalID, ref GlobalIDScheme);
        RoleCode = p.RoleCode;
        PersonName = p.PersonName;
        DepartmentName = p.DepartmentName;
        PhoneNumber = p.Phone;
        FAXNumber = p.Fax;
        email = p.Email;
        CountrySubDivisionName = p.CountrySubDivision;
    }

    public void SetPayeeTradeParty(string ID, string GlobalID, string GlobalIDScheme, string CompanyName, string RoleCode, string VAT, string PersonName, string DepartmentName, string PhoneNumber, string FAXNumber, string email, string Street1, string Street2, string Street3, string PostCode, string City, string Country, string CountrySubDivisionName)
    {
        iXML.TradeParty p = Inv.Payee;
        // A null Leitweg-ID keeps the payee's earlier value; all other fields, ID and GlobalID
        // included, are overwritten.
        SetParty(p, CompanyName, PostCode, City, Street1, Street2, Country, ID, VAT, null, Street3, GlobalID, GlobalIDScheme);
        p.RoleCode = RoleCode;
        p.CountrySubDivision = CountrySubDivisionName;
        SetContact(p, PersonName, DepartmentName, email, PhoneNumber, FAXNumber);
    }

    /// <summary>
    /// Three wrappers over CreateInvoice that differ only in what they return: nothing, the invoice
    /// as object for COM, or true, since CreateInvoice never returns null.
    /// </summary>
    public void Create_Invoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "")
    {
        CreateInvoice(InvoiceID, InvoiceNote, InvoiceDate, InvoiceDateFormat, InvoiceName_FreeText, InvoiceLanguageID_2Letter_ISO, CurrencyID);
    }

    public object CreateInvoiceObject(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "")
    {
        return CreateInvoice(InvoiceID, InvoiceNote, InvoiceDate, InvoiceDateFormat, InvoiceName_FreeText, InvoiceLanguageID_2Letter_ISO, CurrencyID);
    }

    public bool CreateNewInvoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "")
    {
        return CreateInvoice(InvoiceID, InvoiceNote, InvoiceDate, InvoiceDateFormat, InvoiceName_FreeText, InvoiceLanguageID_2Letter_ISO, CurrencyID) != null;
    }

    public iXML.ZUGFeRD CreateInvoice(string InvoiceID, string InvoiceNote = "", string InvoiceDate = "", string InvoiceDateFormat = "", string InvoiceName_FreeText = "", string InvoiceLanguageID_2Letter_ISO = "", string CurrencyID = "")
    {
        // Replaces any current invoice, dropping the earlier one without saving. An empty date
        // format becomes "102".
        Invoice = new iXML.ZUGFeRD
        {
            InvoiceID = InvoiceID,
            InvoiceDate = new iXML.DocumentDate { DateTimeString = InvoiceDate, Format = InvoiceDateFormat == "" ? "102" : InvoiceDateFormat },
            InvoiceName = InvoiceName_FreeText,
            LanguageID = InvoiceLanguageID_2Letter_ISO,
            Currency = CurrencyID
        };
        // The note goes through AddDocumentNote, which reaches the new invoice because Invoice is
        // already set.
        if (!string.IsNullOrEmpty(InvoiceNote)) AddDocumentNote(InvoiceNote);
        return Invoice;
    }

    public void Add_Invoice_Document_Note(string Content, string SubjectCode) => AddDocumentNote(Content, SubjectCode);

    public void SetIncludedNote(string Content, string SubjectCode = "", string ContentCode = "")
    {
        // Sets the first note; an invoice without notes gets it as its first.
        iXML.DocumentNote note = new iXML.DocumentNote { Content = Content, SubjectCode = SubjectCode, ContentCode = ContentCode };
        // Only the first note changes; any further notes stay.
        if (Inv.Notes.Count == 0) Inv.Notes.Add(note);
        else Inv.Notes[0] = note;
    }

    /// <summary>
    /// After this, Inv-based members set LastError and work on throwaway blanks until an invoice is
    /// created or loaded.
    /// </summary>
    public void UnloadEverything() => Invoice = null;

    /// <summary>
    /// Uses the standard given to the constructor, whereas SaveXML called directly defaults to
    /// xInvoice.
    /// </summary>
    public bool Save_XMLDoc(string XMLPath, string LicenseKey)
    {
        // Copied into a local because SaveXML takes the standard by ref.
        iXML.ZUGFeRDVersion standard = Standard;
        return SaveXML(XMLPath, LicenseKey, ref standard);
    }

    public bool SaveXML(string XMLPath,
        [Optional, DefaultParameterValue("")] string LicenseKey,
        [Optional, DefaultParameterValue(iXML.ZUGFeRDVersion.xInvoice)] ref iXML.ZUGFeRDVersion ZUGFeRDInvoiceStandard)
    {
        // Without an invoice, nothing is written and the return is false.
        if (Invoice == null)
        {
            LastError = NoInvoice;
            return false;
        }
        try
        {
            // Errors from writing or from Save, such as a bad path, are caught and reported as
            // false with the message in LastError.
            WriteInvoice(Invoice, ZUGFeRDInvoiceStandard).Save(XMLPath);
            return true;
        }
        catch (Exception ex)
        {
            LastError = ex.Message;
            return false;
        }
    }

    public XmlDocument LoadXML(string XMLPath, string LicenseKey = "")
    {
        // The current invoice is replaced only after a successful read; on failure it stays, and
        // the reason comes from OpenXml or ReadInvoice through LastError.
        XmlDocument doc = OpenXml(XMLPath);
        iXML.ZUGFeRD inv = doc == null ? null : ReadInvoice(doc);
        if (inv == null) return null;
        Invoice = inv;
        return doc;
    }

    public iXML.ZUGFeRD get_ZUGFeRDStructure(string InputFile)
    {
        // Reads the file into a new invoice and returns it without touching the current invoice.
        XmlDocument doc = OpenXml(InputFile);
        return doc == null ? null : ReadInvoice(doc);
    }

    public bool FillZUGFeRD_Structure(string XMLPath, string Licensekey = "")
    {
        // True exactly when LoadXML replaced the current invoice.
        return LoadXML(XMLPath, Licensekey) != null;
    }

    const string NoInvoice = "No invoice: create or load one first.";

    /// <summary>The current invoice; without one, LastError says so and a blank stands in.</summary>
    internal iXML.ZUGFeRD Inv
    {
        // Each call without an invoice returns a different blank, so a value set through it is
        // lost and reads get blank values. LastError is overwritten even when the caller only
        // reads.
        get
        {
            if (Invoice != null) return Invoice;
            LastError = NoInvoice;
            return new iXML.ZUGFeRD();
        }
    }

    /// <summary>The item at Index, or null with the reason in LastError.</summary>
    internal T Item<T>(IList<T> list, long Index, string what) where T : class
    {
        // Index is checked against the count before the cast to int, so a negative or too large
        // value fails. For example, Index 3 on two notes gives "There is no note 3."; a null list
        // fails the same way.
        if (list != null && Index >= 0 && Index < list.Count) return list[(int)Index];
        LastError = "There is no " + what + " " + Index + ".";
        return null;
    }

    /// <summary>Sets a party's name, address and IDs; a VAT number replaces the party's VA registration.</summary>
    static void SetParty(iXML.TradeParty p, string CompanyName, string PostCode, string City, string Streetline1, string Streetline2, string Country, string ID, string VAT_No, string Leitweg_ID, string Streetline3, string GlobalID = null, string GlobalIDScheme = null)
    {
        // The IDs a writer does not take (null) keep what was set before.
        p.Name = CompanyName;
        // Name and address fields take the arguments as given, null included; only the IDs follow
        // the null-keeps rule.
        p.PostCode = PostCode;
        p.City = City;
        p.Street1 = Streetline1;
        p.Street2 = Streetline2;
        p.Street3 = Streetline3;
        p.Country = Country;
        p.ID = ID ?? p.ID;
        p.LeitwegID = Leitweg_ID ?? p.LeitwegID;
        p.GlobalID = GlobalID ?? p.GlobalID;
        p.GlobalIDScheme = GlobalIDScheme ?? p.GlobalIDScheme;
        // An empty or null VAT_No leaves the VA registrations alone; otherwise every VA entry is
        // replaced by one. For example, [VA X, FC Y] with VAT_No Z becomes [FC Y, VA Z].
        if (string.IsNullOrEmpty(VAT_No)) return;
        p.TaxRegistrations.RemoveAll(t => t.Scheme == "VA");
        p.TaxRegistrations.Add(new iXML.TaxRegistration { ID = VAT_No, Scheme = "VA" });
    }

    static void GetParty(iXML.TradeParty p, ref string CompanyName, ref string PostCode, ref string City, ref string Streetline1, ref string Streetline2, ref string Country, ref string ID, ref string VAT_No, ref string Leitweg_ID, ref string Streetline3, ref string GlobalID, ref string GlobalIDScheme)
    {
        CompanyName = p.Name;
        PostCode = p.PostCode;
        City = p.City;
        Streetline1 = p.Street1;
        Streetline2 = p.Street2;
        Streetline3 = p.Street3;
        Country = p.Country;
        ID = p.ID;
        // Only the first VA registration is reported.
        VAT_No = TaxID(p, "VA");
        Leitweg_ID = p.LeitwegID;
        GlobalID = p.GlobalID;
        GlobalIDScheme = p.GlobalIDScheme;
    }

    static void SetContact(iXML.TradeParty p, string Person_Name, string Department, string email, string Telephone, string FAX)
    {
        // All five fields are overwritten, null included.
        p.PersonName = Person_Name;
        p.DepartmentName = Department;
        p.Email = email;
        p.Phone = Telephone;
        p.Fax = FAX;
    }

    /// <summary>The party's legal ID; with a Schema, only an ID of that scheme.</summary>
    static string LegalID(iXML.TradeParty p, string Schema) => Schema == "" || Schema == p.LegalIDScheme ? p.LegalID : "";

    /// <summary>
    /// Returns the ID of the first registration with that scheme, or "" when none has it.
    /// </summary>
    static string TaxID(iXML.TradeParty p, string Scheme) => p.TaxRegistrations.Find(t => t.Scheme == Scheme)?.ID ?? "";

    /// <summary>Opens an XML file, or the invoice XML a PDF carries; null with the reason in LastError.</summary>
    XmlDocument OpenXml(string XMLPath)
    {
        try
        {
            XmlDocument doc = new XmlDocument();
            byte[] data = File.ReadAllBytes(XMLPath);
            // A file counts as a PDF when its first five bytes are "%PDF-"; the length test makes
            // sure five bytes exist.
            bool pdf = data.Length > 4 && System.Text.Encoding.ASCII.GetString(data, 0, 5) == "%PDF-";
            // For a PDF, PdfFile.InvoiceXml supplies the XML bytes; otherwise the file's own bytes
            // are parsed, and Load reads the encoding from them.
            doc.Load(new MemoryStream(pdf ? PdfFile.InvoiceXml(data) : data));
            return doc;
        }
        catch (Exception ex)
        {
            // Any failure, such as a missing file, unreadable XML or a failed PDF extraction, is
            // reported as null with the message in LastError.
            LastError = ex.Message;
            return null;
        }
    }
}
