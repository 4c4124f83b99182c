/*
 * Builds a UN/CEFACT Cross Industry Invoice XmlDocument from an iXML.ZUGFeRD invoice, and reads
 * such a document back into a new invoice. WriteInvoice lays down the root, the document context,
 * the header and the three header trade sections in schema order. At fixed points it calls partial
 * methods that add the lines, references, events and settlement. The static helpers each append
 * one structure and leave out empty values, so absent data produces no element. ReadInvoice first
 * fills the ns field with the four prefixes. Text, Attr, Nodes and every other Read helper depend
 * on that field, so they work only after ReadInvoice has run on the same object.
 */
using System;
using System.Xml;

namespace AlviNia;

/// <summary>
/// The one writer and the one reader of the invoice as UN/CEFACT Cross Industry Invoice D16B.
/// WriteInvoice writes the document's frame and the parties; the lines, the settlement and the
/// references write their parts through the partial methods below, which the writer calls in the
/// schema's order, and read them back through their Read methods.
/// </summary>
public partial class XML
{
    /// <summary>
    /// The namespace URIs for the prefixes rsm, ram, udt and qdt. Add picks one from the prefix of
    /// each element name, and ReadInvoice binds the same four prefixes for its XPath queries.
    /// </summary>
    internal const string RSM = "urn:un:unece:uncefact:data:standard:CrossIndustryInvoice:100";
    internal const string RAM = "urn:un:unece:uncefact:data:standard:ReusableAggregateBusinessInformationEntity:100";
    internal const string UDT = "urn:un:unece:uncefact:data:standard:UnqualifiedDataType:100";
    internal const string QDT = "urn:un:unece:uncefact:data:standard:QualifiedDataType:100";
    /// <summary>
    /// The guideline ID written for every standard except xInvoice.
    /// </summary>
    internal const string GuidelineV2 = "urn:cen.eu:en16931:2017";
    /// <summary>
    /// Written as the guideline ID only when WriteInvoice is asked for xInvoice, and always
    /// together with ProcessXRechnung.
    /// </summary>
    internal const string GuidelineXRechnung = "urn:cen.eu:en16931:2017#compliant#urn:xeinkauf.de:kosit:xrechnung_3.0";
    /// <summary>
    /// The business process ID, written only for xInvoice and placed before the guideline parameter
    /// in the document context.
    /// </summary>
    const string ProcessXRechnung = "urn:fdc:peppol.eu:2017:poacc:billing:01:1.0";
    /// <summary>
    /// The schemeID that marks a GlobalID as the party's Leitweg-ID. AddParty writes the Leitweg-ID
    /// with it, and ReadParty sends any GlobalID carrying it into LeitwegID instead of GlobalID.
    /// </summary>
    const string LeitwegScheme = "0204";

    /// <summary>
    /// A partial method without an implementation is removed together with its calls, so the frame
    /// written here stays valid either way. WriteInvoice calls each of these at the point where its
    /// elements belong in the schema.
    /// </summary>
    partial void WriteLines(XmlElement transaction, iXML.ZUGFeRD inv);
    partial void WriteAgreementReferences(XmlElement agreement, iXML.ZUGFeRD inv);
    partial void WriteDeliveryEvents(XmlElement delivery, iXML.ZUGFeRD inv);
    partial void WriteDeliveryReferences(XmlElement delivery, iXML.ZUGFeRD inv);
    partial void WritePaymentReferences(XmlElement settlement, iXML.ZUGFeRD inv);
    partial void WriteSettlement(XmlElement settlement, iXML.ZUGFeRD inv);
    partial void WriteSettlementReferences(XmlElement settlement, iXML.ZUGFeRD inv);
    partial void WriteSettlementAccounts(XmlElement settlement, iXML.ZUGFeRD inv);
    /// <summary>
    /// Called by ReadInvoice after the header, parties and currency are set. The transaction
    /// argument is null when the document has no SupplyChainTradeTransaction.
    /// </summary>
    partial void ReadLines(XmlNode transaction, iXML.ZUGFeRD inv);
    partial void ReadSettlement(XmlNode transaction, iXML.ZUGFeRD inv);
    partial void ReadReferences(XmlNode transaction, iXML.ZUGFeRD inv);

