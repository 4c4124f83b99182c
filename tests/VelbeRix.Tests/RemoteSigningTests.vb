Option Explicit On

Imports System.IO
Imports System.Net.Sockets
Imports AlviNia
Imports VelbeRix
Imports Xunit

Public Class RemoteSigningTests

    ' --- the CodeB stand-in, started once in this process (no time-stamp authority: it reaches B-B) ---
    Private Shared ReadOnly Url As String = StartStandIn()

    Private Shared Function StartStandIn() As String
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        Dim port As Integer = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
        CodeB.SignServer.Start(port, "alice", "s3cret", "")
        Return "http://127.0.0.1:" & port & "/seal"
    End Function

    Private Shared Function Signer(ByVal Password As String, ByVal Level As String, ByVal MinLevel As String) As RemoteSigner
        Dim rs As New RemoteSigner()
        rs.ServerURL = Url
        rs.UserName = "alice"
        rs.Password = Password
        rs.Level = Level
        rs.MinLevel = MinLevel
        Return rs
    End Function

    <Fact>
    Public Sub SignFileRemoteSealsThePdf()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "velberix-remote-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir)
        SignConfig.Method = "remote"
        SignConfig.RemoteURL = Url
        SignConfig.RemoteUser = "alice"
        SignConfig.SetPassword("s3cret", False)
        SignConfig.RemoteLevel = "B-B"
        SignConfig.RemoteMinLevel = "B-B"
        SignConfig.Reason = "Geprüft"
        Dim inPdf As String = Path.Combine(dir, "in.pdf"), outPdf As String = Path.Combine(dir, "out.pdf")
        File.WriteAllBytes(inPdf, SignConfig.MakeTestPDF())
        Dim err As String = "", level As String = ""

        Assert.True(SignConfig.SignFile(inPdf, outPdf, "", "", False, err, level), err)
        Assert.Equal("B-B", level)
        Assert.Equal("", SignConfig.LastLevelNote)
        ' Code page 28591 maps each byte to one character, so the binary PDF can be searched as
        ' text without decoding losses.
        Dim pdf As String = Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(outPdf))
        Assert.Contains("/SubFilter/ETSI.CAdES.detached", pdf)
        ' The reason must contain ü as the single byte FC in a literal string, so the umlaut has
        ' survived the header encoding.
        Assert.Contains("/Reason(Gepr" & ChrW(&HFC) & "ft)", pdf)
        ' An empty output path makes SignFile seal in.pdf in place, which the next line checks by
        ' reading that file again.
        Assert.True(SignConfig.SignFile(inPdf, "", "", "", False, err, level), err)
        Assert.Contains("/SubFilter/ETSI.CAdES.detached", File.ReadAllText(inPdf))
    End Sub

    <Fact>
    Public Sub LevelAboveTheMeansIsLoweredWithItsNote()
        Dim rs As RemoteSigner = Signer("s3cret", "B-LTA", "B-B")
        Assert.NotNull(rs.SealBytes(SignConfig.MakeTestPDF()))
        Assert.Equal("B-B", rs.EffectiveLevel)
        Assert.Contains("time-stamp authority", rs.LevelNote)
    End Sub

    <Theory>
    <InlineData("wrong", "B-B", "Login refused")>
    <InlineData("s3cret", "B-T", "minimum level B-T")>
    Public Sub RefusalsLeaveTheServiceReason(ByVal Password As String, ByVal MinLevel As String, ByVal Reason As String)
        ' A wrong password and an unreachable minimum B-T both return Nothing, with the service's
        ' text in LastError and no effective level.
        Dim rs As RemoteSigner = Signer(Password, "B-LTA", MinLevel)
        Assert.Null(rs.SealBytes(SignConfig.MakeTestPDF()))
        Assert.Contains(Reason, rs.LastError)
        Assert.Equal("", rs.EffectiveLevel)
    End Sub

End Class
