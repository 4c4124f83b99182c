// Stand-in for the CodeB remote signing service on 127.0.0.1, speaking the exchange in the README.
// It seals with a test certificate made at start: PAdES B-B, or B-T with a time-stamp authority.
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using Org.BouncyCastle.Crypto;
using PdfSharp.Pdf.IO;
using PdfSharp.Pdf.Signatures;
using X509Certificate = Org.BouncyCastle.X509.X509Certificate;

namespace CodeB;

public static class SignServer
{
    static readonly string[] Levels = { "B-B", "B-T", "B-LT", "B-LTA" };
    const string Name = "CodeB stand-in test seal";
    static string user, password, tsa;
    static AsymmetricKeyParameter key;
    static X509Certificate cert;

    /// <summary>Makes the test certificate, listens on 127.0.0.1:port and returns.</summary>
    public static void Start(int port, string userName, string passWord, string tsaUrl)
    {
        user = userName; password = passWord; tsa = tsaUrl;
        cert = Program.TestCertificate(Name, out key);
        var listener = new HttpListener();
        listener.Prefixes.Add("http://127.0.0.1:" + port + "/");
        listener.Start();
        Task.Run(() => { while (true) { var c = listener.GetContext(); Task.Run(() => Serve(c)); } });
    }

    static void Serve(HttpListenerContext c)
    {
        var rs = c.Response;
        byte[] body;
        try
        {
            var pdf = new MemoryStream();
            c.Request.InputStream.CopyTo(pdf);
            string Get(string n) => Uri.UnescapeDataString(c.Request.Headers["X-CodeB-" + n] ?? "");
            // The seal never goes beyond B-T: reach is 1 (B-B) without a time-stamp authority and
            // 2 (B-T) with one, because this stub adds no validation data, which PAdES B-LT and
            // B-LTA need. A higher ask is lowered with a note, or refused with 422 when MinLevel
            // is above reach. Example: Level B-LTA, MinLevel B-T, TSA set gives asked 4, min 2,
            // got 2, so the PDF is sealed as B-T.
            int asked = Rank(Get("Level")), min = Rank(Get("MinLevel")), reach = tsa == "" ? 1 : 2;
            string why = tsa == "" ? "no time-stamp authority here, which B-T and above need"
                : "no validation data (revocation information, archive time stamp) added here, which B-LT and B-LTA need";
            int got = Math.Min(asked, reach);
            if (c.Request.Headers["Authorization"] != "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(user + ":" + password)))
                body = Refuse(rs, 401, "Login refused: wrong user name or password.");
            else if (asked == 0)
                body = Refuse(rs, 400, "Unknown level " + Get("Level"));
            else if (got < min)
                body = Refuse(rs, 422, "The minimum level " + Levels[min - 1] + " can't be reached: " + why + ".");
            else
            {
                body = Seal(pdf.ToArray(), got > 1, Get("Reason"), Get("Location"), Get("Contact"));
                rs.ContentType = "application/pdf";
                rs.Headers["X-CodeB-Level"] = Levels[got - 1];
                if (got < asked)
                    rs.Headers["X-CodeB-Note"] = Uri.EscapeDataString(Levels[asked - 1] + " was asked, " + Levels[got - 1] + " reached: " + why + ".");
            }
        }
        catch (Exception e)
        {
            body = Refuse(rs, 500, "Sealing failed: " + e.Message);
        }
        rs.ContentLength64 = body.Length;
        rs.OutputStream.Write(body, 0, body.Length);
        rs.Close();
    }

    static int Rank(string level) => Array.IndexOf(Levels, level.Trim().ToUpperInvariant().Replace("PADES-", "")) + 1;

    static byte[] Refuse(HttpListenerResponse rs, int status, string reason)
    {
        rs.StatusCode = status;
        rs.ContentType = "text/plain; charset=utf-8";
        return Encoding.UTF8.GetBytes(reason);
    }

    static byte[] Seal(byte[] pdf, bool stamp, string reason, string location, string contact)
    {
        using var doc = PdfReader.Open(new MemoryStream(pdf), PdfDocumentOpenMode.Modify);
        DigitalSignatureHandler.ForDocument(doc, new SelravioPDF.NET.PDF.Signer { Doc = doc, Cert = cert, Key = key, CAdES = true, Tsa = stamp ? tsa : "", Contact = contact, Size = 16000 },
            new DigitalSignatureOptions { Reason = reason, Location = location });
        var output = new MemoryStream();
        doc.Save(output, false);
        return output.ToArray();
    }
}