    // ---------------------------------------------------------------- writer

    internal XmlDocument WriteInvoice(iXML.ZUGFeRD inv, iXML.ZUGFeRDVersion standard)
    {
        // The xInvoice flag changes three things: the process parameter is added, the XRechnung
        // guideline is used, and the buyer's Leitweg-ID goes into BuyerReference instead of a
        // GlobalID.
        bool xr = standard == iXML.ZUGFeRDVersion.xInvoice;
        XmlDocument doc = new XmlDocument();
        doc.AppendChild(doc.CreateXmlDeclaration("1.0", "UTF-8", null));
        // Adding to the document itself makes this element the root, and its rsm prefix selects
        // the RSM namespace.
        XmlElement root = Add(doc, "rsm:CrossIndustryInvoice");
        // Declaring the other three prefixes on the root puts them in scope for every descendant,
        // so Save does not repeat a declaration on each element.
        root.SetAttribute("xmlns:qdt", QDT);
        root.SetAttribute("xmlns:ram", RAM);
        root.SetAttribute("xmlns:udt", UDT);
        XmlElement context = Add(root, "rsm:ExchangedDocumentContext");
        if (xr) Val(Add(context, "ram:BusinessProcessSpecifiedDocumentContextParameter"), "ram:ID", ProcessXRechnung);
        Val(Add(context, "ram:GuidelineSpecifiedDocumentContextParameter"), "ram:ID", xr ? GuidelineXRechnung : GuidelineV2);
        XmlElement header = Add(root, "rsm:ExchangedDocument");
        Val(header, "ram:ID", inv.InvoiceID);
        Val(header, "ram:Name", inv.InvoiceName);
        Val(header, "ram:TypeCode", inv.TypeCode);
        // AddDate leaves out IssueDateTime entirely when the invoice has no date string.
        AddDate(header, "ram:IssueDateTime", inv.InvoiceDate);
        Val(header, "ram:LanguageID", inv.LanguageID);
        // Notes are written in list order, each as its own IncludedNote.
        foreach (iXML.DocumentNote note in inv.Notes) AddNote(header, note);
        XmlElement transaction = Add(root, "rsm:SupplyChainTradeTransaction");
        // Line items precede the header agreement inside the transaction, so WriteLines must run
        // before the agreement element is added.
        WriteLines(transaction, inv);
        XmlElement agreement = Add(transaction, "ram:ApplicableHeaderTradeAgreement");
        // XRechnung carries the buyer's Leitweg-ID as the buyer reference; ZUGFeRD 2 as a global ID.
        if (xr) Val(agreement, "ram:BuyerReference", inv.Buyer.LeitwegID);
        // Seller and buyer are written even when empty. The buyer's Leitweg-ID is written as a
        // 0204 GlobalID only outside xInvoice, so it never appears both there and in
        // BuyerReference.
        AddParty(agreement, "ram:SellerTradeParty", inv.Seller, true, true);
        AddParty(agreement, "ram:BuyerTradeParty", inv.Buyer, true, !xr);
        WriteAgreementReferences(agreement, inv);
        XmlElement delivery = Add(transaction, "ram:ApplicableHeaderTradeDelivery");
        // Ship-to and ship-from are left out when name, ID, GlobalID and Leitweg-ID are all empty
        // strings.
        AddParty(delivery, "ram:ShipToTradeParty", inv.ShipTo);
        AddParty(delivery, "ram:ShipFromTradeParty", inv.ShipFrom);
        WriteDeliveryEvents(delivery, inv);
        WriteDeliveryReferences(delivery, inv);
        XmlElement settlement = Add(transaction, "ram:ApplicableHeaderTradeSettlement");
        // The settlement children go in this order: payment references, currency, invoicee, payee,
        // then the remaining settlement parts, references and accounts.
        WritePaymentReferences(settlement, inv);
        Val(settlement, "ram:InvoiceCurrencyCode", inv.Currency);
        AddParty(settlement, "ram:InvoiceeTradeParty", inv.Invoicee);
        AddParty(settlement, "ram:PayeeTradeParty", inv.Payee);
        WriteSettlement(settlement, inv);
        WriteSettlementReferences(settlement, inv);
        WriteSettlementAccounts(settlement, inv);
        // The document is returned unsaved; SaveXML writes it to a file.
        return doc;
    }

