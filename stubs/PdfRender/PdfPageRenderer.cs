// Stand-in for the PDF page renderer that printing draws its pages with, which is not available
// here. It hands each page on to poppler's pdftoppm (Debian package poppler-utils).
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;

namespace PdfRender;

public static class PdfPageRenderer
{
    /// <summary>Renders one page (1-based) of a PDF to a bitmap of the given resolution.</summary>
    public static Bitmap RenderPage(string pdfPath, int page, int dpi, string password = "")
    {
        string prefix = Path.Combine(Path.GetTempPath(), "pdfrender-" + Guid.NewGuid().ToString("N"));
        string args = "-png -singlefile -r " + dpi + " -f " + page + " -l " + page;
        if (!string.IsNullOrEmpty(password))
            args += " -opw " + Quote(password) + " -upw " + Quote(password);
        var psi = new ProcessStartInfo("pdftoppm", args + " " + Quote(pdfPath) + " " + Quote(prefix))
        { UseShellExecute = false, RedirectStandardError = true };
        using (Process p = Process.Start(psi))
        {
            string err = p.StandardError.ReadToEnd();
            p.WaitForExit();
            if (p.ExitCode != 0 || !File.Exists(prefix + ".png"))
                throw new IOException("pdftoppm failed on page " + page + ": " + err.Trim());
        }
        byte[] png = File.ReadAllBytes(prefix + ".png");
        File.Delete(prefix + ".png");
        return new Bitmap(new MemoryStream(png));
    }

    static string Quote(string s) => "\"" + s.Replace("\"", "\\\"") + "\"";
}
