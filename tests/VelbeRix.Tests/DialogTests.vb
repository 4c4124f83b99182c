Option Explicit On

Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports VelbeRix
Imports Xunit

' SignConfig and its file are shared by every test: run them one at a time
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the real settings dialog from a timer, because ShowSettings stays in its modal loop until
''' the dialog is closed.
''' </summary>
Public Class DialogTests

    ' --- shows the dialog through ShowSettings, fills in the given controls (name, value pairs),
    '     presses OK; a message box is closed, a dialog still open after OK is closed ---
    Private Shared Function ShowAndPressOK(ByVal ParamArray values() As Object) As Boolean
        ' Each call gets a fresh, unique config folder, so no saved file exists beforehand and
        ' RemoteRefusalsSaveNothing can check that none appears.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "velberix-dlg-" & Guid.NewGuid().ToString("N")))
        Dim pressed As Boolean = False
        ' A Windows Forms timer: its Tick runs every 200 ms on the thread running the modal loop,
        ' so it can work with the open forms.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               If Application.OpenForms.Count = 0 Then Return
                               ' The most recently opened form is the one on top: the settings
                               ' dialog or something it opened.
                               Dim f As Form = Application.OpenForms(Application.OpenForms.Count - 1)
                               ' After the first pass, pressed is True, so every later tick closes
                               ' whatever is open. That covers a message box raised by OK or the
                               ' dialog still open after a refusal.
                               If Not TypeOf f Is SignSettingsForm OrElse pressed Then
                                   f.Close()
                                   Return
                               End If
                               pressed = True
                               For i As Integer = 0 To values.Length - 1 Step 2
                                   Dim c As Control = Ctl(f, CStr(values(i)))
                                   ' The property is chosen by control type: SelectedItem for
                                   ' combo boxes, Checked for radio buttons, Text otherwise.
                                   ' CallByName sets it late-bound, so one list can mix strings
                                   ' and Booleans.
                                   CallByName(c, If(TypeOf c Is ComboBox, "SelectedItem", If(TypeOf c Is RadioButton, "Checked", "Text")), CallType.Let, values(i + 1))
                               Next
                               ' BeginInvoke queues the click, so OK runs after this Tick returns
                               ' rather than nested inside it.
                               f.BeginInvoke(New MethodInvoker(AddressOf DirectCast(Ctl(f, "btnOK"), Button).PerformClick))
                           End Sub
        t.Start()
        Try
            Return SignSettingsForm.ShowSettings(Nothing, "")
        Finally
            ' Disposing stops the timer, so it can't close forms shown by a later test.
            t.Dispose()
        End Try
    End Function

    Private Shared Function Ctl(ByVal f As Form, ByVal name As String) As Control
        ' Reads a private instance field of the dialog by name through reflection. An unknown name
        ' makes GetField return Nothing, and GetValue then fails.
        Return DirectCast(GetType(SignSettingsForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Control)
    End Function

    <Fact>
    Public Sub OKSavesTheFieldsThatLoadReadsBack()
        ' The URL has spaces at both ends and is expected back trimmed from the saved settings.
        Assert.True(ShowAndPressOK("rbRemote", True, "txtURL", " https://127.0.0.1:1/sign ", "txtUser", "bob", "cboLevel", "B-LT", "cboMinLevel", "B-T", "txtReason", "Approved"))
        ' Resetting these in memory before Load proves that the asserted values come from the
        ' file, not from what the dialog left behind.
        SignConfig.Method = "local"
        SignConfig.RemoteURL = ""
        SignConfig.Load()
        Assert.Equal("remote", SignConfig.Method)
        Assert.Equal("https://127.0.0.1:1/sign", SignConfig.RemoteURL)
        Assert.Equal("bob", SignConfig.RemoteUser)
        Assert.Equal("B-LT", SignConfig.RemoteLevel)
        Assert.Equal("B-T", SignConfig.RemoteMinLevel)
        Assert.Equal("Approved", SignConfig.Reason)
    End Sub

    <Theory>
    <InlineData("http://127.0.0.1:1/sign", "B-B")>
    <InlineData("https://127.0.0.1:1/sign", "B-LTA")>
    Public Sub RemoteRefusalsSaveNothing(ByVal url As String, ByVal minLevel As String)
        ' Two refusals: a plain http URL, and an https URL whose minimum level B-LTA is above the
        ' chosen B-T. Both make ShowSettings return False.
        Assert.False(ShowAndPressOK("rbRemote", True, "txtURL", url, "cboLevel", "B-T", "cboMinLevel", minLevel))
        ' A refused OK must leave no config file behind.
        Assert.False(File.Exists(SignConfig.ConfigPath()))
    End Sub

End Class