    /// <summary>Adds an element (rsm:, ram:, udt: or qdt:) and returns it.</summary>
    internal static XmlElement Add(XmlNode parent, string name)
    {
        // When the parent is the XmlDocument itself, its OwnerDocument is null, so the document is
        // used directly.
        XmlDocument doc = parent as XmlDocument ?? parent.OwnerDocument;
        // Every name must carry a prefix. Without a colon, IndexOf returns -1 and Substring throws
        // ArgumentOutOfRangeException.
        string prefix = name.Substring(0, name.IndexOf(':'));
        // Any prefix other than ram, udt or qdt maps to RSM; for example "rsm:ExchangedDocument"
        // gets the RSM namespace.
        XmlElement e = doc.CreateElement(name, prefix == "ram" ? RAM : prefix == "udt" ? UDT : prefix == "qdt" ? QDT : RSM);
        parent.AppendChild(e);
        return e;
    }

    /// <summary>Adds an element holding Value (and the attribute when it has a value); nothing when Value is empty.</summary>
    internal static XmlElement Val(XmlNode parent, string name, string Value, string attribute = null, string attributeValue = null)
    {
        // A null return tells callers that nothing was written, so the result must be checked
        // before use, as AddDocument does with the attachment element. Add always creates its
        // wrapper, which is why callers that nest Val inside Add test the value before calling
        // Add.
        if (string.IsNullOrEmpty(Value)) return null;
        XmlElement e = Add(parent, name);
        e.InnerText = Value;
        // The attribute needs a non-empty value: Val(e, "ram:GlobalID", "123", "schemeID", "")
        // writes the element without schemeID.
        if (!string.IsNullOrEmpty(attributeValue)) e.SetAttribute(attribute, attributeValue);
        return e;
    }

    internal static void AddDate(XmlNode parent, string name, iXML.DocumentDate date, string dateElement = "udt:DateTimeString")
    {
        // A null date and an empty date string both skip the wrapper, so no empty date element is
        // left behind.
        if (date == null || string.IsNullOrEmpty(date.DateTimeString)) return;
        // The inner element name depends on the context: udt:DateTimeString by default,
        // udt:DateString for a tax point date, and qdt:DateTimeString in referenced documents.
        Val(Add(parent, name), dateElement, date.DateTimeString, "format", date.Format);
    }

    internal static void AddNote(XmlNode parent, iXML.DocumentNote note)
    {
        // The note element is written even when all three of its fields are empty.
        XmlElement e = Add(parent, "ram:IncludedNote");
        Val(e, "ram:ContentCode", note.ContentCode);
        Val(e, "ram:Content", note.Content);
        Val(e, "ram:SubjectCode", note.SubjectCode);
    }

