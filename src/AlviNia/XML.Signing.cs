/*
 * Signs a PDF by passing every option to an external signing routine. When text is given, it first
 * builds a temporary signature picture that combines the given image with the rendered text.
 * SignPDF builds that picture through SignatureImage, passes its path to the signer and then
 * deletes the file. Failures give a false result, with the message in LastErrorSTR and LastError.
 * SignatureImage names each PNG with a new GUID inside TempFolder, so repeated calls do not
 * overwrite each other's files.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.Serialization;
using System.Security.Cryptography.X509Certificates;
using System.Xml;

namespace AlviNia;

public partial class XML
{
    public bool SignPDF(string InputPDFPath,
        string Licensekey,
        [Optional, DefaultParameterValue("")] string CertificateSerialNumber,
        [Optional, DefaultParameterValue(2)] int SignatureHashtype,
        [Optional, DefaultParameterValue("I have seen this document")] string SignReason,
        [Optional, DefaultParameterValue("")] string SignContact,
        [Optional, DefaultParameterValue("")] string SignLocation,
        [Optional, DefaultParameterValue("")] string OutputPDFPath,
        [Optional, DefaultParameterValue("")] string SignatureImagePath,
        [Optional, DefaultParameterValue(0.0)] double SignatureLeft,
        [Optional, DefaultParameterValue(0.0)] double SignatureTop,
        [Optional, DefaultParameterValue(0.0)] double SignatureWidth,
        [Optional, DefaultParameterValue(0.0)] double SignatureHeight,
        [Optional, DefaultParameterValue(1)] int SignPage,
        [Optional, DefaultParameterValue("")] string InputPDFPassword,
        [Optional, DefaultParameterValue(true)] bool DoOverWrite,
        [Optional, DefaultParameterValue("")] string TSAURL,
        [Optional, DefaultParameterValue(30000)] int signatureLength,
        [Optional, DefaultParameterValue(false)] bool SizeIsPercent,
        [Optional, DefaultParameterValue(false)] bool ForceSettingsGUI,
        [Optional, DefaultParameterValue(false)] bool StopIfCertNotFound,
        [Optional, DefaultParameterValue("")] ref string LastErrorSTR,
        [Optional, DefaultParameterValue(false)] bool DoCAdES,
        [Optional, DefaultParameterValue(false)] bool IncludeCRL,
        [Optional, DefaultParameterValue("")] string PIN,
        [Optional, DefaultParameterValue("")] ref string CertificateEmailAddress,
        [Optional, DefaultParameterValue("")] string RenderText,
        [Optional, DefaultParameterValue(false)] bool RenderOnImage,
         [Optional, DefaultParameterValue(true)] bool StichOnTopOfEachOther,
         [Optional, DefaultParameterValue(null)] ref X509Certificate2 Usedx509)
    {
        // RenderText joins the image as one picture; PDF.Sign_PDF does the rest.
        string image = SignatureImagePath;
        // Starts false, so an exception thrown before or inside the signing call still makes the
        // method return false.
        bool ok = false;
        try
        {
            if (!string.IsNullOrEmpty(RenderText)) image = SignatureImage(SignatureImagePath, RenderText, RenderOnImage, StichOnTopOfEachOther);
            ok = SelravioPDF.NET.PDF.Sign_PDF(InputPDFPath, Licensekey, CertificateSerialNumber, SignatureHashtype, SignReason, SignContact, SignLocation, OutputPDFPath, image, SignatureLeft, SignatureTop, SignatureWidth, SignatureHeight, SignPage, InputPDFPassword, DoOverWrite, TSAURL, signatureLength, SizeIsPercent, ForceSettingsGUI, StopIfCertNotFound, ref LastErrorSTR, DoCAdES, IncludeCRL, PIN, ref CertificateEmailAddress, ref Usedx509);
            // Only a generated picture differs from the given path, so the caller's own image file
            // is never deleted here.
            if (image != SignatureImagePath) File.Delete(image);
        }
        catch (Exception ex)
        {
            // Exceptions are not rethrown, and this message replaces anything the signer had
            // already written into LastErrorSTR.
            LastErrorSTR = ex.Message;
        }
        // LastError is copied only on failure, so a successful call leaves its earlier value in
        // place.
        if (!ok) LastError = LastErrorSTR;
        return ok;
    }

    /// <summary>A PNG in TempFolder: the text on the image, below it (stacked) or to its right.</summary>
    string SignatureImage(string imagePath, string text, bool onImage, bool stacked)
    {
        // An empty path uses a 1×1 blank bitmap as the base, so the picture holds little beyond
        // the text.
        using (var font = new Font(FontFamily.GenericSansSerif, 16))
        using (Image img = imagePath == "" ? new Bitmap(1, 1) : Image.FromFile(imagePath))
        {
            // Measures the text on a throwaway canvas; Ceiling rounds the fractional size up so no
            // glyph is clipped.
            Size t = Size.Ceiling(Graphics.FromImage(new Bitmap(1, 1)).MeasureString(text, font));
            // onImage takes precedence over stacked: the text goes at (0,0), below at (0,
            // img.Height), or to the right at (img.Width, 0). With a 200×80 image and stacked
            // false, this gives x=200 and y=0.
            int x = onImage || stacked ? 0 : img.Width, y = onImage || !stacked ? 0 : img.Height;
            // The canvas is large enough for both parts: a 200×80 image with 120×25 text to its
            // right yields 320×80.
            using (var bmp = new Bitmap(Math.Max(img.Width, x + t.Width), Math.Max(img.Height, y + t.Height)))
            using (var g = Graphics.FromImage(bmp))
            {
                // The image is drawn first, so overlapping text is painted on top of it.
                g.DrawImage(img, 0, 0, img.Width, img.Height);
                g.DrawString(text, font, Brushes.Black, x, y);
                string path = Path.Combine(TempFolder, Guid.NewGuid().ToString("N") + ".png");
                bmp.Save(path);
                // The caller owns the returned file; SignPDF deletes it after signing.
                return path;
            }
        }
    }
}
