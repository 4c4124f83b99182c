/*
 * Turns invoice data and text into printable documents. Ascii2PDF lays plain text out on A4 PDF
 * pages with PdfSharp, and FontFiles resolves font names to font files in system folders.
 * PrintPDFDocument renders a PDF's pages to bitmaps and sends them to a printer. CreateDocFromXML
 * fills {Part.XPath} placeholders of a .docx template from a CII invoice, changing the package's
 * XML parts through EditZipXml. ConvertDOCX2PDF pulls a .docx's text into columns and hands it to
 * Ascii2PDF. Every public method reports failure by returning false with LastError set, and
 * Prefixes supplies the XPath prefixes to both XML paths.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using PdfSharp.Snippets.Font;
using PdfRender;

namespace AlviNia;

public partial class XML
{
    /// <summary>A4 pages; long lines wrap; form feed: new page. Line_Distance: baseline to baseline, pt.</summary>
    public bool Ascii2PDF(string AsciiText, string OutputFile = "", string Font_name = "", double Font_Size = 0.0, double Line_Distance = 0.0, string LetterHeadPath = "", bool LetterheadOnFirstPageOnly = false) => Attempt(false, () =>
    {
        // The resolver is set only when none exists yet, and it then serves every later PdfSharp
        // document in the process.
        GlobalFontSettings.FontResolver ??= new FontFiles();
        if (string.IsNullOrEmpty(OutputFile)) OutputFile = Path.Combine(TempFolder, "Ascii2PDF.pdf");
        // The defaults are Courier New at 10 pt. A monospaced font keeps space-padded columns
        // aligned, like those from ConvertDOCX2PDF.
        var font = new XFont(string.IsNullOrEmpty(Font_name) ? "Courier New" : Font_name, Font_Size > 0 ? Font_Size : 10);
        double lineHeight = Line_Distance > 0 ? Line_Distance : font.GetHeight(), margin = 56.7; // 2 cm
        // The letterhead's first page is drawn stretched over the whole page, under the text.
        XPdfForm head = string.IsNullOrEmpty(LetterHeadPath) ? null : XPdfForm.FromFile(LetterHeadPath);
        var doc = new PdfDocument();
        XGraphics gfx = null;
        double y = 0;
        // Disposes the previous page's graphics, draws the letterhead when one is due, and resets
        // y to the top margin.
        void NewPage()
        {
            gfx?.Dispose();
            gfx = XGraphics.FromPdfPage(doc.AddPage(new PdfPage { Size = PdfSharp.PageSize.A4 }));
            // doc.PageCount is 1 only while the first page is being drawn.
            if (head != null && (!LetterheadOnFirstPageOnly || doc.PageCount == 1))
                gfx.DrawImage(head, 0, 0, gfx.PageSize.Width, gfx.PageSize.Height);
            y = margin;
        }
        // Dropping "\n" before a form feed keeps a form feed on its own line from adding a blank
        // line. Trimming trailing newlines and form feeds avoids an empty last page. Empty text
        // still gives one page.
        foreach (string sheet in (AsciiText ?? "").Replace("\r\n", "\n").Replace("\n\f", "\f").TrimEnd('\n', '\f').Split('\f'))
        {
            NewPage();
            foreach (string line in sheet.Split('\n'))
            {
                string rest = line.Replace("\t", "    ");
                // A do-while so that an empty line still uses up one line height.
                do
                {
                    // n shrinks one character at a time until the head fits between the margins,
                    // but it stays at least 1 so that a too-wide character still moves on.
                    int n = rest.Length; // the longest head that fits, cut at a space if there is one
                    while (n > 1 && gfx.MeasureString(rest.Substring(0, n), font).Width > gfx.PageSize.Width - 2 * margin) n--;
                    // The search looks back from the last character that fits. A space at index 0
                    // is ignored, since cutting there would draw nothing. If only "ab c" of "ab
                    // cd" fits, the cut is at 2, "ab" is drawn and "cd" comes next.
                    int space = n < rest.Length ? rest.LastIndexOf(' ', n - 1) : -1;
                    if (space > 0) n = space;
                    // Starts a page when the next line would cross the bottom margin.
                    if (y + lineHeight > gfx.PageSize.Height - margin) NewPage();
                    gfx.DrawString(rest.Substring(0, n), font, XBrushes.Black, margin, y, XStringFormats.TopLeft);
                    y += lineHeight;
                    // TrimStart removes the space at the cut, and with it any indentation on
                    // continuation lines.
                    rest = rest.Substring(n).TrimStart();
                } while (rest != "");
            }
        }
        // gfx is set here, because at least one sheet always opens a page.
        gfx.Dispose();
        doc.Save(OutputFile);
        return true;
    });

    /// <summary>Finds the font file named as the family without spaces, else DejaVuSansMono.ttf, else a failsafe font.</summary>
    internal class FontFiles : IFontResolver
    {
        readonly FailsafeFontResolver failsafe = new();
        /// <summary>
        /// Scanned once per resolver: the system fonts folder and two Unix folders, searched
        /// recursively. "*.?tf" matches .ttf and .otf.
        /// </summary>
        readonly string[] files = new[] { Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "/usr/share/fonts", "/usr/local/share/fonts" }
            .Where(Directory.Exists).SelectMany(d => Directory.GetFiles(d, "*.?tf", SearchOption.AllDirectories)).ToArray();

        public FontResolverInfo ResolveTypeface(string familyName, bool bold, bool italic)
        {
            // Matches file names case-insensitively with spaces removed, so "Courier New" finds
            // CourierNew.ttf. The same file is used whatever bold and italic are.
            string file = files.FirstOrDefault(f => Path.GetFileNameWithoutExtension(f).Equals(familyName.Replace(" ", ""), StringComparison.OrdinalIgnoreCase))
                ?? files.FirstOrDefault(f => f.EndsWith("DejaVuSansMono.ttf"));
            // The face name given to PdfSharp is the file path, which GetFont reads back below.
            return file != null ? new FontResolverInfo(file, bold, italic) : failsafe.ResolveTypeface(familyName, bold, italic);
        }

        public byte[] GetFont(string faceName) => File.Exists(faceName) ? File.ReadAllBytes(faceName) : failsafe.GetFont(faceName);
    }

    /// <summary>Prints images of the pages StartPage to EndPage (-1: first / last).</summary>
    public bool PrintPDFDocument(string FileName, string LicenseKey, [Optional, DefaultParameterValue("")] ref string PrinterName, [Optional, DefaultParameterValue(true)] bool AutoRotate, [Optional, DefaultParameterValue(true)] bool AutoScaling, [Optional, DefaultParameterValue("")] ref string PrintTitle, string Password = "", int StartPage = -1, int EndPage = -1)
    {
        // Pages are rasterised at this resolution, and it also converts pixels to print units
        // below.
        const int dpi = 200;
        try
        {
            // The PDF is opened only to count its pages.
            int count = PdfReader.Open(FileName, Password ?? "", PdfDocumentOpenMode.Import).PageCount;
            // Values below 1 mean first or last, and EndPage is clamped to the count: 3 to 10 on a
            // five-page file prints 3 to 5.
            int page = StartPage > 0 ? StartPage : 1, last = EndPage > 0 ? Math.Min(EndPage, count) : count;
            if (page > last) throw new ArgumentException("No pages " + StartPage + " to " + EndPage);
            // StandardPrintController prints without showing a progress dialog.
            var print = new PrintDocument { PrintController = new StandardPrintController() };
            if (!string.IsNullOrEmpty(PrinterName))
                print.PrinterSettings.PrinterName = PrinterSettings.InstalledPrinters.Cast<string>().Contains(PrinterName) ? PrinterName
                    : throw new ArgumentException("Printer not found: " + PrinterName);
            if (!print.PrinterSettings.IsValid) throw new ArgumentException("No default printer");
            // The printer actually used, the default one included, goes back through the ref
            // argument.
            PrinterName = print.PrinterSettings.PrinterName;
            if (string.IsNullOrEmpty(PrintTitle)) PrintTitle = Path.GetFileName(FileName);
            print.DocumentName = PrintTitle;
            // Runs once per sheet. It renders the page held in page, and then HasMorePages asks
            // for the next one until last is reached.
            print.PrintPage += (s, e) =>
            {
                using (Bitmap image = PdfPageRenderer.RenderPage(FileName, page, dpi, Password))
                {
                    RectangleF area = e.PageSettings.PrintableArea.IsEmpty ? e.PageBounds : e.PageSettings.PrintableArea; // Mono: empty
                    // Turns the image when its orientation differs from that of the printable
                    // area.
                    if (AutoRotate && (image.Width > image.Height) != (area.Width > area.Height))
                        image.RotateFlip(RotateFlipType.Rotate270FlipNone); // top to the left, as landscape prints
                    // Converts pixels to hundredths of an inch, the units of the print Graphics:
                    // 1654 px at 200 dpi gives 827, which is 8.27 in.
                    float w = image.Width * 100f / dpi, h = image.Height * 100f / dpi;
                    // The smaller ratio fits both sides and keeps the aspect ratio. Without
                    // scaling, the page prints at its true size.
                    float scale = AutoScaling ? Math.Min(area.Width / w, area.Height / h) : 1;
                    e.Graphics.DrawImage(image, 0, 0, w * scale, h * scale);
                }
                e.HasMorePages = ++page <= last;
            };
            print.Print();
            return true;
        }
        catch (Exception ex)
        {
            LastError = ex.Message;
            return false;
        }
    }

    /// <summary>
    /// W is the WordprocessingML namespace. Settlement is shared by the Settlement and Tax entries
    /// of DocParts.
    /// </summary>
    const string W = "http://schemas.openxmlformats.org/wordprocessingml/2006/main", Settlement = "rsm:SupplyChainTradeTransaction/ram:ApplicableHeaderTradeSettlement";

    // The template's placeholders are {Part.XPath}: the XPath (prefixes rsm, ram, udt) is read below the
    // part's node, e.g. {Seller.ram:Name}; a table row holding {Line.} or {Tax.} repeats for each of them.
    static readonly string[] DocParts = { "Invoice", "rsm:ExchangedDocument", "Settlement", Settlement,
        "Seller", "//ram:SellerTradeParty", "Buyer", "//ram:BuyerTradeParty", "Total", "//ram:SpecifiedTradeSettlementHeaderMonetarySummation",
        "Line", "//ram:IncludedSupplyChainTradeLineItem", "Tax", Settlement + "/ram:ApplicableTradeTax" };

    /// <summary>Fills the invoice into a copy of the template; AdditionalAttachment goes in as a part.</summary>
    public bool CreateDocFromXML(string XMLPath, string OutputDocPath, [Optional, DefaultParameterValue("")] ref string DocxTemplatePath, string Licensekey = "", bool DoOverWrite = true, string AdditionalAttachment = "", bool ConverDecimalDot2Comma = false)
    {
        try
        {
            var invoice = new XmlDocument();
            invoice.Load(XMLPath);
            var ns = Prefixes(invoice);
            // Any XML whose root is not rsm:CrossIndustryInvoice is refused before any file is
            // written.
            XmlNode root = invoice.SelectSingleNode("/rsm:CrossIndustryInvoice", ns) ?? throw new FormatException("Not a CII invoice: " + XMLPath);
            // With no template given, the embedded one is written to TempFolder and its path goes
            // back through the ref argument.
            if (string.IsNullOrEmpty(DocxTemplatePath))
            {
                DocxTemplatePath = Path.Combine(TempFolder, "InvoiceTemplate.docx");
                using (Stream s = typeof(XML).Assembly.GetManifestResourceStream("AlviNia.InvoiceTemplate.docx"))
                    File.WriteAllBytes(DocxTemplatePath, PdfFile.Bytes(s));
            }
            if (string.IsNullOrEmpty(OutputDocPath)) OutputDocPath = Path.ChangeExtension(XMLPath, ".docx");
            if (!DoOverWrite && File.Exists(OutputDocPath)) throw new IOException("File exists: " + OutputDocPath);
            // Only the copy is edited, and the template stays unchanged.
            File.Copy(DocxTemplatePath, OutputDocPath, true);
            var part = new Dictionary<string, XmlNode>();
            // DocParts alternates names and XPaths. Paths starting with "//" search the whole
            // invoice. For Line and Tax this holds the first match until the row loop sets each
            // item.
            for (int i = 0; i < DocParts.Length; i += 2) part[DocParts[i]] = root.SelectSingleNode(DocParts[i + 1], ns);
            void Fill(XmlNode node)
            {
                // A placeholder naming an unknown part is left as it is, and an XPath that finds
                // nothing gives an empty text.
                foreach (XmlNode t in node.SelectNodes(".//w:t", ns))
                    t.InnerText = Regex.Replace(t.InnerText, @"\{(\w+)\.([^}]+)\}", m =>
                    {
                        if (!part.TryGetValue(m.Groups[1].Value, out XmlNode at)) return m.Value;
                        XmlNode n = at?.SelectSingleNode(m.Groups[2].Value, ns);
                        string v = n?.InnerText.Trim() ?? "";
                        // Only plain decimals change, for example "-12.50" to "-12,50"; integers
                        // and codes are left alone.
                        if (ConverDecimalDot2Comma && Regex.IsMatch(v, @"^-?\d+\.\d+$")) v = v.Replace('.', ',');
                        // Inserting at 6 before 4 keeps the first index valid: "12345678" becomes
                        // "1234-56-78".
                        return n?.LocalName == "DateTimeString" && v.Length == 8 ? v.Insert(6, "-").Insert(4, "-") : v;
                    });
            }
            // Runs are joined first so that placeholders can be matched. Then repeated rows are
            // built, and then the rest of the document is filled.
            void FillWord(XmlDocument word)
            {
                // a placeholder may be split over several runs: join the paragraph's text into its first run
                foreach (XmlNode p in word.SelectNodes("//w:p[contains(., '{')]", ns))
                {
                    // All of the paragraph's text moves into its first run, so the formatting of
                    // later runs is lost. xml:space="preserve" keeps leading and trailing spaces.
                    var texts = p.SelectNodes(".//w:t", ns).Cast<XmlElement>().ToList();
                    texts[0].InnerText = string.Concat(texts.Select(t => t.InnerText));
                    texts[0].SetAttribute("xml:space", "preserve");
                    texts.Skip(1).ToList().ForEach(t => t.ParentNode.RemoveChild(t));
                }
                foreach (string each in new[] { "Line", "Tax" })
                    foreach (XmlNode row in word.SelectNodes("//w:tr[contains(., '{" + each + ".')]", ns).Cast<XmlNode>().ToList())
                    {
                        // Each item's filled clone goes before the template row, which keeps the
                        // invoice order. The template row is then removed, so with no items the
                        // row just disappears.
                        foreach (XmlNode item in root.SelectNodes(DocParts[Array.IndexOf(DocParts, each) + 1], ns))
                        {
                            part[each] = item;
                            Fill(row.ParentNode.InsertBefore(row.CloneNode(true), row));
                        }
                        row.ParentNode.RemoveChild(row);
                    }
                // Line and Tax placeholders outside repeated rows now read the last item that was
                // set.
                Fill(word);
            }
            using (ZipArchive zip = ZipFile.Open(OutputDocPath, ZipArchiveMode.Update))
            {
                EditZipXml(zip, "word/document.xml", FillWord);
                if (!string.IsNullOrEmpty(AdditionalAttachment))
                {
                    // The escaped name is used as both the entry name and the relationship target,
                    // so the two match.
                    string name = Uri.EscapeDataString(Path.GetFileName(AdditionalAttachment));
                    zip.CreateEntryFromFile(AdditionalAttachment, "word/embeddings/" + name);
                    EditZipXml(zip, "word/_rels/document.xml.rels", rels => rels.DocumentElement.InnerXml += "<Relationship Id='rIdAttachment' "
                        + $"Type='http://schemas.openxmlformats.org/officeDocument/2006/relationships/package' Target='embeddings/{name}'/>");
                    EditZipXml(zip, "[Content_Types].xml", types => types.DocumentElement.InnerXml +=
                        $"<Override PartName='/word/embeddings/{name}' ContentType='application/octet-stream'/>");
                }
            }
            return true;
        }
        catch (Exception ex)
        {
            LastError = ex.Message;
            return false;
        }
    }

    /// <summary>The prefixes rsm, ram, udt (invoice) and w (Word) for XPath.</summary>
    static XmlNamespaceManager Prefixes(XmlDocument d)
    {
        var ns = new XmlNamespaceManager(d.NameTable);
        // RSM, RAM and UDT cover the invoice, and W covers Word parts, so a single manager serves
        // both.
        foreach (var (prefix, uri) in new[] { ("rsm", RSM), ("ram", RAM), ("udt", UDT), ("w", W) })
            ns.AddNamespace(prefix, uri);
        return ns;
    }

    /// <summary>Reads an XML part of a zip package, lets edit change it, writes it back.</summary>
    static void EditZipXml(ZipArchive zip, string entry, Action<XmlDocument> edit)
    {
        // PreserveWhitespace keeps the spacing of Word text intact through the load and save.
        var part = new XmlDocument { PreserveWhitespace = true };
        using (Stream s = zip.GetEntry(entry).Open()) part.Load(s);
        edit(part);
        // The entry is deleted and created again, so the new part wholly replaces the old one.
        zip.GetEntry(entry).Delete();
        using (Stream s = zip.CreateEntry(entry).Open()) part.Save(s);
    }

    /// <summary>Lays the .docx's paragraphs and table rows out as text through Ascii2PDF.</summary>
    public bool ConvertDOCX2PDF(string Input_DOCX_Path, [Optional, DefaultParameterValue("")] ref string Output_PDF_Path, bool DoOverWrite = true, string Licensekey = "", bool ConverDecimalDot2Comma = false)
    {
        try
        {
            var word = new XmlDocument { PreserveWhitespace = true };
            using (ZipArchive zip = ZipFile.OpenRead(Input_DOCX_Path))
            using (Stream s = zip.GetEntry("word/document.xml").Open())
                word.Load(s);
            if (string.IsNullOrEmpty(Output_PDF_Path)) Output_PDF_Path = Path.ChangeExtension(Input_DOCX_Path, ".pdf");
            // The overwrite check happens here, because Ascii2PDF writes over any existing file.
            if (!DoOverWrite && File.Exists(Output_PDF_Path)) throw new IOException("File exists: " + Output_PDF_Path);
            var ns = Prefixes(word);
            // A page break becomes a form feed, which starts a new page in Ascii2PDF. Any other
            // break becomes a newline, and a tab becomes "\t".
            string Text(XmlNode p) => string.Concat(p.SelectNodes(".//w:r/w:t|.//w:r/w:tab|.//w:r/w:br", ns).Cast<XmlElement>().Select(n =>
                n.LocalName == "t" ? n.InnerText : n.LocalName == "tab" ? "\t" : n.GetAttribute("type", W) == "page" ? "\f" : "\n"));
            var text = new StringBuilder();
            // Only paragraphs and tables that are direct children of the body are read, in
            // document order.
            foreach (XmlNode block in word.SelectNodes("/w:document/w:body/*[self::w:p or self::w:tbl]", ns))
            {
                // A paragraph is a row with one cell. Each table cell joins its paragraphs with
                // spaces.
                var rows = block.LocalName == "p" ? new List<string[]> { new[] { Text(block) } } : block.SelectNodes("w:tr", ns).Cast<XmlNode>()
                    .Select(r => r.SelectNodes("w:tc", ns).Cast<XmlNode>().Select(c => string.Join(" ", c.SelectNodes(".//w:p", ns).Cast<XmlNode>().Select(Text))).ToArray()).ToList();
                foreach (string[] r in rows) // the cells in columns
                    text.Append(string.Join("  ", r.Select((c, i) => c.PadRight(rows.Max(o => i < o.Length ? o[i].Length : 0)))).TrimEnd(' ') + "\n");
            }
            // Only a lone decimal changes: "12.50" becomes "12,50", while "1.2.3" stays as it is
            // because of the lookarounds.
            string all = ConverDecimalDot2Comma ? Regex.Replace(text.ToString(), @"(?<!\d\.?)(\d+)\.(\d+)(?!\.?\d)", "$1,$2") : text.ToString();
            return Ascii2PDF(all, Output_PDF_Path);
        }
        catch (Exception ex)
        {
            LastError = ex.Message;
            return false;
        }
    }
}