    /// <summary>Writes a party; one with neither name, ID nor global ID only when Always.</summary>
    internal static void AddParty(XmlNode parent, string name, iXML.TradeParty p, bool Always = false, bool LeitwegAsGlobalID = true)
    {
        // Always skips the emptiness test but not the null test, so a null party writes nothing.
        if (p == null || (!Always && p.Name == "" && p.ID == "" && p.GlobalID == "" && p.LeitwegID == "")) return;
        XmlElement e = Add(parent, name);
        Val(e, "ram:ID", p.ID);
        // A party can get two GlobalID elements: first its own, with its scheme, then the
        // Leitweg-ID with scheme 0204.
        Val(e, "ram:GlobalID", p.GlobalID, "schemeID", p.GlobalIDScheme);
        if (LeitwegAsGlobalID) Val(e, "ram:GlobalID", p.LeitwegID, "schemeID", LeitwegScheme);
        Val(e, "ram:Name", p.Name);
        Val(e, "ram:RoleCode", p.RoleCode);
        // The legal organization wrapper is added only when there is a legal ID.
        if (p.LegalID != "") Val(Add(e, "ram:SpecifiedLegalOrganization"), "ram:ID", p.LegalID, "schemeID", p.LegalIDScheme);
        // The concatenation is non-empty when at least one of the five contact values is set, and
        // only then does the contact element appear.
        if (p.PersonName + p.DepartmentName + p.Phone + p.Fax + p.Email != "")
        {
            XmlElement c = Add(e, "ram:DefinedTradeContact");
            Val(c, "ram:PersonName", p.PersonName);
            Val(c, "ram:DepartmentName", p.DepartmentName);
            // Each communication wrapper is created only when its own value is set, since Add
            // would otherwise leave an empty wrapper.
            if (p.Phone != "") Val(Add(c, "ram:TelephoneUniversalCommunication"), "ram:CompleteNumber", p.Phone);
            if (p.Fax != "") Val(Add(c, "ram:FaxUniversalCommunication"), "ram:CompleteNumber", p.Fax);
            if (p.Email != "") Val(Add(c, "ram:EmailURIUniversalCommunication"), "ram:URIID", p.Email);
        }
        // The postal address is written for every party that is written, even with all its fields
        // empty.
        XmlElement a = Add(e, "ram:PostalTradeAddress");
        Val(a, "ram:PostcodeCode", p.PostCode);
        Val(a, "ram:LineOne", p.Street1);
        Val(a, "ram:LineTwo", p.Street2);
        Val(a, "ram:LineThree", p.Street3);
        Val(a, "ram:CityName", p.City);
        Val(a, "ram:CountryID", p.Country);
        Val(a, "ram:CountrySubDivisionName", p.CountrySubDivision);
        if (p.URI != "") Val(Add(e, "ram:URIUniversalCommunication"), "ram:URIID", p.URI, "schemeID", p.URIScheme);
        // One SpecifiedTaxRegistration is written per registration, in list order.
        foreach (iXML.TaxRegistration t in p.TaxRegistrations)
            Val(Add(e, "ram:SpecifiedTaxRegistration"), "ram:ID", t.ID, "schemeID", t.Scheme);
    }

    /// <summary>Writes a referenced document, with URI, name and file when it is an Attachment.</summary>
    internal static void AddDocument(XmlNode parent, string name, iXML.DeliveryNoteReferencedDocument d)
    {
        // a is null for a plain reference, which then gets no URI, name or file.
        iXML.Attachment a = d as iXML.Attachment;
        // A reference is left out when IssuerAssignedID, LineID and, for an attachment, URIID are
        // all empty strings.
        if (d == null || (d.IssuerAssignedID == "" && d.LineID == "" && (a == null || a.URIID == ""))) return;
        XmlElement e = Add(parent, name);
        Val(e, "ram:IssuerAssignedID", d.IssuerAssignedID);
        // URIID sits between IssuerAssignedID and LineID in the schema, which is why the
        // attachment fields are written in two separate blocks.
        if (a != null) Val(e, "ram:URIID", a.URIID);
        Val(e, "ram:LineID", d.LineID);
        Val(e, "ram:TypeCode", d.TypeCode);
        if (a != null)
        {
            Val(e, "ram:Name", a.Name);
            if (a.Data != null)
            {
                // Zero bytes encode to an empty string, for which Val writes nothing and returns
                // null. The check below then skips the filename attribute.
                XmlElement b = Val(e, "ram:AttachmentBinaryObject", Convert.ToBase64String(a.Data), "mimeCode", a.MimeType);
                if (b != null) b.SetAttribute("filename", a.FileName);
            }
        }
        Val(e, "ram:ReferenceTypeCode", d.ReferenceTypeCode);
        AddDate(e, "ram:FormattedIssueDateTime", d.IssueDateTime, "qdt:DateTimeString");
    }

