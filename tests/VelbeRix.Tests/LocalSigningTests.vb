Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.Security.Cryptography.X509Certificates
Imports VelbeRix
Imports Xunit

Public Class LocalSigningTests

    <Fact>
    Public Sub SignFileSignsWithTheSerialThroughBothBranches()
        ' --- into the folders Mono reads CurrentUser\My from: those it saw first ---
        Dim dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        ' Mono derives its current-user certificate and key folders from XDG_CONFIG_HOME, so this
        ' points them into the temp folder.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        ' Opening the store once makes Mono fix its store paths now, before they are read back
        ' below.
        Call New X509Store(StoreName.My, StoreLocation.CurrentUser).Open(OpenFlags.ReadOnly)
        ' Each entry is "type/property". The private static path properties in Mono.Security are
        ' read by reflection, and "/../.." climbs two folders up to the roots handed to the
        ' script.
        Dim roots = {"X509.X509StoreManager, Mono.Security/CurrentUserPath", "Cryptography.KeyPairPersistence, Mono.Security/UserPath", "Cryptography.KeyPairPersistence/UserPath"} _
            .Select(Function(n) n.Split("/"c)).Select(Function(n) Path.GetFullPath(Type.GetType("Mono.Security." & n(0)).GetProperty(n(1), BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing) & "/../.."))
        ' testcert.sh gets the temp folder and the distinct roots. Its trimmed output becomes the
        ' certificate serial used for signing.
        SignConfig.CertSerial = Run("bash", "'" & AppDomain.CurrentDomain.BaseDirectory & "/../../../../testcert.sh' '" & dir & "' '" & String.Join("' '", roots.Distinct()) & "'").Trim()
        SignConfig.Method = "local"
        SignConfig.TSAURL = ""
        Dim input As String = dir & "/in.pdf"
        File.WriteAllBytes(input, SignConfig.MakeTestPDF())
        ' Signs once with useStatic True and once with False, and pdfsig must report each output
        ' as valid.
        For Each useStatic As Boolean In {True, False}
            Dim output As String = dir & "/" & useStatic & ".pdf", err As String = "", level As String = ""
            Assert.True(SignConfig.SignFile(input, output, "", "Approved", useStatic, err, level), err)
            Assert.Contains("Signature is Valid", Run("pdfsig", output))
        Next
    End Sub

    Private Function Run(ByVal file As String, ByVal args As String) As String
        ' ReadToEnd blocks until the process closes its standard output.
        Return Process.Start(New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True}).StandardOutput.ReadToEnd()
    End Function

End Class
