Option Explicit On

Imports System.IO
Imports VelbeRix
Imports Xunit

Public Class SignConfigTests

    <Fact>
    Public Sub SavedSettingsComeBackThroughLoad()
        ' A unique config folder per run, so Save writes a fresh file that no earlier test has
        ' touched.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "velberix-tests-" & Guid.NewGuid().ToString("N")))
        SignConfig.Method = "remote"
        SignConfig.CertSerial = "0A1B2C"
        SignConfig.TSAURL = "http://127.0.0.1:1/tsa"
        SignConfig.RemoteURL = "https://127.0.0.1:1/sign"
        SignConfig.RemoteUser = "alice"
        SignConfig.RemoteLevel = "B-LT"
        SignConfig.RemoteMinLevel = "B-T"
        SignConfig.Reason = "Approved"
        ' True turns SavePassword on, so the password is written by Save and comes back through
        ' GetPassword after Load.
        SignConfig.SetPassword("s3cret", True)
        Dim err As String = ""
        Assert.True(SignConfig.Save(err), err)

        ' change everything in memory, then read the file back
        SignConfig.SetPassword("", False)
        ' Every field gets a different value in memory, so each assert after Load can only pass if
        ' Load read that value from the file.
        SignConfig.Method = "local"
        SignConfig.CertSerial = ""
        SignConfig.TSAURL = ""
        SignConfig.RemoteURL = ""
        SignConfig.RemoteUser = ""
        SignConfig.RemoteLevel = "B-B"
        SignConfig.RemoteMinLevel = "B-B"
        SignConfig.Reason = ""
        SignConfig.Load()

        Assert.Equal("remote", SignConfig.Method)
        Assert.Equal("0A1B2C", SignConfig.CertSerial)
        Assert.Equal("http://127.0.0.1:1/tsa", SignConfig.TSAURL)
        Assert.Equal("https://127.0.0.1:1/sign", SignConfig.RemoteURL)
        Assert.Equal("alice", SignConfig.RemoteUser)
        Assert.Equal("B-LT", SignConfig.RemoteLevel)
        Assert.Equal("B-T", SignConfig.RemoteMinLevel)
        Assert.Equal("Approved", SignConfig.Reason)
        ' The flag itself must also survive the round trip, not only the password.
        Assert.True(SignConfig.SavePassword)
        Assert.Equal("s3cret", SignConfig.GetPassword())
    End Sub

End Class