    internal static void AddTax(XmlNode parent, string name, iXML.Trade_Tax t)
    {
        // The tax element is always created; its children follow in schema order, each only when
        // set.
        XmlElement e = Add(parent, name);
        // currencyID is added only when a currency ID is given.
        Val(e, "ram:CalculatedAmount", t.CalculatedAmount, "currencyID", t.CalculatedAmountCurrencyID);
        Val(e, "ram:TypeCode", t.TypeCode);
        Val(e, "ram:ExemptionReason", t.ExemptionReason);
        Val(e, "ram:BasisAmount", t.BasisAmount, "currencyID", t.BasisAmountCurrencyID);
        Val(e, "ram:CategoryCode", t.CategoryCode);
        Val(e, "ram:ExemptionReasonCode", t.ExemptionReasonCode);
        AddDate(e, "ram:TaxPointDate", t.TaxPointDate, "udt:DateString");
        Val(e, "ram:DueDateTypeCode", t.DueDateTypeCode);
        Val(e, "ram:RateApplicablePercent", t.RateApplicablePercent);
    }

    internal static void AddAllowanceCharge(XmlNode parent, string name, iXML.AppliedTradeAllowanceCharge a)
    {
        XmlElement e = Add(parent, name);
        // The indicator is never empty, so ChargeIndicator is always written, as lowercase "true"
        // or "false". ReadAllowanceCharge compares against that exact text.
        Val(Add(e, "ram:ChargeIndicator"), "udt:Indicator", a.ChargeIndicator ? "true" : "false");
        Val(e, "ram:SequenceNumeric", a.SequenceNumeric);
        Val(e, "ram:CalculationPercent", a.CalculationPercent);
        Val(e, "ram:BasisAmount", a.BasisAmount);
        Val(e, "ram:BasisQuantity", a.BasisQuantity, "unitCode", a.BasisQuantityUnitCode);
        Val(e, "ram:ActualAmount", a.ActualAmount, "currencyID", a.Currency);
        Val(e, "ram:ReasonCode", a.ReasonCode);
        Val(e, "ram:Reason", a.Reason);
        // Only the TradeAllowanceCharge subtype carries taxes, and each becomes a CategoryTradeTax
        // after the reason.
        if (a is iXML.TradeAllowanceCharge tac)
            foreach (iXML.Trade_Tax t in tac.Taxes) AddTax(e, "ram:CategoryTradeTax", t);
    }

    internal static void AddPeriod(XmlNode parent, string name, iXML.BillingPeriod p)
    {
        // The period is left out when both dates are empty. A period with only a start writes
        // StartDateTime alone, because AddDate skips the empty end.
        if (p == null || p.StartDateTime.DateTimeString + p.EndDateTime.DateTimeString == "") return;
        XmlElement e = Add(parent, name);
        AddDate(e, "ram:StartDateTime", p.StartDateTime);
        AddDate(e, "ram:EndDateTime", p.EndDateTime);
    }

    /// <summary>Adds an element holding the given pairs of element name and value; nothing when every value is empty.</summary>
    internal static void AddGroup(XmlNode parent, string name, params string[] pairs)
    {
        // pairs alternates element name and value, so the values sit at odd indices. The group is
        // written when at least one value is non-empty.
        bool any = false;
        for (int i = 1; i < pairs.Length; i += 2) any |= !string.IsNullOrEmpty(pairs[i]);
        if (!any) return;
        XmlElement e = Add(parent, name);
        // pairs must have an even length, or pairs[i + 1] goes past the end on the last name. For
        // example, ("ram:A", "", "ram:B", "x") writes the group with only ram:B.
        for (int i = 0; i < pairs.Length; i += 2) Val(e, pairs[i], pairs[i + 1]);
    }

    // ---------------------------------------------------------------- reader

    /// <summary>The prefixes rsm, ram, udt and qdt for the reader's paths.</summary>
    XmlNamespaceManager ns;

