/*
 * Signs a one-page PDF with a script-made test certificate, through both the XML wrapper and the
 * static Sign_PDF call, and checks the results with pdfsig. The static constructor builds the
 * certificate and the input once, and each signing call fills the by-ref error, mail and used
 * fields.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Security.Cryptography.X509Certificates;
using Xunit;

namespace AlviNia.Tests;

public class SigningTests
{
    /// <summary>
    /// Dir is a fresh random folder under the temp path, and Input is built from it, so Input must
    /// stay after Dir in this declaration.
    /// </summary>
    static readonly string Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName, Input = Dir + "/in.pdf", Serial;
    readonly XML xml = new();
    string error = "", mail = "";
    X509Certificate2 used;

    /// <summary>
    /// Runs once before any test, so the certificate is installed and in.pdf exists before any
    /// signing call reads them.
    /// </summary>
    static SigningTests()
    {
        Serial = TestCert(Dir);
        var doc = new PdfSharp.Pdf.PdfDocument();
        doc.AddPage();
        doc.Save(Input);
    }

    /// <summary>A test certificate made in dir (c.pfx, password p) goes with its key into the store Mono uses, below the ApplicationData folder; its serial.</summary>
    internal static string TestCert(string dir) => Run("bash", $"'{AppDomain.CurrentDomain.BaseDirectory}/../../../../testcert.sh' '{dir}' '{Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)}'").Trim();

    internal static string Run(string file, string args) => Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false, RedirectStandardOutput = true }).StandardOutput.ReadToEnd();

    /// <summary>
    /// xUnit makes a new instance for each test, so error, mail and used start fresh in each one.
    /// </summary>
    bool SignThroughXml(string input, string serial, string output = "") => xml.SignPDF(input, "", serial, OutputPDFPath: output, StopIfCertNotFound: true, LastErrorSTR: ref error, CertificateEmailAddress: ref mail, Usedx509: ref used);

    bool Sign(string output, bool overwrite, string tsa = "") => SelravioPDF.NET.PDF.Sign_PDF(Input, "", Serial, 2, "Approved", "", "Berlin", output, "", 0, 0, 0, 0, 1, "", overwrite, tsa, 30000, false, false, true, ref error, false, false, "", ref mail, ref used);

    [Fact]
    public void Sign_PDFSignsWithTheSerialAndATimeStamp()
    {
        // A random port between 20000 and 59999 lowers the chance of clashing with another
        // listener.
        int port = new Random().Next(20000, 60000);
        CodeB.TsaServer.Start(port);
        string output = Dir + "/ts.pdf";
        Assert.True(Sign(output, true, "http://127.0.0.1:" + port + "/"), error);
        Assert.Matches("Test Signer(.|\n)*Signature is Valid", Run("pdfsig", output));
        // the token names the authority
        Assert.Contains(string.Concat("CodeB Test TSA".Select(c => ((int)c).ToString("X2"))), File.ReadAllText(output));
    }

    [Fact]
    public void SignPDFSignsInPlaceAndNamesTheCertificate()
    {
        string input = Dir + "/place.pdf";
        File.Copy(Input, input);
        Assert.True(SignThroughXml(input, Serial), error);
        // Leading zeros are trimmed on both sides, so a serial written as 0A12 still matches A12.
        Assert.Equal(Serial.TrimStart('0') + " signer@example.test", used.SerialNumber.TrimStart('0') + " " + mail);
        Assert.Contains("Signature is Valid", Run("pdfsig", input));
    }

    [Fact]
    public void UnknownSerialOrExistingOutputFails()
    {
        string output = Dir + "/old.pdf";
        File.WriteAllText(output, "old");
        // This output name does not exist yet, so the failure can only come from the unknown
        // serial.
        Assert.False(SignThroughXml(Input, "0BADC0DE", output + ".pdf"));
        Assert.Contains("0BADC0DE", xml.LastError);
        Assert.False(Sign(output, false));
        Assert.Equal("old", File.ReadAllText(output));
    }
}
