' ======================================================================
'  RemoteSigner - seals a PDF over the CodeB remote signing service.
'  One HTTP request a seal; the README writes the exchange down.
' ======================================================================

Option Explicit On

Imports System
Imports System.IO
Imports System.Net
Imports System.Text
Imports VelbeRix

Namespace AlviNia
''' <summary>
''' Each instance holds its settings in public fields and the outcome of its last call. SealFile
''' builds on SealBytes, which sends the whole PDF in one POST and takes the response body as the
''' sealed PDF.
''' </summary>
Public Class RemoteSigner

    Public LicenseKey As String = ""
    Public ServerURL As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    ''' <summary>
    ''' Level is the level asked for and MinLevel the lowest one accepted. The tests show a B-LTA
    ''' request answered with B-B plus a note when the service has no time-stamp authority, and a
    ''' refusal when MinLevel B-T can't be reached.
    ''' </summary>
    Public Level As String = "B-LTA"
    Public MinLevel As String = "B-B"
    Public Reason As String = ""
    Public Location As String = ""
    Public ContactInfo As String = ""
    ''' <summary>
    ''' Seconds. Multiplied by 1000 for both the request timeout and the read/write timeout, so the
    ''' default 120 gives 120000 ms each.
    ''' </summary>
    Public TimeoutSeconds As Integer = 120

    '--- the outcome of the last seal ---
    Public EffectiveLevel As String = ""
    ''' <summary>
    ''' Arrives percent-encoded in the X-CodeB-Note response header and is unescaped on read. It is
    ''' empty when the service sent none.
    ''' </summary>
    Public LevelNote As String = ""
    Public LastError As String = ""

    '--- one seal: the sealed PDF, or Nothing with the reason in LastError ---
    Public Function SealBytes(ByVal PDF As Byte()) As Byte()
        ' Clearing all three first means a failed call never carries over the previous seal's
        ' level or note.
        EffectiveLevel = ""
        LevelNote = ""
        LastError = ""
        Try
            ' Trim drops surrounding spaces from the URL. An empty or malformed URL throws here
            ' and lands in LastError through the general Catch.
            Dim req As HttpWebRequest = CType(WebRequest.Create(Trim(ServerURL)), HttpWebRequest)
            req.Method = "POST"
            req.ContentType = "application/pdf"
            req.Timeout = TimeoutSeconds * 1000
            req.ReadWriteTimeout = req.Timeout
            ' HTTP Basic authentication: the UTF-8 bytes of "user:password" in Base64, set
            ' directly as a header so it goes out with the first request.
            req.Headers("Authorization") = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(UserName & ":" & Password))
            ' Header values travel percent-encoded (UTF-8), so umlauts in the reason survive.
            Dim wishes() As String = {"Level", Level, "MinLevel", MinLevel, "Reason", Reason, "Location", Location, "Contact", ContactInfo, "License", LicenseKey}
            ' The array holds name, value pairs, so stepping by 2 puts each name at n and its
            ' value at n + 1; Level B-LTA becomes the header X-CodeB-Level: B-LTA. Appending ""
            ' turns a Nothing field into an empty string, since EscapeDataString throws on
            ' Nothing.
            For n As Integer = 0 To wishes.Length - 1 Step 2
                req.Headers("X-CodeB-" & wishes(n)) = Uri.EscapeDataString(wishes(n + 1) & "")
            Next
            ' The body has to be written and its stream closed before GetResponse, which sends the
            ' request and waits for the answer.
            Using s As Stream = req.GetRequestStream()
                s.Write(PDF, 0, PDF.Length)
            End Using
            Using resp As WebResponse = req.GetResponse(), sealed As New MemoryStream()
                resp.GetResponseStream().CopyTo(sealed)
                ' Appending "" turns a missing header into an empty string, so EffectiveLevel is
                ' never Nothing.
                EffectiveLevel = resp.Headers("X-CodeB-Level") & ""
                LevelNote = Uri.UnescapeDataString(resp.Headers("X-CodeB-Note") & "")
                ' Returning inside Using still disposes the response and the buffer, and ToArray
                ' has already copied the bytes out.
                Return sealed.ToArray()
            End Using
        Catch ex As WebException
            ' A WebException that carries a Response means the service answered with an error
            ' status. Without one, the service was not reached or did not answer.
            If ex.Response IsNot Nothing Then
                ' The service answered with an error: its reason is the text of the answer.
                Using r As New StreamReader(ex.Response.GetResponseStream(), Encoding.UTF8)
                    ' The error body, read as UTF-8, becomes the reason. The tests expect texts
                    ' such as "Login refused" to appear here.
                    LastError = SignConfig.T("The CodeB signing service refused the seal: ", "Der CodeB-Signaturdienst hat das Siegel abgelehnt: ") & r.ReadToEnd()
                End Using
            ElseIf ex.Status = WebExceptionStatus.Timeout Then
                LastError = SignConfig.T("The CodeB signing service at " & ServerURL & " did not answer within " & TimeoutSeconds & " s.", _
                                         "Der CodeB-Signaturdienst unter " & ServerURL & " hat nicht innerhalb von " & TimeoutSeconds & " s geantwortet.")
            Else
                LastError = SignConfig.T("The CodeB signing service at " & ServerURL & " can't be reached: ", _
                                         "Der CodeB-Signaturdienst unter " & ServerURL & " ist nicht erreichbar: ") & ex.Message
            End If
        Catch ex As Exception
            ' Any other failure, such as a malformed URL, keeps only the exception message.
            LastError = ex.Message
        End Try
        ' Reached only after a Catch, so Nothing always comes with the reason in LastError.
        Return Nothing
    End Function

    '--- reads InputPDF, seals it and writes OutputPDF (empty: InputPDF) ---
    Public Function SealFile(ByVal InputPDF As String, ByVal OutputPDF As String) As Boolean
        Try
            ' Failures while reading InputPDF land in this method's Catch. Seal failures have
            ' already filled LastError inside SealBytes and are just passed on here.
            Dim sealed() As Byte = SealBytes(File.ReadAllBytes(InputPDF))
            If sealed Is Nothing Then Return False
            ' An empty OutputPDF overwrites InputPDF in place with the sealed bytes.
            File.WriteAllBytes(If(OutputPDF = "", InputPDF, OutputPDF), sealed)
            Return True
        Catch ex As Exception
            LastError = ex.Message
            Return False
        End Try
    End Function

End Class
End Namespace