    /// <summary>Reads a Cross Industry Invoice (either standard) into a new invoice; null with LastError otherwise.</summary>
    internal iXML.ZUGFeRD ReadInvoice(XmlDocument doc)
    {
        // ns is built on this document's name table and kept on the object. Text, Attr, Nodes and
        // the Read helpers use whichever manager the last ReadInvoice set.
        ns = new XmlNamespaceManager(doc.NameTable);
        ns.AddNamespace("rsm", RSM);
        ns.AddNamespace("ram", RAM);
        ns.AddNamespace("udt", UDT);
        ns.AddNamespace("qdt", QDT);
        // Only a root CrossIndustryInvoice element in the RSM namespace is accepted; anything else
        // returns null with LastError set.
        XmlNode root = doc.SelectSingleNode("/rsm:CrossIndustryInvoice", ns);
        if (root == null)
        {
            LastError = "The file is no Cross Industry Invoice.";
            return null;
        }
        iXML.ZUGFeRD inv = new iXML.ZUGFeRD();
        // header may be null. Text, ReadDate and Nodes accept a null node and give "", a blank
        // date and an empty list.
        XmlNode header = root.SelectSingleNode("rsm:ExchangedDocument", ns);
        inv.InvoiceID = Text(header, "ram:ID");
        inv.InvoiceName = Text(header, "ram:Name");
        inv.TypeCode = Text(header, "ram:TypeCode");
        inv.InvoiceDate = ReadDate(header, "ram:IssueDateTime");
        inv.LanguageID = Text(header, "ram:LanguageID");
        // Notes are added in document order.
        foreach (XmlNode n in Nodes(header, "ram:IncludedNote")) inv.Notes.Add(ReadNote<iXML.DocumentNote>(n));
        XmlNode transaction = root.SelectSingleNode("rsm:SupplyChainTradeTransaction", ns);
        const string Agreement = "ram:ApplicableHeaderTradeAgreement/", Delivery = "ram:ApplicableHeaderTradeDelivery/", Settlement = "ram:ApplicableHeaderTradeSettlement/";
        // ReadParty returns a blank party for a missing element, so inv.Buyer is never null when
        // the Leitweg-ID is assigned below.
        inv.Seller = ReadParty(transaction, Agreement + "ram:SellerTradeParty");
        inv.Buyer = ReadParty(transaction, Agreement + "ram:BuyerTradeParty");
        string reference = Text(transaction, Agreement + "ram:BuyerReference");
        // A non-empty BuyerReference overrides a Leitweg-ID read from a 0204 GlobalID, so both
        // shapes the writer produces load into the same field.
        if (reference != "") inv.Buyer.LeitwegID = reference;
        inv.ShipTo = ReadParty(transaction, Delivery + "ram:ShipToTradeParty");
        inv.ShipFrom = ReadParty(transaction, Delivery + "ram:ShipFromTradeParty");
        inv.Currency = Text(transaction, Settlement + "ram:InvoiceCurrencyCode");
        inv.Invoicee = ReadParty(transaction, Settlement + "ram:InvoiceeTradeParty");
        inv.Payee = ReadParty(transaction, Settlement + "ram:PayeeTradeParty");
        // The lines, settlement and references are read last, each given the same transaction
        // node.
        ReadLines(transaction, inv);
        ReadSettlement(transaction, inv);
        ReadReferences(transaction, inv);
        return inv;
    }

    /// <summary>
    /// Never null: a null node, a missing path or an empty element all give "".
    /// </summary>
    internal string Text(XmlNode node, string path) => node?.SelectSingleNode(path, ns)?.InnerText ?? "";

    /// <summary>
    /// Gives "" when the node is missing, is not an element, or lacks the attribute.
    /// </summary>
    internal string Attr(XmlNode node, string path, string attribute) => (node?.SelectSingleNode(path, ns) as XmlElement)?.GetAttribute(attribute) ?? "";

