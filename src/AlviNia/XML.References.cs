/*
 * Reads and writes an invoice's document references, held in Inv: buyer and seller order,
 * contract, delivery note, despatch and receiving advice, preceding invoices, additional documents
 * with or without file data, and the procuring project. The public getters hand values back
 * through ref parameters. Several setters go through Add_ReferencedDocument and Slot, which map a
 * WhichReferencedDocument value to the document object of the invoice or of one line. The two Out
 * overloads turn a missing document into empty strings. The partial Write… methods copy these
 * objects into CII agreement, delivery and settlement elements, and ReadReferences fills them back
 * from a transaction node.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;

namespace AlviNia;

using Which = iXML.WhichReferencedDocument;

public partial class XML
{
    /// <summary>
    /// Buyer true returns the buyer's order number and false the seller's; only the ID comes back,
    /// not the date.
    /// </summary>
    public string get_OrderNumber(bool Buyer) => (Buyer ? Inv.BuyerOrderReferencedDocument : Inv.SellerOrderReferencedDocument).IssuerAssignedID;

    /// <summary>
    /// Position -1 targets the invoice-level delivery note, so a second call overwrites the first
    /// instead of adding one; LineID becomes that note's referenced line ID.
    /// </summary>
    public void AddDeliveryNote(string DocumentID, string DocumentDate, string DocumentDateFormat, string LineID = "") => Add_ReferencedDocument(Which.DeliveryNoteReferencedDocument, -1, DocumentID, LineID, DocumentDate, DocumentDateFormat);

    /// <summary>
    /// There is one contract reference per invoice: each call overwrites its ID and date in place
    /// and clears its line ID.
    /// </summary>
    public void AddContractReferencedDocument(string IssuerAssignedID, string DocumentDate = "", string DocumentDateFormat = "") => Add_ReferencedDocument(Which.ContractReferencedDocument, -1, IssuerAssignedID, "", DocumentDate, DocumentDateFormat);

    /// <summary>
    /// When no contract date was set, Out gives back an empty DocumentDate and an empty format, so
    /// a caller can test DocumentDate for "" to see whether a date exists.
    /// </summary>
    public void GetContractReferencedDocument(ref string IssuerAssignedID, [Optional, DefaultParameterValue("")] ref string DocumentDate, [Optional, DefaultParameterValue("")] ref string DocumentDateFormat) => IssuerAssignedID = Out(Inv.ContractReferencedDocument, ref DocumentDate, ref DocumentDateFormat);

    public void GetSpecifiedProcuringProject(ref string ProjectID, [Optional, DefaultParameterValue("")] ref string ProjectName) => (ProjectID, ProjectName) = (Inv.ProcuringProjectID, Inv.ProcuringProjectName);

    /// <summary>
    /// Both fields are written together, so a call that passes only ProjectID also clears an
    /// earlier project name, because ProjectName defaults to empty.
    /// </summary>
    public void AddSpecifiedProcuringProject(string ProjectID, string ProjectName = "") => (Inv.ProcuringProjectID, Inv.ProcuringProjectName) = (ProjectID, ProjectName);

    /// <summary>
    /// Slot has no entry for the seller order, so this replaces the whole object instead of filling
    /// an existing slot; an empty DocumentDateFormat is stored as "102" by Date.
    /// </summary>
    public void AddSellerAssignedID(string SellerAssignedID, string DocumentDate = "", string DocumentDateFormat = "") => Inv.SellerOrderReferencedDocument = new() { IssuerAssignedID = SellerAssignedID, IssueDateTime = Date(DocumentDate, DocumentDateFormat) };

    /// <summary>
    /// Fills the invoice-level buyer order and clears its line ID; AddBuyerOrderReferencedDocument
    /// is the variant that can target one line.
    /// </summary>
    public void AddBuyerAssignedID(string BuyerAssignedID, string DocumentDate = "", string DocumentDateFormat = "") => Add_ReferencedDocument(Which.BuyerOrderReferencedDocument, -1, BuyerAssignedID, "", DocumentDate, DocumentDateFormat);

    /// <summary>
    /// Looks up the invoice line whose LineID equals DocumentID and writes the buyer order
    /// reference onto that line; an empty DocumentID leaves p at -1, which means the invoice
    /// itself. Example: with lines "1", "2" and "3", DocumentID "3" gives p = 2 and Slot is called
    /// with position 2; DocumentID "9" gives -1.
    /// </summary>
    public void AddBuyerOrderReferencedDocument(string IssuerAssignedID, string DocumentDate, string DocumentDateFormat, string DocumentID = "", string LineID = "")
    {
        // DocumentID: the invoice line (LineID) answering order line LineID; empty for the invoice.
        int p = DocumentID == "" ? -1 : Inv.TradeItems.FindIndex(t => t.LineID == DocumentID);
        // The DocumentID test separates a failed lookup from the invoice-level case, which is also
        // -1; on a failed lookup only LastError is set and nothing is written.
        if (p < 0 && DocumentID != "") LastError = "There is no line " + DocumentID + ".";
        else Add_ReferencedDocument(Which.BuyerOrderReferencedDocument, p, IssuerAssignedID, LineID, DocumentDate, DocumentDateFormat);
    }

    public int InvoiceReferencedDocuments() => Inv.InvoiceReferencedDocuments.Count;

    public void GetInvoiceReferencedDocument(int Index, ref string InvoiceReferencedDocument, ref string InvoiceReferencedDocumentDate, [Optional, DefaultParameterValue("")] ref string InvoiceReferencedDocumentDateFormat, [Optional, DefaultParameterValue("")] ref string TypeCode)
    {
        // The index counts preceding invoices in the order they were added or read. When Item
        // yields no document, Out and the ?? give empty strings for every output.
        iXML.DeliveryNoteReferencedDocument d = Item(Inv.InvoiceReferencedDocuments, Index, "preceding invoice");
        InvoiceReferencedDocument = Out(d, ref InvoiceReferencedDocumentDate, ref InvoiceReferencedDocumentDateFormat);
        TypeCode = d?.TypeCode ?? "";
    }

    /// <summary>
    /// Counts only additional documents that carry file data, so it matches the index of
    /// GetAdditionalReferencedFile but not the index of ReadAdditionalReferencedDocument.
    /// </summary>
    public int AdditionalReferencedFileCount() => Files.Count;

    public byte[] GetAdditionalReferencedFile(int Index, ref string ID, ref string FileName, ref string MimeType, ref string IssuerAssignedID, [Optional, DefaultParameterValue("")] ref string LineID, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode, [Optional, DefaultParameterValue("")] ref string Document_Date, [Optional, DefaultParameterValue("")] ref string Name)
    {
        // f takes the date format, which this interface does not return; the method returns the
        // attachment's bytes.
        string f = "";
        return Out(Item(Files, Index, "referenced file"), ref ID, ref FileName, ref MimeType, ref IssuerAssignedID, ref LineID, ref TypeCode, ref ReferenceTypeCode, ref Document_Date, ref f, ref Name);
    }

    public byte[] GetLineItemReferencedDocument(int LineIndex, ref string URIID, ref string FileName, ref string MimeType, ref string IssuerAssignedID, [Optional, DefaultParameterValue("")] ref string LineID, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode, [Optional, DefaultParameterValue("")] ref string Document_Date)
    {
        // f is passed for both the format and the name, so both are discarded; a missing line
        // turns into empty outputs through Out's null handling.
        string f = "";
        return Out(LineItem(LineIndex)?.Agreement.ReferencedDocument, ref URIID, ref FileName, ref MimeType, ref IssuerAssignedID, ref LineID, ref TypeCode, ref ReferenceTypeCode, ref Document_Date, ref f, ref f);
    }

    /// <summary>
    /// Takes plain ints for callers that cannot pass enums or longs, and casts them to
    /// WhichReferencedFile and long.
    /// </summary>
    public bool Add_ReferencedFileVBA(int ReferencedFileType, int PositionNO, string FilePath, string IssuerAssignedID, string URIID, string LineID, string TypeCode, string Name, string ReferenceTypeCode, string IssueDateTime, string Document_DateFormat, string MimeType) => Add_ReferencedFile((iXML.WhichReferencedFile)ReferencedFileType, PositionNO, FilePath, IssuerAssignedID, URIID, LineID, TypeCode, Name, ReferenceTypeCode, IssueDateTime, Document_DateFormat, MimeType);

    /// <summary>
    /// Builds the attachment first and then reads the file. The MIME type comes from the file
    /// extension when MimeType is empty, and the file name is stored without its folder. Returns
    /// false and adds nothing when a line was asked for but LineItem found none, or when
    /// ReadAllBytes yields null.
    /// </summary>
    public bool Add_ReferencedFile(iXML.WhichReferencedFile ReferencedFileType, long PositionNO, string FilePath, string IssuerAssignedID, string URIID, string LineID, string TypeCode, string Name = "", string ReferenceTypeCode = "", string IssueDateTime = "", string Document_DateFormat = "", string MimeType = "")
    {
        bool line = ReferencedFileType == iXML.WhichReferencedFile.LineItemReferencedDocument;
        iXML.TradeItem t = line ? LineItem(PositionNO) : null;
        iXML.Attachment a = Document(IssuerAssignedID, URIID, LineID, TypeCode, Name, ReferenceTypeCode, IssueDateTime, Document_DateFormat, MimeType == "" ? Mime(FilePath) : MimeType, Path.GetFileName(FilePath));
        // && binds tighter than ||, so a missing line returns before the file is read; otherwise
        // the bytes are read and stored in a.Data within the same test.
        if (line && t == null || (a.Data = ReadAllBytes(FilePath)) == null) return false;
        // A line holds a single referenced document, so a file added here replaces any earlier one
        // on that line; invoice-level files are appended to the list instead.
        if (line) t.Agreement.ReferencedDocument = a;
        else Inv.AdditionalReferencedDocuments.Add(a);
        return true;
    }

    /// <summary>
    /// Position -1 and an empty LineID place the file on the invoice, not on a line.
    /// </summary>
    public bool Add_AdditionalReferencedFile(string FilePath, string IssuerAssignedID, string URIID, string TypeCode = "916", string Name = "", string ReferenceTypeCode = "", string IssueDateTime = "", string Document_DateFormat = "", string MimeType = "") => Add_ReferencedFile(iXML.WhichReferencedFile.AdditionalReferencedDocument, -1, FilePath, IssuerAssignedID, URIID, "", TypeCode, Name, ReferenceTypeCode, IssueDateTime, Document_DateFormat, MimeType);

    /// <summary>
    /// Casts the int to the enum and widens the position to long, for callers that cannot pass
    /// either type.
    /// </summary>
    public bool Add_ReferencedDocumentVBA(int Doctype, int PositionNo, string IssuerAssignedID, string ReferencedLineID, string IssueDateTime, string Document_DateFormat) => Add_ReferencedDocument((Which)Doctype, PositionNo, IssuerAssignedID, ReferencedLineID, IssueDateTime, Document_DateFormat);

    public void Read_ReferencedDocument(iXML.WhichReferencedDocument Doctype, long PositionNo, ref string IssuerAssignedID, ref string ReferencedLineID, [Optional, DefaultParameterValue("")] ref string IssueDateTime, [Optional, DefaultParameterValue("")] ref string Document_DateFormat)
    {
        // Reads the same slot that Add_ReferencedDocument writes; when Slot finds none, it sets
        // LastError and every output comes back empty.
        iXML.DeliveryNoteReferencedDocument d = Slot(Doctype, PositionNo);
        IssuerAssignedID = Out(d, ref IssueDateTime, ref Document_DateFormat);
        ReferencedLineID = d?.LineID ?? "";
    }

    public bool Add_ReferencedDocument(iXML.WhichReferencedDocument Doctype, long PositionNo, string IssuerAssignedID, string ReferencedLineID, string IssueDateTime = "", string Document_DateFormat = "")
    {
        // Preceding invoices form a list. An empty entry is appended first so that Slot, which
        // takes the list's last entry at invoice level, fills this new entry; each such call
        // therefore adds one reference. Every other type overwrites its single slot.
        if (PositionNo < 0 && Doctype == Which.InvoiceReferencedDocument) Inv.InvoiceReferencedDocuments.Add(new());
        iXML.DeliveryNoteReferencedDocument d = Slot(Doctype, PositionNo);
        // Writes into the object that Slot returned, so the change lands directly in the invoice
        // or in the line.
        if (d != null) (d.IssuerAssignedID, d.LineID, d.IssueDateTime) = (IssuerAssignedID, ReferencedLineID, Date(IssueDateTime, Document_DateFormat));
        return d != null;
    }

    public int AdditionalReferencedDocumentCount() => Inv.AdditionalReferencedDocuments.Count;

    public void ReadAdditionalReferencedDocument(int Index, ref string IssuerAssignedID, ref string URIID, [Optional, DefaultParameterValue("")] ref string TypeCode, [Optional, DefaultParameterValue("")] ref string Name, [Optional, DefaultParameterValue("")] ref string MimeCode, [Optional, DefaultParameterValue("")] ref string FileName, [Optional, DefaultParameterValue("")] ref string IssueDateTime, [Optional, DefaultParameterValue("")] ref string Document_DateFormat, [Optional, DefaultParameterValue("")] ref string ReferenceTypeCode, [Optional, DefaultParameterValue("")] ref string MimeType)
    {
        // l takes the line ID, which this interface does not return; MimeCode and MimeType both
        // receive the attachment's MIME type.
        string l = "";
        Out(Item(Inv.AdditionalReferencedDocuments, Index, "additional referenced document"), ref URIID, ref FileName, ref MimeType, ref IssuerAssignedID, ref l, ref TypeCode, ref ReferenceTypeCode, ref IssueDateTime, ref Document_DateFormat, ref Name);
        MimeCode = MimeType;
    }

    /// <summary>
    /// MimeCode wins over MimeType when it is non-empty, and the line ID is always empty here.
    /// </summary>
    public void Add_AdditionalReferencedDocument(string IssuerAssignedID, string URIID, string TypeCode = "916", string Name = "", string MimeCode = "", string FileName = "", string IssueDateTime = "", string Document_DateFormat = "", string ReferenceTypeCode = "", string MimeType = "") => Inv.AdditionalReferencedDocuments.Add(Document(IssuerAssignedID, URIID, "", TypeCode, Name, ReferenceTypeCode, IssueDateTime, Document_DateFormat, MimeCode == "" ? MimeType : MimeCode, FileName));

    // ReferenceTypeCode is the preceding invoice's type (UNTDID 1001): TypeCode.
    public void AddInvoiceReferencedDocument(string IssuerAssignedID, string ReferenceTypeCode, string IssueDateTime = "", string Document_DateFormat = "102") => Inv.InvoiceReferencedDocuments.Add(new() { IssuerAssignedID = IssuerAssignedID, TypeCode = ReferenceTypeCode, IssueDateTime = Date(IssueDateTime, Document_DateFormat) });

    // With a reference type code (UNTDID 1153): the invoiced object (130).
    public void AddAdditionalReferencedDocument(string ID, string ReferenceTypeCode, string IssueDateTime = "", string Document_DateFormat = "", string LineID = "") => Inv.AdditionalReferencedDocuments.Add(Document(ID, "", LineID, ReferenceTypeCode == "" ? "916" : "130", "", ReferenceTypeCode, IssueDateTime, Document_DateFormat, "", ""));

    /// <summary>
    /// The despatch and receiving advice getters read the invoice fields directly through Out, and
    /// their setters go through Add_ReferencedDocument at position -1.
    /// </summary>
    public string getDespatchAdviceReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime, [Optional, DefaultParameterValue("")] ref string Format) => Out(Inv.DespatchAdviceReferencedDocument, ref FormattedIssueDateTime, ref Format);

    public void SetDespatchAdviceReferencedDocument(string IssuerAssignedID, string FormattedIssueDateTime = "", string Format = "") => Add_ReferencedDocument(Which.DespatchAdviceReferencedDocument, -1, IssuerAssignedID, "", FormattedIssueDateTime, Format);

    public string getReceivingAdviceReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime, [Optional, DefaultParameterValue("")] ref string Format) => Out(Inv.ReceivingAdviceReferencedDocument, ref FormattedIssueDateTime, ref Format);

    /// <summary>
    /// AddDeliveryNote writes the document this getter reads.
    /// </summary>
    public string getDeliveryNoteReferencedDocument([Optional, DefaultParameterValue("")] ref string FormattedIssueDateTime, [Optional, DefaultParameterValue("")] ref string Format) => Out(Inv.DeliveryNoteReferencedDocument, ref FormattedIssueDateTime, ref Format);

    public void SetReceivingAdviceReferencedDocument(string IssuerAssignedID, string FormattedIssueDateTime = "", string Format = "") => Add_ReferencedDocument(Which.ReceivingAdviceReferencedDocument, -1, IssuerAssignedID, "", FormattedIssueDateTime, Format);

    /// <summary>
    /// FindAll builds a new list on each access, so every count or lookup filters again, and
    /// positions shift when an earlier attachment gains or loses data.
    /// </summary>
    List<iXML.Attachment> Files => Inv.AdditionalReferencedDocuments.FindAll(a => a.Data != null);

    /// <summary>Document Doctype of the invoice (PositionNo below 0; its last preceding invoice) or of line PositionNo; null with LastError.</summary>
    iXML.DeliveryNoteReferencedDocument Slot(Which Doctype, long PositionNo)
    {
        iXML.ZUGFeRD inv = Inv;
        // A negative position means the invoice itself; a position with no line returns null at
        // once, without setting LastError here.
        iXML.TradeItem t = PositionNo < 0 ? null : LineItem(PositionNo);
        if (PositionNo >= 0 && t == null) return null;
        iXML.DeliveryNoteReferencedDocument d = (t == null
            ? new[] { inv.BuyerOrderReferencedDocument, inv.ContractReferencedDocument, inv.DeliveryNoteReferencedDocument, inv.DespatchAdviceReferencedDocument, inv.ReceivingAdviceReferencedDocument, inv.InvoiceReferencedDocuments.LastOrDefault() }
            : new[] { t.Agreement.BuyerOrderReferencedDocument, null, t.Delivery.DeliveryNoteReferencedDocument, null, null, t.Settlement.InvoiceReferencedDocument }).ElementAtOrDefault((int)Doctype);
        if (d == null) LastError = (t == null ? "The invoice" : "Line " + PositionNo) + " has no " + Doctype + ".";
        return d;
    }

    /// <summary>The document's ID, and its date and format (empty without a date or document).</summary>
    static string Out(iXML.DeliveryNoteReferencedDocument d, ref string IssueDateTime, ref string Format)
    {
        // A missing document is replaced by an empty one, so callers get its default values
        // instead of a null reference.
        d ??= new();
        IssueDateTime = d.IssueDateTime.DateTimeString;
        // The format is blanked when there is no date, because Date stores "102" even for an empty
        // value.
        Format = IssueDateTime == "" ? "" : d.IssueDateTime.Format;
        return d.IssuerAssignedID;
    }

    static byte[] Out(iXML.Attachment a, ref string URIID, ref string FileName, ref string MimeType, ref string ID, ref string LineID, ref string Type, ref string RefType, ref string IssueDate, ref string Format, ref string Name)
    {
        // Same null handling as the other Out: a missing attachment gives the values of a new,
        // empty one.
        a ??= new();
        (URIID, FileName, MimeType, LineID, Type, RefType, Name) = (a.URIID, a.FileName, a.MimeType, a.LineID, a.TypeCode, a.ReferenceTypeCode, a.Name);
        // The ID, date and format come from the three-argument Out, which receives the attachment
        // as a referenced document.
        ID = Out(a, ref IssueDate, ref Format);
        return a.Data;
    }

    /// <summary>
    /// Every attachment built here gets its date through Date; Data stays unset, and
    /// Add_ReferencedFile fills it afterwards when a file is attached.
    /// </summary>
    static iXML.Attachment Document(string IssuerAssignedID, string URIID, string LineID, string TypeCode, string Name, string ReferenceTypeCode, string IssueDateTime, string Format, string MimeType, string FileName) => new() { IssuerAssignedID = IssuerAssignedID, URIID = URIID, LineID = LineID, TypeCode = TypeCode, Name = Name, ReferenceTypeCode = ReferenceTypeCode, IssueDateTime = Date(IssueDateTime, Format), MimeType = MimeType, FileName = FileName };

    /// <summary>A file's MIME type, by its extension.</summary>
    internal static string Mime(string FilePath) => Path.GetExtension(FilePath)?.ToLowerInvariant() switch { ".pdf" => "application/pdf", ".png" => "image/png", ".jpg" or ".jpeg" => "image/jpeg", ".csv" => "text/csv", _ => "application/octet-stream" };

    /// <summary>
    /// Writes the agreement references in the order of these calls, which is their order in the
    /// output, with one element for each additional document.
    /// </summary>
    partial void WriteAgreementReferences(XmlElement agreement, iXML.ZUGFeRD inv)
    {
        AddDocument(agreement, "ram:SellerOrderReferencedDocument", inv.SellerOrderReferencedDocument);
        AddDocument(agreement, "ram:BuyerOrderReferencedDocument", inv.BuyerOrderReferencedDocument);
        AddDocument(agreement, "ram:ContractReferencedDocument", inv.ContractReferencedDocument);
        foreach (iXML.Attachment a in inv.AdditionalReferencedDocuments) AddDocument(agreement, "ram:AdditionalReferencedDocument", a);
        // The procuring project is written as one group holding its ID and its name.
        AddGroup(agreement, "ram:SpecifiedProcuringProject", "ram:ID", inv.ProcuringProjectID, "ram:Name", inv.ProcuringProjectName);
    }

    /// <summary>
    /// The delivery references follow the order of these calls: despatch advice, receiving advice,
    /// then delivery note.
    /// </summary>
    partial void WriteDeliveryReferences(XmlElement delivery, iXML.ZUGFeRD inv)
    {
        AddDocument(delivery, "ram:DespatchAdviceReferencedDocument", inv.DespatchAdviceReferencedDocument);
        AddDocument(delivery, "ram:ReceivingAdviceReferencedDocument", inv.ReceivingAdviceReferencedDocument);
        AddDocument(delivery, "ram:DeliveryNoteReferencedDocument", inv.DeliveryNoteReferencedDocument);
    }

    /// <summary>
    /// Writes one element for each preceding invoice, in list order.
    /// </summary>
    partial void WriteSettlementReferences(XmlElement settlement, iXML.ZUGFeRD inv) => inv.InvoiceReferencedDocuments.ForEach(d => AddDocument(settlement, "ram:InvoiceReferencedDocument", d));

    /// <summary>
    /// Ref returns a new empty document when the element is absent, so every single slot is
    /// non-null after reading and Slot or Add_ReferencedDocument can fill it later.
    /// </summary>
    partial void ReadReferences(XmlNode transaction, iXML.ZUGFeRD inv)
    {
        // ram:* is the header's agreement, delivery or settlement.
        iXML.DeliveryNoteReferencedDocument Ref(string name) => ReadDocument<iXML.DeliveryNoteReferencedDocument>(transaction, "ram:*/ram:" + name + "ReferencedDocument") ?? new();
        inv.SellerOrderReferencedDocument = Ref("SellerOrder");
        inv.BuyerOrderReferencedDocument = Ref("BuyerOrder");
        inv.ContractReferencedDocument = Ref("Contract");
        inv.DespatchAdviceReferencedDocument = Ref("DespatchAdvice");
        inv.ReceivingAdviceReferencedDocument = Ref("ReceivingAdvice");
        inv.DeliveryNoteReferencedDocument = Ref("DeliveryNote");
        inv.ProcuringProjectID = Text(transaction, "ram:*/ram:SpecifiedProcuringProject/ram:ID");
        inv.ProcuringProjectName = Text(transaction, "ram:*/ram:SpecifiedProcuringProject/ram:Name");
        // Entries are appended to the lists as they stand, so documents already in Inv stay; the
        // path "." reads the matched node itself.
        foreach (XmlNode x in Nodes(transaction, "ram:*/ram:AdditionalReferencedDocument")) inv.AdditionalReferencedDocuments.Add(ReadDocument<iXML.Attachment>(x, "."));
        foreach (XmlNode x in Nodes(transaction, "ram:*/ram:InvoiceReferencedDocument")) inv.InvoiceReferencedDocuments.Add(ReadDocument<iXML.DeliveryNoteReferencedDocument>(x, "."));
    }
}
