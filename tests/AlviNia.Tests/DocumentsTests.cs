/*
 * Renders plain text to PDF with a letterhead, an invoice XML to a Word file through a template,
 * that Word file to PDF, and prints a page range. Output is checked by extracting its text with
 * pdftotext. The template path is filled in by the first CreateDocFromXML call, so
 * WordStyleTemplate calls Docx before editing the template, and the tests call Docx again
 * afterwards to use the edited copy.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Threading;
using PdfSharp.Pdf.IO;
using Xunit;

namespace AlviNia.Tests;

public class DocumentsTests
{
    readonly XML x = new();
    readonly string dir = Directory.CreateDirectory(Path.GetTempPath() + Guid.NewGuid()).FullName;
    string template = "", pdf, printer = "", title = "";
    static readonly string[] Values = { "RE-7", "Muster", "Widget", "Gadget" };

    /// <summary>
    /// Page 0 means the whole document; otherwise -f and -l limit extraction to one page, and "-"
    /// sends the text to standard output.
    /// </summary>
    static string Text(string pdf, int page = 0) => SigningTests.Run("pdftotext", (page > 0 ? $"-f {page} -l {page} " : "") + pdf + " -");

    string Docx(bool comma)
    {
        XML invoice = new();
        invoice.CreateInvoice("RE-7");
        invoice.WriteSeller("Muster", "", "", "");
        invoice.AddProduct_Basic("2.5", "H87", "Widget");
        invoice.AddProduct_Basic("2.5", "H87", "Gadget");
        // template starts empty and is set by reference, which lets WordStyleTemplate open it
        // afterwards.
        Assert.True(x.CreateDocFromXML(CoreTests.Save(invoice, iXML.ZUGFeRDVersion.Version2), dir + "/i.docx", ref template, "", true, "", comma));
        return dir + "/i.docx";
    }

    /// <summary>The default template as Word saves it (no xml:space), with a date and a page break before the table.</summary>
    void WordStyleTemplate()
    {
        Docx(false);
        using ZipArchive z = ZipFile.Open(template, ZipArchiveMode.Update);
        string s;
        using (var r = new StreamReader(z.GetEntry("word/document.xml").Open())) s = r.ReadToEnd();
        // The reader is closed first, then the entry is deleted and created anew rather than
        // written over, so the new content fully replaces the old.
        z.GetEntry("word/document.xml").Delete();
        using var w = new StreamWriter(z.CreateEntry("word/document.xml").Open());
        // Dropping xml:space mimics a file saved by Word; the inserted page break pushes the line
        // table onto page 2.
        w.Write(s.Replace(" xml:space=\"preserve\"", "").Replace("<w:tbl>", "<w:p><w:r><w:t>15.12.2026</w:t><w:br w:type=\"page\"/></w:r></w:p><w:tbl>"));
    }

    [Fact]
    public void TextPagesInOrderLetterheadOnFirstOnly()
    {
        string t = dir + "/t.pdf";
        // Sixty blank lines put LOGO low on the letterhead page.
        Assert.True(x.Ascii2PDF(new string('\n', 60) + "LOGO", dir + "/head.pdf"));
        Assert.True(x.Ascii2PDF(string.Join("\n", Enumerable.Range(1, 120).Select(i => (i == 9 ? "\f" : "") + "line " + i)) + "\n\f", t, "", 0, 0, dir + "/head.pdf", true));
        Assert.Contains("LOGO", Text(t, 1));
        Assert.DoesNotContain("LOGO", Text(t, 2));
        Assert.Matches("^line 1\n(.|\n)*line 8\n(.|\n)*\fline 9\n(.|\n)*line 120\n+\f$", Text(t));
    }

    [Fact]
    public void InvoiceBecomesWordDocWithRowPerLine()
    {
        WordStyleTemplate();
        string xml = new StreamReader(ZipFile.OpenRead(Docx(true)).GetEntry("word/document.xml").Open()).ReadToEnd();
        Assert.True(File.Exists(template));
        foreach (string v in Values.Append("2,5")) Assert.Contains(v, xml);
        Assert.DoesNotContain("{", xml);
        // The generated run gets xml:space="preserve" back, and no placeholder braces remain.
        Assert.Contains("<w:t xml:space=\"preserve\">Invoice RE-7", xml);
    }

    [Fact]
    public void WordDocumentBecomesAPdf()
    {
        WordStyleTemplate();
        Assert.True(x.ConvertDOCX2PDF(Docx(false), ref pdf, true, "", true));
        foreach (string v in Values.Append("2,5").Append("15.12.2026")) Assert.Contains(v, Text(dir + "/i.pdf"));
        Assert.Contains("Widget", Text(dir + "/i.pdf", 2));
    }

    [Fact]
    public void PrintsPageRangeButNotOnAMissingPrinter()
    {
        string printed = Environment.GetEnvironmentVariable("HOME") + "/PDF";
        string[] before = Directory.GetFiles(Directory.CreateDirectory(printed).FullName);
        Assert.True(x.Ascii2PDF("1\f2\f3", dir + "/3.pdf"));
        // Pages 2 to 3 go to the default printer, whose name and the job title come back by
        // reference.
        Assert.True(x.PrintPDFDocument(dir + "/3.pdf", "", ref printer, true, true, ref title, "", 2, 3));
        Assert.Equal(("PDF", "3.pdf"), (printer, title));
        int pages = 0;
        // The print file appears in ~/PDF after the call returns, so it is polled for up to 30
        // seconds; errors while it is missing or half written are ignored.
        for (int i = 0; i < 60 && pages == 0; i++, Thread.Sleep(500))
            try { pages = PdfReader.Open(Directory.GetFiles(printed).Except(before).Single()).PageCount; } catch { }
        Assert.Equal(2, pages);
        printer = "NoSuchPrinter";
        Assert.False(x.PrintPDFDocument(dir + "/3.pdf", "", ref printer, true, true, ref title));
        Assert.Contains("NoSuchPrinter", x.LastError);
    }
}