    /// <summary>
    /// A null node yields the empty child list of a new document, so callers can iterate without a
    /// null test.
    /// </summary>
    internal XmlNodeList Nodes(XmlNode node, string path) => node == null ? new XmlDocument().ChildNodes : node.SelectNodes(path, ns);

    internal iXML.DocumentDate ReadDate(XmlNode node, string path)
    {
        XmlElement d = node?.SelectSingleNode(path + "/*", ns) as XmlElement;
        // "102" is used only when the date element is missing. A present element without a format
        // attribute gives Format "", since GetAttribute returns "" rather than null.
        return new iXML.DocumentDate { DateTimeString = d?.InnerText ?? "", Format = d?.GetAttribute("format") ?? "102" };
    }

    /// <summary>
    /// Generic so that subtypes of DocumentNote can be read with the same three fields.
    /// </summary>
    internal T ReadNote<T>(XmlNode n) where T : iXML.DocumentNote, new() => new T { Content = Text(n, "ram:Content"), SubjectCode = Text(n, "ram:SubjectCode"), ContentCode = Text(n, "ram:ContentCode") };

    internal iXML.TradeParty ReadParty(XmlNode node, string path)
    {
        iXML.TradeParty p = new iXML.TradeParty();
        XmlNode e = node?.SelectSingleNode(path, ns);
        // A missing party gives a blank TradeParty, never null, unlike ReadDocument.
        if (e == null) return p;
        const string C = "ram:DefinedTradeContact/", A = "ram:PostalTradeAddress/";
        p.ID = Text(e, "ram:ID");
        // GlobalIDs with scheme 0204 fill LeitwegID; any other fills GlobalID and its scheme. With
        // several such GlobalIDs, the last one wins.
        foreach (XmlElement g in Nodes(e, "ram:GlobalID"))
        {
            if (g.GetAttribute("schemeID") == LeitwegScheme) p.LeitwegID = g.InnerText;
            else { p.GlobalID = g.InnerText; p.GlobalIDScheme = g.GetAttribute("schemeID"); }
        }
        p.Name = Text(e, "ram:Name");
        p.RoleCode = Text(e, "ram:RoleCode");
        p.LegalID = Text(e, "ram:SpecifiedLegalOrganization/ram:ID");
        p.LegalIDScheme = Attr(e, "ram:SpecifiedLegalOrganization/ram:ID", "schemeID");
        p.PersonName = Text(e, C + "ram:PersonName");
        p.DepartmentName = Text(e, C + "ram:DepartmentName");
        p.Phone = Text(e, C + "ram:TelephoneUniversalCommunication/ram:CompleteNumber");
        p.Fax = Text(e, C + "ram:FaxUniversalCommunication/ram:CompleteNumber");
        p.Email = Text(e, C + "ram:EmailURIUniversalCommunication/ram:URIID");
        p.PostCode = Text(e, A + "ram:PostcodeCode");
        p.Street1 = Text(e, A + "ram:LineOne");
        p.Street2 = Text(e, A + "ram:LineTwo");
        p.Street3 = Text(e, A + "ram:LineThree");
        p.City = Text(e, A + "ram:CityName");
        p.Country = Text(e, A + "ram:CountryID");
        p.CountrySubDivision = Text(e, A + "ram:CountrySubDivisionName");
        p.URI = Text(e, "ram:URIUniversalCommunication/ram:URIID");
        p.URIScheme = Attr(e, "ram:URIUniversalCommunication/ram:URIID", "schemeID");
        // Tax registrations are added in document order, each with its schemeID.
        foreach (XmlNode t in Nodes(e, "ram:SpecifiedTaxRegistration/ram:ID"))
            p.TaxRegistrations.Add(new iXML.TaxRegistration { ID = t.InnerText, Scheme = ((XmlElement)t).GetAttribute("schemeID") });
        return p;
    }

