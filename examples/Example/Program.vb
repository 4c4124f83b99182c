' ======================================================================
'  Example - the caller's part: a small XRechnung invoice made through
'  the late-bound AlviNia.XML (as a script makes it), laid out as a PDF
'  with the XML merged in, then signed as the signature settings say.
'      mono Example.exe [output folder]
' ======================================================================

Option Explicit On
Option Strict Off

Imports System.IO
Imports VelbeRix

Module Program

    <STAThread>
    Sub Main(ByVal args() As String)
        Dim Dir As String = If(args.Length > 0, args(0), Directory.GetCurrentDirectory())
        Dim XmlPath As String = Path.Combine(Dir, "invoice.xml")
        Dim TextPDF As String = Path.Combine(Dir, "invoice-text.pdf")
        Dim ZugferdPDF As String = Path.Combine(Dir, "invoice.pdf")
        Dim SignedPDF As String = Path.Combine(Dir, "invoice-signed.pdf")

        ' --- the invoice: seller, buyer, two lines, tax, totals, payment means ---
        Dim Inv As Object = CreateObject("AlviNia.XML")
        Inv.Create_Invoice("RE-2025-001", "", "20250115", "102", "Rechnung", "de", "EUR")
        Inv.WriteSeller("Muster GmbH", "10115", "Berlin", "Hauptstr. 1", "", "DE", "DE123456789")
        Inv.WriteSellerContactPerson("Max Muster", "", "max@muster.example", "+49 30 1234567")
        Inv.WriteBuyer("Kunde AG", "80331", "München", "Marienplatz 2", "", "DE", "K-100", "DE987654321", "04011000-12345-67")
        Inv.AddProduct_Comfort_Quick("1", "Widget", "Blue widget", "W-1", "", 2, "C62", 50, "EUR", 0, "", "19", "VAT", "", "S", "100.00")
        Inv.AddProduct_Comfort_Quick("2", "Installation", "On site", "S-1", "", 1, "HUR", 80, "EUR", 0, "", "19", "VAT", "", "S", "80.00")
        Inv.AddTradeTax("34.20", "EUR", "180.00", "EUR", "VAT", "S", "19")
        Inv.WriteTotals("180.00", "214.20", "214.20", "180.00", "34.20")
        Inv.AddPaymentMeans("58", "SEPA credit transfer", "DE02120300000000202051", "Muster GmbH", "", "BYLADEM1001")
        If Not Done(Inv.SaveXML(XmlPath), Inv, XmlPath) Then Return

        ' --- its text as a PDF, and the XML merged into it (ZUGFeRD PDF) ---
        Dim Text As String = "Muster GmbH, Hauptstr. 1, 10115 Berlin" & vbCrLf & vbCrLf &
            "Rechnung RE-2025-001 vom 15.01.2025 an Kunde AG, Marienplatz 2, 80331 München" & vbCrLf & vbCrLf &
            "1  Widget        2 x 50,00 EUR   100,00 EUR" & vbCrLf &
            "2  Installation  1 x 80,00 EUR    80,00 EUR" & vbCrLf &
            "   Netto 180,00 EUR, USt 19 % 34,20 EUR, zu zahlen 214,20 EUR" & vbCrLf &
            "   IBAN DE02120300000000202051, BIC BYLADEM1001"
        If Not Done(Inv.Ascii2PDF(Text, TextPDF), Inv, TextPDF) Then Return
        If Not Done(Inv.MergeXMLIntoPDF(XmlPath, TextPDF, ZugferdPDF, True), Inv, ZugferdPDF) Then Return

        ' --- the signature settings, the signature, and the about dialog ---
        SignSettingsForm.ShowSettings(Nothing, "")
        Dim Err As String = ""
        Dim Level As String = ""
        If SignConfig.SignFileUI(ZugferdPDF, SignedPDF, "", "Invoice", False, Err, Level) Then
            Console.WriteLine(SignedPDF & If(Level <> "", " (PAdES " & Level & ")", ""))
        Else
            Console.WriteLine("Signing failed: " & Err)
        End If
        Using About As New AboutForm(Nothing)
            About.ShowDialog()
        End Using
    End Sub

    ' --- prints the file written, or why the step failed ---
    Private Function Done(ByVal Ok As Boolean, ByVal Inv As Object, ByVal FilePath As String) As Boolean
        Console.WriteLine(If(Ok, FilePath, "Failed: " & FilePath & ": " & Inv.LastError))
        Return Ok
    End Function

End Module
