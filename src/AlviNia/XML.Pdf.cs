/*
 * Reads invoice XML, XMP metadata and embedded files out of ZUGFeRD, Factur-X and XRechnung PDFs,
 * and writes PDFs with an invoice and other files embedded, upgraded to PDF/A-3 when asked or when
 * the input already is PDF/A. The public XML members turn paths and streams into byte arrays and
 * pass them to PdfFile, which opens them with PDFsharp. Every change goes through PdfFile.Change,
 * which runs an edit callback, adds the PDF/A parts and hands over to Save. For PDF/A output, Save
 * appends the PDF/A XMP as an incremental update. Two fields carry state between calls:
 * filesToAttach queues files for the next stream merge, and loadedAttachments holds what
 * LoadPDF2Mem read last, which the index-based members then use.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Security;
using System.Text;
using System.Xml;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Advanced;
using PdfSharp.Pdf.IO;

namespace AlviNia;

public partial class XML
{
    /// <summary>Files named through AddFile2Attach; the next merge embeds them.</summary>
    readonly List<string> filesToAttach = new();

    /// <summary>The attachments of the PDF that LoadPDF2Mem read (Index counts from 0).</summary>
    List<iXML.PDFAttachment> loadedAttachments = new();

    /// <summary>Writes what make gives (null: it failed) to path, not over a file unless DoOverWrite.</summary>
    bool BytesToFile(string path, bool DoOverWrite, Func<byte[]> make)
    {
        // The existence check runs before make, so a refused write does no PDF work; with
        // DoOverWrite true an existing file is replaced by File.WriteAllBytes.
        if (File.Exists(path) && !DoOverWrite)
        {
            LastError = "The file exists and DoOverWrite is off: " + path;
            return false;
        }
        return Attempt(false, () =>
        {
            // A null from make means the producer failed: nothing is written and the lambda yields
            // false, so no empty file appears.
            byte[] bytes = make();
            if (bytes != null) File.WriteAllBytes(path, bytes);
            return bytes != null;
        });
    }

    iXML.PDFAttachment LoadedAttachment(int Index)
    {
        // Indexes refer to the list LoadPDF2Mem stored last. An index out of range, including any
        // call made before a load, gives null and a LastError message.
        if (Index >= 0 && Index < loadedAttachments.Count) return loadedAttachments[Index];
        LastError = "No attachment at index " + Index;
        return null;
    }

    /// <summary>
    /// InvoiceXml takes the first attachment whose name ends in .xml (any case) and whose UTF-8
    /// text contains "CrossIndustry". StreamReader decodes the bytes, honouring a byte order mark.
    /// When Attempt yields no bytes, the result is "".
    /// </summary>
    public string ExtractXML(string InvoicePath) => Attempt(null, () => PdfFile.InvoiceXml(File.ReadAllBytes(InvoicePath))) is byte[] xml ? new StreamReader(new MemoryStream(xml)).ReadToEnd() : "";

    /// <summary>
    /// Paths are only stored here and read when the next stream merge runs.
    /// </summary>
    public void AddFile2Attach(string FilePath) => filesToAttach.Add(FilePath);

    /// <summary>
    /// The owner password opens encrypted PDFs. The array keeps the name tree order of the embedded
    /// files.
    /// </summary>
    public iXML.PDFAttachment[] get_PDFAttachments(string InputPDFPath, string OwnwerPass = "", string Licensekey = "") => Attempt(null, () => PdfFile.Attachments(File.ReadAllBytes(InputPDFPath), OwnwerPass).ToArray());

    public string get_PDFMetaData_STR(string InputPDF, string Licensekey = "") => Attempt("", () =>
    {
        // Read-only access is enough because only the catalog's /Metadata stream is read; a PDF
        // without it throws here instead of returning null.
        using (var doc = PdfReader.Open(InputPDF, PdfDocumentOpenMode.ReadOnly))
            return PdfFile.Xmp(doc) ?? throw new InvalidDataException("The PDF holds no XMP metadata.");
    });

    public bool PDFAMetaProperties(string InputPDF, ref string ZUGFeRD_Version, ref string ZUGFeRD_Level, ref string ZUGFeRD_FileName, [Optional, DefaultParameterValue("")] string Licensekey, [Optional, DefaultParameterValue("")] ref string ZUGFeRD_DocumentType, [Optional, DefaultParameterValue("")] ref string XMLMetaDataSTR)
    {
        string xmp = get_PDFMetaData_STR(InputPDF);
        // An empty XMP string stops at once. Otherwise FacturX must find a DocumentType, or the
        // whole call returns false and every ref argument keeps its value.
        string[] fx = xmp == "" ? null : Attempt(null, () => PdfFile.FacturX(xmp) ?? throw new InvalidDataException("The XMP holds no Factur-X values."));
        // fx follows FxNames order (DocumentType, DocumentFileName, Version, ConformanceLevel),
        // hence the crossed assignment to the ref parameters.
        if (fx == null) return false;
        (ZUGFeRD_DocumentType, ZUGFeRD_FileName, ZUGFeRD_Version, ZUGFeRD_Level) = (fx[0], fx[1], fx[2], fx[3]);
        XMLMetaDataSTR = xmp;
        return true;
    }

    public XmlDocument get_PDFMetaData_XML(string InputPDF, string Licensekey = "")
    {
        string xmp = get_PDFMetaData_STR(InputPDF);
        // An empty string means get_PDFMetaData_STR failed, so null is returned without parsing.
        return xmp == "" ? null : Attempt(null, () => PdfFile.LoadXml(xmp));
    }

    /// <summary>
    /// Copies each attachment's fields one to one; the ?. passes a failed read through as null
    /// rather than as an empty array.
    /// </summary>
    public SelravioPDF.NET.PDF.File_Attachment[] FileAttachments(string InputPDF, string OwnwerPass = "", bool ForceLiveCycleMode = false, string Licensekey = "") =>
        get_PDFAttachments(InputPDF, OwnwerPass)?.Select(a => new SelravioPDF.NET.PDF.File_Attachment { FileName = a.FileName, Description = a.Description, MimeType = a.MimeType, FileData = a.Data }).ToArray();

    /// <summary>
    /// The output path is checked before the input PDF is read, so an existing target without
    /// DoOverwrite fails without opening the PDF.
    /// </summary>
    public bool ExportZUGFeRDXML2Disk(string InputPDFPath, string OutputXMLPath, string Licensekey = "", bool DoOverwrite = false) => BytesToFile(OutputXMLPath, DoOverwrite, () => PdfFile.InvoiceXml(File.ReadAllBytes(InputPDFPath)));

    public byte[] GetZUGFeRD_XMLfromPDF(string InputPDF, [Optional, DefaultParameterValue("")] string Licensekey, [Optional, DefaultParameterValue(0)] ref int DataLenght)
    {
        byte[] xml = Attempt(null, () => PdfFile.InvoiceXml(File.ReadAllBytes(InputPDF)));
        // DataLenght is set on every path, and is 0 when no invoice XML was found.
        DataLenght = xml?.Length ?? 0;
        return xml;
    }

    // ConverDecimalDot2Comma concerns invoice text, which a PDF alone has not.
    public bool ConvertPDF2PDFA(string InputPDF, string OutputPDF, string Licensekey, bool ConverDecimalDot2Comma = false) => BytesToFile(OutputPDF == "" ? InputPDF : OutputPDF, true, () => PdfFile.Change(File.ReadAllBytes(InputPDF), "", true, doc => null));

    /// <summary>
    /// pdfa is false here, yet Change still writes PDF/A-3 when the input's XMP declares a PDF/A
    /// part. The edit returns null, so the input's Factur-X values are kept.
    /// </summary>
    public bool AddAttachments2PDF(string InputPDF, string[] AttachmentFileList, string OutPutPDF, bool DoOverWrite, string Licensekey) => BytesToFile(OutPutPDF, DoOverWrite, () => PdfFile.Change(File.ReadAllBytes(InputPDF), "", false, doc =>
    {
        // Embedding is by bare file name. Two list entries with the same name leave only the later
        // one, and a file already in the PDF under that name is replaced.
        foreach (string f in AttachmentFileList)
            PdfFile.Embed(doc, Path.GetFileName(f), File.ReadAllBytes(f), "Unspecified");
        return null;
    }));

    /// <summary>
    /// PdfFile.Bytes copies from the stream's current position to its end; the stream is neither
    /// rewound nor closed here.
    /// </summary>
    public byte[] GetZUGFeRD_XMLfromPDFStream(Stream InputPDFStream, string Licensekey = "") => Attempt(null, () => PdfFile.InvoiceXml(PdfFile.Bytes(InputPDFStream)));

    public Stream GetZUGFeRD_XMLStreamfromPDFStream(Stream InputPDFStream, string Licensekey = "") => GetZUGFeRD_XMLfromPDFStream(InputPDFStream) is byte[] xml ? new MemoryStream(xml) : null;

    public bool MergeXMLStreamIntoPDFStream(Stream XMLData, Stream PDFInputStream, ref Stream PDFOutputStream, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "")
    {
        // A null output stream is replaced by a new MemoryStream, which is handed back through the
        // ref even when the merge fails.
        Stream output = PDFOutputStream ?? new MemoryStream();
        bool done = Attempt(false, () =>
        {
            byte[] xml = PdfFile.Bytes(XMLData);
            // InvoiceValues throws for XML without a known guideline ID before the PDF is opened.
            // Its second value is the name the invoice is embedded under.
            string[] fx = PdfFile.InvoiceValues(xml);
            byte[] pdf = PdfFile.Change(PdfFile.Bytes(PDFInputStream), "", true, doc =>
            {
                // The invoice goes in first as "Alternative", which also removes any factur-x.xml
                // or xrechnung.xml already present, so the result carries only one of them.
                PdfFile.Embed(doc, fx[1], xml, "Alternative");
                // Queued files and AdditionalFile are embedded as "Supplement"; empty entries are
                // skipped, so the default "" adds nothing.
                foreach (string f in filesToAttach.Append(AdditionalFile).Where(f => !string.IsNullOrEmpty(f)))
                    PdfFile.Embed(doc, Path.GetFileName(f), File.ReadAllBytes(f), "Supplement");
                // Only non-empty values overwrite the document information. XmpFor builds the XMP
                // from doc.Info after this edit, so the same values reach dc:title, dc:creator,
                // dc:description and pdf:Keywords.
                foreach (var (key, value) in new[] { ("/Author", Author), ("/Title", Title), ("/Subject", Subject), ("/Keywords", Keywords) })
                    if (!string.IsNullOrEmpty(value)) doc.Info.Elements.SetString(key, value);
                // Returning fx makes Change write these Factur-X values into the XMP instead of
                // those the input PDF had.
                return fx;
            });
            output.Write(pdf, 0, pdf.Length);
            // Rewinding lets the caller read the result at once; a stream that cannot seek is left
            // at its end.
            if (output.CanSeek) output.Position = 0;
            // The queue is cleared only after a successful write, so a failed merge keeps the
            // queued files for another try.
            filesToAttach.Clear();
            return true;
        });
        PDFOutputStream = output;
        return done;
    }

    /// <summary>
    /// An empty PDFOutputPath writes over the input PDF, which exists, so that case succeeds only
    /// with DoOverWrite true.
    /// </summary>
    public bool MergeXMLIntoTargetPDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "") => BytesToFile(PDFOutputPath == "" ? PDFInputPath : PDFOutputPath, DoOverWrite, () =>
    {
        // The input PDF is read fully into memory before BytesToFile writes, which is what lets
        // the output path be the input file itself.
        Stream output = new MemoryStream();
        using (var xml = File.OpenRead(XMLPath))
            return MergeXMLStreamIntoPDFStream(xml, new MemoryStream(File.ReadAllBytes(PDFInputPath)), ref output, AdditionalFile, LicenseKey, Author, Title, Subject, Keywords)
                ? ((MemoryStream)output).ToArray() : null;
    });

    public bool MergeXMLIntoPDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "") => MergeXMLIntoTargetPDF(XMLPath, PDFInputPath, PDFOutputPath, DoOverWrite, AdditionalFile, LicenseKey, Author, Title, Subject, Keywords);

    /// <summary>
    /// The merge runs only when WaitForFile returns true.
    /// </summary>
    public bool MergeXMLIntoPDFWait4PDF(string XMLPath, string PDFInputPath, string PDFOutputPath, bool DoOverWrite = false, int waitTimeInMilliseconds = 0, string AdditionalFile = "", string LicenseKey = "", string Author = "", string Title = "", string Subject = "", string Keywords = "") => WaitForFile(PDFInputPath, waitTimeInMilliseconds)
        && MergeXMLIntoTargetPDF(XMLPath, PDFInputPath, PDFOutputPath, DoOverWrite, AdditionalFile, LicenseKey, Author, Title, Subject, Keywords);

    // Opened for change, PDFsharp gives the document a new file identifier (its second /ID).
    public byte[] ChangePDF_hashFingerPrint(byte[] InputBytes, string PDFPassword = "", string Licensekey = "") => Attempt(null, () => PdfFile.Change(InputBytes, PDFPassword, false, doc => null));

    public bool LoadPDF2Mem(string PDFFilePath, string OwnwerPass = "", string LicenseKey = "")
    {
        iXML.PDFAttachment[] list = get_PDFAttachments(PDFFilePath, OwnwerPass);
        // On failure the previous list stays, so earlier indexes still work and the false return
        // is the only sign.
        loadedAttachments = list?.ToList() ?? loadedAttachments;
        return list != null;
    }

    public void CloseAll() => loadedAttachments = new();

    /// <summary>
    /// With an empty path, this is the count of the list loaded last. With a path, that PDF is
    /// loaded first, replacing the list, and a failed load gives 0. For example, a PDF with two
    /// files gives 2 and makes indexes 0 and 1 valid.
    /// </summary>
    public int get_AttachmentCount(string InputPDF = "", string OwnwerPass = "", string LicenseKey = "") => InputPDF != "" && !LoadPDF2Mem(InputPDF, OwnwerPass) ? 0 : loadedAttachments.Count;

    public byte[] get_AttachmentBytes(int Index) => LoadedAttachment(Index)?.Data;

    public string get_AttachmentName(int Index) => LoadedAttachment(Index)?.FileName ?? "";

    public bool SaveAttachment(string TargetPath, int Index, bool DoOverWrite = false)
    {
        iXML.PDFAttachment a = LoadedAttachment(Index);
        // When TargetPath is an existing directory, the attachment's own file name is appended;
        // any other path is used as the file name itself.
        return a != null && BytesToFile(Directory.Exists(TargetPath) ? Path.Combine(TargetPath, a.FileName) : TargetPath, DoOverWrite, () => a.Data);
    }
}

/// <summary>The PDF/A-3 and attachment work of the ZUGFeRD PDF members, on PDFsharp.</summary>
internal static class PdfFile
{
    /// <summary>
    /// The same URI serves as the fx prefix's namespace and as the extension schema's namespaceURI
    /// in XmpFor. The two must match for the fx properties to count as declared.
    /// </summary>
    const string FxNamespace = "urn:factur-x:pdfa:CrossIndustryDocument:invoice:1p0#";

    /// <summary>
    /// This order is shared by FacturX, InvoiceValues and XmpFor: 0 document type, 1 file name, 2
    /// version, 3 conformance level.
    /// </summary>
    static readonly string[] FxNames = { "DocumentType", "DocumentFileName", "Version", "ConformanceLevel" };

    internal static byte[] Bytes(Stream s)
    {
        var m = new MemoryStream();
        s.CopyTo(m);
        return m.ToArray();
    }

    internal static XmlDocument LoadXml(string xml)
    {
        var d = new XmlDocument();
        // Encoding.UTF8.GetString keeps a leading byte order mark as U+FEFF, which XmlDocument
        // would reject at the root, so it is trimmed first.
        d.LoadXml(xml.TrimStart('\uFEFF'));
        return d;
    }

    /// <summary>
    /// Matching by local name ignores prefixes and namespaces, and finds a property whether the XMP
    /// writes it as an element or as an attribute of rdf:Description. The first match in document
    /// order wins, and a missing one gives "".
    /// </summary>
    static string Value(XmlDocument d, string name) =>
        d.SelectSingleNode($"//*[local-name()='{name}']|//@*[local-name()='{name}']")?.InnerText ?? "";

    /// <summary>The Factur-X values for an invoice XML, from its guideline ID.</summary>
    internal static string[] InvoiceValues(byte[] xml)
    {
        XmlDocument d = new();
        d.Load(new MemoryStream(xml));
        // Lower-casing makes the checks below case-insensitive. A missing ID throws, so no merge
        // goes on with unknown values.
        string g = d.SelectSingleNode("//*[local-name()='GuidelineSpecifiedDocumentContextParameter']/*[local-name()='ID']")?.InnerText.ToLowerInvariant()
            ?? throw new InvalidDataException("The XML holds no guideline ID: it is no ZUGFeRD / XRechnung invoice.");
        // Order matters because IDs contain several names.
        // urn:cen.eu:en16931:2017#compliant#urn:factur-x.eu:1p0:basic holds both "basic" and
        // "en16931" and yields BASIC. "basicwl" must come before "basic", and "xrechnung" comes
        // first because XRechnung IDs also name en16931.
        string level = g.Contains("xrechnung") ? "XRECHNUNG" : g.Contains("extended") ? "EXTENDED" : g.Contains("basicwl") ? "BASIC WL"
            : g.Contains("basic") ? "BASIC" : g.Contains("minimum") ? "MINIMUM" : g.Contains("en16931") ? "EN 16931"
            : throw new InvalidDataException("Unknown guideline ID: " + g);
        // XRECHNUNG is the only level embedded as xrechnung.xml; every other level uses
        // factur-x.xml, with version 1.0.
        return new[] { "INVOICE", level == "XRECHNUNG" ? "xrechnung.xml" : "factur-x.xml", "1.0", level };
    }

    internal static string[] FacturX(string xmp)
    {
        XmlDocument d = LoadXml(xmp);
        string[] v = FxNames.Select(n => Value(d, n)).ToArray();
        // Only an empty DocumentType counts as absent; the other three values may be "" in the
        // returned array.
        return v[0] == "" ? null : v;
    }

    /// <summary>
    /// UnfilteredValue gives the decoded stream bytes, so compressed metadata still reads as text;
    /// a PDF without /Metadata gives null.
    /// </summary>
    internal static string Xmp(PdfDocument doc) => doc.Internals.Catalog.Elements.GetDictionary("/Metadata")?.Stream?.UnfilteredValue is byte[] x ? Encoding.UTF8.GetString(x) : null;

    /// <summary>Name and file specification of the EmbeddedFiles name tree's files.</summary>
    static List<(string, PdfItem)> Files(PdfDocument doc)
    {
        var list = new List<(string, PdfItem)>();
        void Walk(PdfDictionary node)
        {
            // A name tree node carries /Names, a flat array alternating name and file
            // specification, or /Kids. Checking both covers the root, intermediate nodes and
            // leaves.
            PdfArray names = node?.Elements.GetArray("/Names"), kids = node?.Elements.GetArray("/Kids");
            // k + 1 < Count leaves out a trailing name that has no value.
            for (int k = 0; names != null && k + 1 < names.Elements.Count; k += 2)
                list.Add((names.Elements.GetString(k), names.Elements[k + 1]));
            for (int k = 0; kids != null && k < kids.Elements.Count; k++)
                Walk(kids.Elements.GetDictionary(k));
        }
        // A PDF without /Names or /EmbeddedFiles passes null, and Walk then adds nothing, giving
        // an empty list.
        Walk(doc.Internals.Catalog.Elements.GetDictionary("/Names")?.Elements.GetDictionary("/EmbeddedFiles"));
        return list;
    }

    /// <summary>
    /// Tree entries may be indirect references or direct dictionaries; anything else becomes null.
    /// </summary>
    static PdfDictionary Deref(PdfItem item) => (item is PdfReference r ? r.Value : item) as PdfDictionary;

    static string FileName(PdfDictionary spec)
    {
        // /UF is the Unicode file name; /F is used when /UF is absent or empty.
        string name = spec.Elements.GetString("/UF");
        return name != "" ? name : spec.Elements.GetString("/F");
    }

    internal static List<iXML.PDFAttachment> Attachments(byte[] pdf, string password)
    {
        using (var doc = PdfReader.Open(new MemoryStream(pdf), password, PdfDocumentOpenMode.ReadOnly))
            return Files(doc).Select(f =>
            {
                // The stream sits under /EF, again preferring /UF over /F. Names such as
                // /Alternative come back with their slash, which is trimmed below.
                PdfDictionary spec = Deref(f.Item2), ef = spec.Elements.GetDictionary("/EF");
                PdfDictionary file = ef.Elements.GetDictionary("/UF") ?? ef.Elements.GetDictionary("/F");
                return new iXML.PDFAttachment { FileName = FileName(spec), Description = spec.Elements.GetString("/Desc"), MimeType = file.Elements.GetName("/Subtype").TrimStart('/'), AFRelationship = spec.Elements.GetName("/AFRelationship").TrimStart('/'), Data = file.Stream.UnfilteredValue };
            }).ToList();
    }

    /// <summary>The first XML attachment holding a Cross Industry document.</summary>
    internal static byte[] InvoiceXml(byte[] pdf) =>
        Attachments(pdf, "").FirstOrDefault(a => a.FileName.EndsWith(".xml", StringComparison.OrdinalIgnoreCase)
            && Encoding.UTF8.GetString(a.Data).Contains("CrossIndustry"))?.Data
        ?? throw new InvalidDataException("The PDF holds no ZUGFeRD / XRechnung invoice XML.");

    /// <summary>Embeds a file (replacing one of that name) into the EmbeddedFiles name tree and /AF, as PDF/A-3 asks.</summary>
    internal static void Embed(PdfDocument doc, string name, byte[] data, string relationship)
    {
        // Files ending in .xml are typed text/xml; any other type comes from XML.Mime.
        var stream = new PdfEmbeddedFileStream(doc, new MemoryStream(data));
        stream.Elements.SetName("/Subtype", "/" + (name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase) ? "text/xml" : XML.Mime(name)));
        var spec = new PdfFileSpecification(doc, stream, name);
        spec.Elements.SetName("/AFRelationship", "/" + relationship);
        // Registering spec as an indirect object gives it the Reference that both the name tree
        // and /AF point to.
        doc.Internals.AddObject(spec);
        PdfCatalog catalog = doc.Internals.Catalog;
        // The invoice XML also replaces one written under the other standard's name.
        bool Replaced(string n) => n == name || relationship == "Alternative" && (n == "factur-x.xml" || n == "xrechnung.xml");
        // The tree is rebuilt sorted by ordinal name, because name tree keys must be in order. For
        // example, a PDF holding factur-x.xml and logo.png that gets xrechnung.xml as Alternative
        // ends up with logo.png and xrechnung.xml.
        var files = Files(doc).Where(f => !Replaced(f.Item1)).Append((name, spec.Reference)).OrderBy(f => f.Item1, StringComparer.Ordinal);
        var tree = new PdfDictionary(doc);
        // The result is one flat /Names array, so any /Kids structure in the input becomes a
        // single node.
        tree.Elements["/Names"] = new PdfArray(doc, files.SelectMany(f => new[] { new PdfString(f.Item1), f.Item2 }).ToArray());
        catalog.Names.Elements["/EmbeddedFiles"] = tree;
        PdfArray af = catalog.Elements.GetArray("/AF") ?? new PdfArray(doc);
        // /AF is rebuilt with the same filter, so it and the name tree drop and add the same
        // files.
        catalog.Elements["/AF"] = new PdfArray(doc, af.Elements.Where(f => !Replaced(FileName(Deref(f)))).Append(spec.Reference).ToArray());
    }

    /// <summary>PDF 1.7 and an sRGB output intent.</summary>
    static void MakePdfA(PdfDocument doc)
    {
        // doc.Version counts tenths, so 17 means PDF 1.7; a higher version is kept.
        if (doc.Version < 17) doc.Version = 17;
        PdfCatalog catalog = doc.Internals.Catalog;
        // An existing output intent is kept, and no second profile is added.
        if (catalog.Elements.GetArray("/OutputIntents") != null) return;
        var profile = new PdfDictionary(doc);
        using (Stream icc = typeof(PdfFile).Assembly.GetManifestResourceStream("AlviNia.sRGB.icc"))
            profile.CreateStream(Bytes(icc));
        // /N 3 declares three colour components, as an RGB profile needs.
        profile.Elements.SetInteger("/N", 3);
        doc.Internals.AddObject(profile);
        var intent = new PdfDictionary(doc);
        intent.Elements.SetName("/Type", "/OutputIntent");
        // /GTS_PDFA1 is the output intent subtype PDF/A uses for all its parts.
        intent.Elements.SetName("/S", "/GTS_PDFA1");
        intent.Elements.SetString("/OutputConditionIdentifier", "sRGB");
        intent.Elements.SetReference("/DestOutputProfile", profile);
        catalog.Elements["/OutputIntents"] = new PdfArray(doc, intent);
    }

    /// <summary>
    /// Lets edit change a PDF. A PDF/A input (or pdfa) is saved as PDF/A-3B, keeping the
    /// input's Factur-X values unless edit returns new ones.
    /// </summary>
    internal static byte[] Change(byte[] pdf, string password, bool pdfa, Func<PdfDocument, string[]> edit)
    {
        using var doc = PdfReader.Open(new MemoryStream(pdf), password, PdfDocumentOpenMode.Modify);
        // The XMP is read before edit runs and before Save removes /Metadata.
        string xmp = Xmp(doc);
        // Values returned by the edit win. Otherwise the input's Factur-X values are used, and
        // without them fx is null, so XmpFor writes no fx section.
        string[] fx = edit(doc) ?? (xmp == null ? null : FacturX(xmp));
        // A pdfaid part of any value in the input's XMP forces PDF/A output, so a PDF/A input
        // stays PDF/A after any change.
        pdfa |= xmp != null && Value(LoadXml(xmp), "part") != "";
        if (pdfa) MakePdfA(doc);
        return Save(doc, fx, pdfa);
    }

    /// <summary>
    /// Invariant culture with zzz gives fixed separators and the local offset as +hh:mm, the form
    /// XMP dates take.
    /// </summary>
    static string Iso(DateTime t) => t.ToString("yyyy-MM-dd'T'HH:mm:sszzz", CultureInfo.InvariantCulture);

    /// <summary>PDF/A-3B XMP from the document information, with the Factur-X values and their schema.</summary>
    static string XmpFor(PdfDocumentInformation info, string[] fx)
    {
        // The begin attribute holds U+FEFF, which becomes a UTF-8 byte order mark when Save
        // encodes the packet.
        var s = new StringBuilder("<?xpacket begin=\"\uFEFF\" id=\"W5M0MpCehiHzreSzNTczkc9d\"?><x:xmpmeta xmlns:x=\"adobe:ns:meta/\"><rdf:RDF xmlns:rdf=\"http://www.w3.org/1999/02/22-rdf-syntax-ns#\">");
        // ns holds prefix="uri without the closing quote, which Add supplies. This is why the
        // extension call can pass several declarations with only the last one left open.
        void Add(string ns, string body) => s.Append("<rdf:Description rdf:about=\"\" xmlns:" + ns + "\">" + body + "</rdf:Description>\n");
        // An empty value emits nothing. Tag("dc:title", "A&B", "Alt") gives
        // <dc:title><rdf:Alt><rdf:li xml:lang="x-default">A&amp;B</rdf:li></rdf:Alt></dc:title>;
        // "Seq" leaves out the language.
        string Tag(string tag, string value, string list = null) => value == "" ? "" : $"<{tag}>"
            + (list == null ? SecurityElement.Escape(value) : $"<rdf:{list}><rdf:li{(list == "Alt" ? " xml:lang=\"x-default\"" : "")}>{SecurityElement.Escape(value)}</rdf:li></rdf:{list}>")
            + $"</{tag}>";
        // This pdfaid:part is what Change's check finds when the output is edited again.
        Add("pdfaid=\"http://www.aiim.org/pdfa/ns/id/", "<pdfaid:part>3</pdfaid:part><pdfaid:conformance>B</pdfaid:conformance>");
        Add("dc=\"http://purl.org/dc/elements/1.1/", Tag("dc:title", info.Title, "Alt") + Tag("dc:creator", info.Author, "Seq") + Tag("dc:description", info.Subject, "Alt"));
        Add("pdf=\"http://ns.adobe.com/pdf/1.3/", Tag("pdf:Producer", info.Producer) + Tag("pdf:Keywords", info.Keywords));
        Add("xmp=\"http://ns.adobe.com/xap/1.0/", Tag("xmp:CreatorTool", info.Creator) + Tag("xmp:CreateDate", Iso(info.CreationDate)) + Tag("xmp:ModifyDate", Iso(info.ModificationDate)));
        if (fx != null)
        {
            // Tag skips empty Factur-X values, while the schema below still declares all four
            // names.
            Add("fx=\"" + FxNamespace, string.Concat(FxNames.Select((n, k) => Tag("fx:" + n, fx[k]))));
            // PDF/A accepts custom XMP properties only when an extension schema declares them;
            // this one lists each FxNames entry as an external Text property of the fx namespace.
            Add("pdfaExtension=\"http://www.aiim.org/pdfa/ns/extension/\" xmlns:pdfaSchema=\"http://www.aiim.org/pdfa/ns/schema#\" xmlns:pdfaProperty=\"http://www.aiim.org/pdfa/ns/property#",
                "<pdfaExtension:schemas><rdf:Bag><rdf:li rdf:parseType=\"Resource\"><pdfaSchema:schema>Factur-X PDFA Extension Schema</pdfaSchema:schema><pdfaSchema:namespaceURI>"
                + FxNamespace + "</pdfaSchema:namespaceURI><pdfaSchema:prefix>fx</pdfaSchema:prefix><pdfaSchema:property><rdf:Seq>"
                + string.Concat(FxNames.Select(n => "<rdf:li rdf:parseType=\"Resource\"><pdfaProperty:name>" + n + "</pdfaProperty:name><pdfaProperty:valueType>Text</pdfaProperty:valueType><pdfaProperty:category>external</pdfaProperty:category><pdfaProperty:description>" + n + "</pdfaProperty:description></rdf:li>"))
                + "</rdf:Seq></pdfaSchema:property></rdf:li></rdf:Bag></pdfaExtension:schemas>");
        }
        return s.Append("</rdf:RDF></x:xmpmeta><?xpacket end=\"w\"?>").ToString();
    }

    /// <summary>
    /// Saves the document. PDFsharp always writes its own XMP, so the PDF/A XMP follows as an
    /// incremental update: a new revision of that metadata object.
    /// </summary>
    static byte[] Save(PdfDocument doc, string[] fx, bool pdfa)
    {
        // The dates are set before XmpFor reads doc.Info, so the XMP dates match the information
        // dictionary.
        doc.Info.ModificationDate = DateTime.Now;
        if (doc.Info.CreationDate == DateTime.MinValue) doc.Info.CreationDate = doc.Info.ModificationDate;
        doc.Internals.Catalog.Elements.Remove("/Metadata"); // the old XMP is not written again
        var m = new MemoryStream();
        doc.Save(m);
        if (!pdfa) return m.ToArray();
        // Code page 28591 maps each byte to one char, so string indexes equal byte offsets and the
        // trailer text can be written back unchanged.
        Encoding latin1 = Encoding.GetEncoding(28591);
        string text = latin1.GetString(m.ToArray());
        int startxref = text.LastIndexOf("startxref"), trailer = text.LastIndexOf("trailer");
        // The text after the keyword, split on newlines, turns "\n1234\n%%EOF" into "", "1234",
        // "%%EOF", so element 1 is the previous xref offset.
        string prev = text.Substring(startxref + 9).Split('\n')[1];
        // This skips "trailer" (7 chars) and stops before the closing >>: "trailer\n<</Size 9/Root
        // 1 0 R>>" gives "\n<</Size 9/Root 1 0 R", to which /Prev and >> are added.
        string dict = text.Substring(trailer + 7, text.LastIndexOf(">>", startxref) - trailer - 7);
        // This is the object PDFsharp wrote for its own XMP during Save; reusing its number and
        // generation makes the appended object replace it.
        PdfReference meta = doc.Internals.Catalog.Elements.GetReference("/Metadata");
        // /Length needs xmp.Length, the UTF-8 byte count, not the char count.
        byte[] xmp = Encoding.UTF8.GetBytes(XmpFor(doc.Info, fx));
        long at = m.Seek(0, SeekOrigin.End);
        // Using s.Length as the byte count holds because Latin-1 writes one byte per char.
        void Write(string s) => m.Write(latin1.GetBytes(s), 0, s.Length);
        Write($"{meta.ObjectNumber} {meta.GenerationNumber} obj\n<</Type/Metadata/Subtype/XML/Length {xmp.Length}>>\nstream\n");
        m.Write(xmp, 0, xmp.Length);
        Write("\nendstream\nendobj\n");
        long xref = m.Length;
        // Each xref entry must be 20 bytes: 10 offset digits, a space, 5 generation digits, a
        // space, n and \r\n make 10+1+5+1+1+2 = 20. /Prev leads readers from this one-entry
        // section to the full table of the first save.
        Write($"xref\n{meta.ObjectNumber} 1\n{at:D10} {meta.GenerationNumber:D5} n\r\ntrailer\n{dict}/Prev {prev}>>\nstartxref\n{xref}\n%%EOF\n");
        return m.ToArray();
    }
}