    /// <summary>Reads a referenced document; into an Attachment also its URI, name and file.</summary>
    internal T ReadDocument<T>(XmlNode node, string path) where T : iXML.DeliveryNoteReferencedDocument, new()
    {
        XmlNode e = node?.SelectSingleNode(path, ns);
        // Returns null when the element is missing.
        if (e == null) return null;
        T d = new T { IssuerAssignedID = Text(e, "ram:IssuerAssignedID"), LineID = Text(e, "ram:LineID"), TypeCode = Text(e, "ram:TypeCode"), ReferenceTypeCode = Text(e, "ram:ReferenceTypeCode"), IssueDateTime = ReadDate(e, "ram:FormattedIssueDateTime") };
        if (d is iXML.Attachment a)
        {
            a.URIID = Text(e, "ram:URIID");
            a.Name = Text(e, "ram:Name");
            string data = Text(e, "ram:AttachmentBinaryObject");
            // The text is Base64-decoded; malformed text throws a FormatException from Convert,
            // which this method does not catch.
            if (data != "") a.Data = Convert.FromBase64String(data);
            a.MimeType = Attr(e, "ram:AttachmentBinaryObject", "mimeCode");
            a.FileName = Attr(e, "ram:AttachmentBinaryObject", "filename");
        }
        return d;
    }

    /// <summary>
    /// Each missing child gives "", and a missing tax point gives a blank date. T lets callers fill
    /// a subtype of Trade_Tax.
    /// </summary>
    internal T ReadTax<T>(XmlNode e) where T : iXML.Trade_Tax, new()
    {
        return new T
        {
            CalculatedAmount = Text(e, "ram:CalculatedAmount"),
            CalculatedAmountCurrencyID = Attr(e, "ram:CalculatedAmount", "currencyID"),
            TypeCode = Text(e, "ram:TypeCode"),
            ExemptionReason = Text(e, "ram:ExemptionReason"),
            BasisAmount = Text(e, "ram:BasisAmount"),
            BasisAmountCurrencyID = Attr(e, "ram:BasisAmount", "currencyID"),
            CategoryCode = Text(e, "ram:CategoryCode"),
            ExemptionReasonCode = Text(e, "ram:ExemptionReasonCode"),
            TaxPointDate = ReadDate(e, "ram:TaxPointDate"),
            DueDateTypeCode = Text(e, "ram:DueDateTypeCode"),
            RateApplicablePercent = Text(e, "ram:RateApplicablePercent")
        };
    }

    internal T ReadAllowanceCharge<T>(XmlNode e) where T : iXML.AppliedTradeAllowanceCharge, new()
    {
        T a = new T
        {
            ChargeIndicator = Text(e, "ram:ChargeIndicator/udt:Indicator") == "true",
            SequenceNumeric = Text(e, "ram:SequenceNumeric"),
            CalculationPercent = Text(e, "ram:CalculationPercent"),
            BasisAmount = Text(e, "ram:BasisAmount"),
            BasisQuantity = Text(e, "ram:BasisQuantity"),
            BasisQuantityUnitCode = Attr(e, "ram:BasisQuantity", "unitCode"),
            ActualAmount = Text(e, "ram:ActualAmount"),
            Currency = Attr(e, "ram:ActualAmount", "currencyID"),
            ReasonCode = Text(e, "ram:ReasonCode"),
            Reason = Text(e, "ram:Reason")
        };
        // Taxes are read only into the TradeAllowanceCharge subtype, mirroring AddAllowanceCharge.
        if (a is iXML.TradeAllowanceCharge tac)
            foreach (XmlNode t in Nodes(e, "ram:CategoryTradeTax")) tac.Taxes.Add(ReadTax<iXML.Trade_Tax>(t));
        return a;
    }

    internal iXML.BillingPeriod ReadPeriod(XmlNode node, string path)
    {
        XmlNode e = node?.SelectSingleNode(path, ns);
        // A missing period leaves e null, and ReadDate then gives blank dates, so a BillingPeriod
        // is always returned.
        return new iXML.BillingPeriod { StartDateTime = ReadDate(e, "ram:StartDateTime"), EndDateTime = ReadDate(e, "ram:EndDateTime") };
    }
}
