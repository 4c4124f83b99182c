' ======================================================================
'  SignConfig - signing configuration and the sign / connection-test
'  logic shared by the user-facing dialogs.
'
'  The configuration is a small XML file below the roaming application
'  data:
'      %APPDATA%\Selravio\ZUGFeRD\signing.xml
'
'  It stores how PDFs are signed:
'      Method   "local"   - a certificate from the Windows certificate
'                            store (chosen when signing or by serial
'                            number).
'      Method   "remote"  - over the CodeB remote signing service
'                            (AlviNia.RemoteSigner).
'
'  The language of the user interface follows the Windows UI culture
'  (German or English); it can be overridden through LangOverride.
' ======================================================================

Option Explicit On

Imports System
Imports System.IO
Imports System.Text
Imports System.Xml
Imports System.Drawing
Imports System.Security.Cryptography
Imports AlviNia

Namespace VelbeRix
''' <summary>
''' Module-level fields hold the one shared signing configuration. Callers are expected to go
''' through EnsureLoaded, directly or via the public helpers, so that a file changed on disk is read
''' again before it is used.
''' </summary>
Public Module SignConfig

    '--- language override, empty = follow the Windows UI culture ---
    Public LangOverride As String = ""

    '--- the saveable settings ---
    Public Const DefaultRemoteURL As String = ""
    ''' <summary>
    ''' The array order defines the rank used by LevelRank: index plus one, so B-B is 1 and B-LTA is
    ''' 4. Load also checks stored levels against this list.
    ''' </summary>
    Public ReadOnly Levels() As String = {"B-B", "B-T", "B-LT", "B-LTA"}

    ''' <summary>
    ''' Load turns any stored value other than "remote" into "local", so code can test for "remote"
    ''' alone.
    ''' </summary>
    Public Method As String = "local"
    Public CertSerial As String = ""
    Public TSAURL As String = ""

    Public RemoteURL As String = ""
    Public RemoteUser As String = ""
    ''' <summary>
    ''' This is the requested level. Load resets an unknown stored value to B-LTA.
    ''' </summary>
    Public RemoteLevel As String = "B-LTA"
    ''' <summary>
    ''' Load resets this to B-B when it is unknown or ranks above RemoteLevel, so the minimum never
    ''' exceeds the requested level.
    ''' </summary>
    Public RemoteMinLevel As String = "B-B"

    ''' <summary>
    ''' This decides whether Save writes the protected password. SetPassword overwrites it on every
    ''' call.
    ''' </summary>
    Public SavePassword As Boolean = False

    '--- the level the last signing really achieved (in the result) ---
    Public LastLevelNote As String = ""

    '--- optional signature metadata (empty = default of the caller) ---
    Public Reason As String = ""
    Public Location As String = ""
    Public Contact As String = ""

    '--- the password: stored DPAPI-protected (CurrentUser scope), the
    '    session password takes precedence when set ---
    Private StoredPassword As String = ""
    ''' <summary>
    ''' It is set by SetPassword and never written to disk, so it lasts only as long as the process.
    ''' GetPassword prefers it over the stored value.
    ''' </summary>
    Private SessionPassword As String = ""

    ''' <summary>
    ''' It is set before the file is parsed, so a file that fails to parse is not read again on
    ''' every call. It is read again only once its write time changes.
    ''' </summary>
    Private Loaded As Boolean = False
    ''' <summary>
    ''' This is the file's last write time (UTC) as seen at the last Load or Save. EnsureLoaded
    ''' compares it with the current time to notice outside edits.
    ''' </summary>
    Private LoadedStamp As Date = Date.MinValue
    ''' <summary>
    ''' It is passed as extra entropy to both Protect and Unprotect. If it changes, stored passwords
    ''' can no longer be decrypted, and GetPassword then returns an empty string.
    ''' </summary>
    Private ReadOnly Entropy() As Byte = System.Text.Encoding.UTF8.GetBytes("Selravio.ZUGFeRD.SignConfig")

    ' --- the CodeB test server, it must never be used in production ---
    Public Const TestServerHost As String = "phone.codeb.io"

    ' --- information page about the remote signing server ---
    Public Const InfoURL As String = "https://www.signing-info.example/remote-signing/"


    ' ---------------------------------------------------------------------
    '  Language
    ' ---------------------------------------------------------------------
    Public Function Lang() As String
        ' The override is trimmed and lower-cased, so " DE " counts as German. Any other non-empty
        ' value, such as "fr", ends up as English.
        Dim lg As String = LCase(Trim(LangOverride))
        If lg = "" Then
            Try
                ' Only the two-letter ISO code of the UI culture matters. A culture such as de-AT
                ' therefore gives "de".
                lg = Threading.Thread.CurrentThread.CurrentUICulture.TwoLetterISOLanguageName
            Catch ex As Exception
                lg = "en"
            End Try
        End If
        If lg = "de" Then Return "de"
        Return "en"
    End Function

    ''' <summary>
    ''' The language is resolved again on every call, so a change to LangOverride affects the next
    ''' text at once.
    ''' </summary>
    Public Function T(ByVal en As String, ByVal de As String) As String
        If Lang() = "de" Then Return de
        Return en
    End Function


    ' ---------------------------------------------------------------------
    '  Configuration file
    ' ---------------------------------------------------------------------
    Public Function ConfigPath() As String
        ' The path is built with nested two-argument Combine calls below the roaming application
        ' data folder of the current user.
        Return Path.Combine(Path.Combine(Path.Combine( _
            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Selravio"), "ZUGFeRD"), "signing.xml")
    End Function

    Public Sub EnsureLoaded()
        ' The file is reloaded on first use, or when its write time differs from the one recorded.
        ' This picks up changes saved by another process, while the module's own Save updates the
        ' stamp first.
        If Not Loaded OrElse FileStamp() <> LoadedStamp Then Load()
    End Sub

    ''' <summary>
    ''' It returns Date.MinValue when the file is missing or cannot be read. Before the file exists,
    ''' EnsureLoaded therefore sees no change and does not reload.
    ''' </summary>
    Private Function FileStamp() As Date
        Try
            Dim p As String = ConfigPath()
            If File.Exists(p) Then Return File.GetLastWriteTimeUtc(p)
        Catch ex As Exception
        End Try
        Return Date.MinValue
    End Function

    Public Sub Load()
        Loaded = True
        ' The stamp is recorded before parsing, so a reload happens only after the next write,
        ' even if this parse fails.
        LoadedStamp = FileStamp()
        Try
            Dim cfgPath As String = ConfigPath()
            ' When no file exists, all fields keep their current values, including defaults or
            ' values set in this session.
            If Not File.Exists(cfgPath) Then Exit Sub
            ' The stored password is cleared only when a file is read. A file without a password
            ' setting then leaves none.
            StoredPassword = ""
            Dim doc As New XmlDocument()
            doc.Load(cfgPath)
            ' Only setting elements directly below the signing root are read. Unknown names are
            ' ignored, and a repeated name lets the later element win.
            For Each nd As XmlNode In doc.SelectNodes("/signing/setting")
                ' Elements without a name attribute are skipped rather than failing the whole
                ' load.
                If nd.Attributes Is Nothing OrElse nd.Attributes("name") Is Nothing Then Continue For
                Dim v As String = nd.InnerText
                Dim name As String = nd.Attributes("name").Value
                Select Case name
                    Case "method" : Method = v
                    Case "certserial" : CertSerial = v
                    Case "tsaurl" : TSAURL = v
                    Case "remoteurl" : RemoteURL = v
                    Case "remoteuser" : RemoteUser = v
                    Case "remotelevel" : RemoteLevel = v
                    Case "remoteminlevel" : RemoteMinLevel = v
                    Case "reason" : Reason = v
                    Case "location" : Location = v
                    Case "contact" : Contact = v
                    ' Only the exact text "1" enables it. Anything else, including "true", counts
                    ' as False.
                    Case "savepassword" : SavePassword = (v = "1")
                    Case "password" : StoredPassword = v
                End Select
            Next
            '--- clamp the levels to the known values ---
            If Array.IndexOf(Levels, RemoteLevel) < 0 Then RemoteLevel = "B-LTA"
            ' Example: RemoteLevel B-T (rank 2) and RemoteMinLevel B-LT (rank 3) would make every
            ' result fail the minimum, so the minimum drops back to B-B.
            If Array.IndexOf(Levels, RemoteMinLevel) < 0 OrElse LevelRank(RemoteMinLevel) > LevelRank(RemoteLevel) Then
                RemoteMinLevel = "B-B"
            End If
            ' Parse errors are swallowed below. Fields read before the error keep their new
            ' values, and the rest keep their old ones.
            If Method <> "remote" Then Method = "local"
        Catch ex As Exception
        End Try
    End Sub

    '--- saves the configuration, returns False and the message in ErrorText on failure ---
    Public Function Save(ByRef ErrorText As String) As Boolean
        ' The signing folder is created on demand, so the first Save works on a fresh profile.
        ErrorText = ""
        Try
            Dim cfgPath As String = ConfigPath()
            Dim dir As String = Path.GetDirectoryName(cfgPath)
            If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)
            Dim doc As New XmlDocument()
            doc.AppendChild(doc.CreateXmlDeclaration("1.0", "utf-8", Nothing))
            Dim root As XmlElement = doc.CreateElement("signing")
            doc.AppendChild(root)
            AddSetting(doc, root, "method", Method)
            AddSetting(doc, root, "certserial", CertSerial)
            AddSetting(doc, root, "tsaurl", TSAURL)
            AddSetting(doc, root, "remoteurl", RemoteURL)
            AddSetting(doc, root, "remoteuser", RemoteUser)
            AddSetting(doc, root, "remotelevel", RemoteLevel)
            AddSetting(doc, root, "remoteminlevel", RemoteMinLevel)
            AddSetting(doc, root, "reason", Reason)
            AddSetting(doc, root, "location", Location)
            AddSetting(doc, root, "contact", Contact)
            ' IIf returns Object, so ToString turns the chosen "1" or "0" back into a string.
            AddSetting(doc, root, "savepassword", IIf(SavePassword, "1", "0").ToString())
            ' The password element is written only when saving is enabled and a protected value
            ' exists. After SetPassword with DoSave False it is left out, so Save removes a
            ' password written earlier.
            If SavePassword AndAlso StoredPassword <> "" Then AddSetting(doc, root, "password", StoredPassword)
            doc.Save(cfgPath)
            ' The new write time is recorded so that EnsureLoaded does not treat this module's own
            ' write as an outside change and reload.
            LoadedStamp = FileStamp()
            Return True
        Catch ex As Exception
            ErrorText = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each value becomes a setting element with a name attribute, the shape Load reads back.
    ''' </summary>
    Private Sub AddSetting(ByVal doc As XmlDocument, ByVal root As XmlElement, ByVal name As String, ByVal value As String)
        Dim nd As XmlElement = doc.CreateElement("setting")
        nd.SetAttribute("name", name)
        ' Nothing is written as empty text, so every setting is always present in the file.
        If value Is Nothing Then value = ""
        nd.InnerText = value
        root.AppendChild(nd)
    End Sub


    ' ---------------------------------------------------------------------
    '  Password (DPAPI protected on disk)
    ' ---------------------------------------------------------------------
    Public Function GetPassword() As String
        EnsureLoaded()
        ' A password entered in this session wins, even if a different one is stored on disk.
        If SessionPassword <> "" Then Return SessionPassword
        If StoredPassword = "" Then Return ""
        Try
            ' The stored value is Base64 of DPAPI ciphertext for the current Windows user with the
            ' module's entropy. Invalid Base64 or data from another user or machine throws.
            Dim data() As Byte = ProtectedData.Unprotect(Convert.FromBase64String(StoredPassword), Entropy, DataProtectionScope.CurrentUser)
            Return System.Text.Encoding.UTF8.GetString(data)
        Catch ex As Exception
            ' Any decoding failure reads as "no password", which Ready then reports as missing.
            Return ""
        End Try
    End Function

    '--- DoSave False keeps the password for this session only ---
    Public Sub SetPassword(ByVal Password As String, ByVal DoSave As Boolean)
        ' Nothing is treated as an empty password. This clears the session value and stores
        ' nothing.
        If Password Is Nothing Then Password = ""
        SessionPassword = Password
        SavePassword = DoSave
        ' Any earlier stored value is dropped first, so a failed Protect, or DoSave False, leaves
        ' no old password to be saved.
        StoredPassword = ""
        If DoSave AndAlso Password <> "" Then
            Try
                StoredPassword = Convert.ToBase64String(ProtectedData.Protect(System.Text.Encoding.UTF8.GetBytes(Password), Entropy, DataProtectionScope.CurrentUser))
            Catch ex As Exception
                StoredPassword = ""
            End Try
        End If
    End Sub


    ' ---------------------------------------------------------------------
    '  Levels and status
    ' ---------------------------------------------------------------------
    Public Function NormLevel(ByVal Level As String) As String
        ' Trimming and upper-casing make " pades-b-lt " give "B-LT". A name without either prefix
        ' is returned as is.
        If Level Is Nothing Then Return ""
        Dim s As String = Trim(Level).ToUpperInvariant()
        ' The PADES- prefix is checked first, so a value carrying both prefixes in that order
        ' loses both.
        If s.StartsWith("PADES-") Then s = s.Substring(6)
        If s.StartsWith("ADES-") Then s = s.Substring(5)
        Return s
    End Function

    Public Function LevelRank(ByVal Level As String) As Integer
        ' IndexOf gives -1 for unknown levels, so they rank 0, below every known level.
        Return Array.IndexOf(Levels, NormLevel(Level)) + 1
    End Function

    Public Function IsRemote() As Boolean
        EnsureLoaded()
        Return (Method = "remote")
    End Function

    ''' <summary>
    ''' It builds a one-line status text in the current UI language. The test-server warning is
    ''' appended whenever the remote URL points at the service's test host.
    ''' </summary>
    Public Function Describe() As String
        EnsureLoaded()
        If IsRemote() Then
            Dim u As String = RemoteUser
            If u = "" Then u = T("no user set", "kein Benutzer eingetragen")
            Dim txt As String = T("CodeB remote signing service, PAdES ", "CodeB-Fernsignatur, PAdES ") & RemoteLevel & " (" & u & ")"
            If IsTestServer(RemoteURL) Then txt &= T(" - TEST SERVER, not for production", " - TESTSERVER, nicht für den Produktivbetrieb")
            Return txt
        End If
        If Trim(CertSerial) <> "" Then
            Return T("Local certificate, serial number ", "Lokales Zertifikat, Seriennummer ") & CertSerial
        End If
        Return T("Local certificate (chosen when signing)", "Lokales Zertifikat (Auswahl beim Signieren)")
    End Function

    '--- checks that a remote configuration is complete, fills Missing ---
    Public Function Ready(ByRef Missing As String) As Boolean
        ' Each missing item overwrites the previous one. When several are missing, only the last
        ' checked is reported: the password first, then the user name, then the URL.
        EnsureLoaded()
        Missing = ""
        If IsRemote() Then
            If Trim(RemoteURL) = "" Then Missing = T("server URL", "Server-URL")
            If Trim(RemoteUser) = "" Then Missing = T("user name", "Benutzername")
            ' GetPassword also counts a stored password that cannot be decrypted, since it returns
            ' an empty string then.
            If GetPassword() = "" Then Missing = T("password", "Passwort")
        End If
        Return (Missing = "")
    End Function


    ' ---------------------------------------------------------------------
    '  Signing - the shared worker (no forms involved)
    ' ---------------------------------------------------------------------
    Public Function SignFile(ByVal InputPDF As String, ByVal OutputPDF As String, ByVal LicenseKey As String, ByVal DefaultReason As String, ByVal UseStaticPDFSign As Boolean, ByRef ErrorText As String, ByRef EffectiveLevel As String) As Boolean
        ' EffectiveLevel starts empty and is filled only by the remote path. Local signing always
        ' returns it empty.
        EnsureLoaded()
        ErrorText = ""
        EffectiveLevel = ""
        If LicenseKey Is Nothing Then LicenseKey = ""
        Dim signReason As String = Reason
        ' A configured reason wins. The caller's default is used only when the saved reason is
        ' blank.
        If Trim(signReason) = "" Then signReason = DefaultReason
        Try
            If IsRemote() Then
                Dim miss As String = ""
                ' Completeness is checked before any network call, so a missing item produces a
                ' clear message instead of a server error.
                If Not Ready(miss) Then
                    ErrorText = T("Remote signing is not configured completely - missing: ", "Fernsignatur ist nicht vollständig eingerichtet - es fehlt: ") & miss
                    Return False
                End If
                ' LastLevelNote is cleared before the call, so a failed sign leaves no note from
                ' an earlier run.
                LastLevelNote = ""
                Dim rs As New RemoteSigner()
                rs.LicenseKey = LicenseKey
                rs.ServerURL = RemoteURL
                rs.UserName = RemoteUser
                rs.Password = GetPassword()
                rs.Level = RemoteLevel
                rs.MinLevel = RemoteMinLevel
                rs.Reason = signReason
                rs.Location = Location
                rs.ContactInfo = Contact
                ' A remote seal may take up to 120 seconds. SignFileUI runs this on a background
                ' thread for that reason.
                rs.TimeoutSeconds = 120
                Dim ok As Boolean = rs.SealFile(InputPDF, OutputPDF)
                ' The achieved level and its note are copied even when sealing fails, so callers
                ' can show why a minimum was not reached.
                EffectiveLevel = rs.EffectiveLevel
                LastLevelNote = rs.LevelNote
                If Not ok Then ErrorText = rs.LastError
                Return ok
            Else
                Dim SignError As String = ""
                ' The library is told to stop when the certificate is not found only when a serial
                ' number is configured.
                Dim StopIfCertNotFound As Boolean = (Trim(CertSerial) <> "")
                Dim ret As Boolean
                Dim CertEmail As String = ""
                Dim SignCert As X509Certificates.X509Certificate2 = Nothing
                ' Both branches pass the same settings. One uses the static PDF signer, the other
                ' an instance of the XML class for the second ZUGFeRD version.
                If UseStaticPDFSign Then
                    ret = PDF.Sign_PDF(InputPDF, LicenseKey, Trim(CertSerial), 2, signReason, Contact, Location, OutputPDF, "", 0, 0, 0, 0, 1, "", True, Trim(TSAURL), 30000, False, False, StopIfCertNotFound, SignError, False, False, "", CertEmail, SignCert)
                Else
                    Dim iXMLObject As New AlviNia.XML(LicenseKey, iXML.ZUGFeRDVersion.Version2)
                    ret = iXMLObject.SignPDF(InputPDF, LicenseKey, Trim(CertSerial), 2, signReason, Contact, Location, OutputPDF, "", 0, 0, 0, 0, 1, "", True, Trim(TSAURL), 30000, False, False, StopIfCertNotFound, SignError, False, False, "", CertEmail, "", False, True, SignCert)
                    ' When the instance call fails without filling SignError, its LastError
                    ' supplies the message, so a failure is not reported with empty text.
                    If Not ret AndAlso SignError = "" Then SignError = iXMLObject.LastError
                End If
                If Not ret Then ErrorText = SignError
                Return ret
            End If
        Catch ex As Exception
            ErrorText = ex.Message
            Return False
        End Try
    End Function


    ' ---------------------------------------------------------------------
    '  Background jobs with a focus-safe progress window.
    '
    '  A progress form is shown owned by the active form (so it stays in
    '  front and can not slip behind), the work runs in a background thread
    '  while the UI pump keeps processing messages, and all open forms are
    '  disabled for the duration.
    ' ---------------------------------------------------------------------
    Private Class SignJob
        ''' <summary>
        ''' Input fields are filled by SignFileUI or TestRemote before the thread starts. Result,
        ''' ErrorText and EffectiveLevel are written by Run and read only after WaitFor has seen the
        ''' thread end.
        ''' </summary>
        Public InputPDF As String = ""
        Public OutputPDF As String = ""
        Public LicenseKey As String = ""
        Public DefaultReason As String = ""
        Public UseStatic As Boolean = False
        Public ErrorText As String = ""
        Public EffectiveLevel As String = ""
        Public Result As Boolean = False
        ''' <summary>
        ''' It selects the connection test, which uses the Test fields and ignores the file and
        ''' reason fields.
        ''' </summary>
        Public TestOnly As Boolean = False
        Public TestURL As String = ""
        Public TestUser As String = ""
        Public TestPassword As String = ""
        Public TestLevel As String = ""
        '--- runs in a background thread, touches no controls ---
        Public Sub Run()
            ' Exceptions are caught here because an unhandled exception on this thread would end
            ' the process instead of reaching the waiting UI loop.
            Try
                If TestOnly Then
                    ' Run writes the shared LastLevelNote from the worker thread. The UI thread
                    ' only waits in WaitFor meanwhile, and reads it afterwards.
                    LastLevelNote = ""
                    Dim rs As New RemoteSigner()
                    rs.LicenseKey = LicenseKey
                    rs.ServerURL = TestURL
                    rs.UserName = TestUser
                    rs.Password = TestPassword
                    rs.Level = TestLevel
                    ' B-B is the lowest rank, so the test accepts whatever level the server
                    ' reaches and only checks that sealing works.
                    rs.MinLevel = "B-B"
                    rs.Reason = "Connection test"
                    rs.TimeoutSeconds = 120
                    Dim out As Byte() = rs.SealBytes(MakeTestPDF())
                    EffectiveLevel = rs.EffectiveLevel
                    LastLevelNote = rs.LevelNote
                    ' A non-null result counts as success. The sealed bytes are then discarded.
                    Result = (out IsNot Nothing)
                    If Not Result Then ErrorText = rs.LastError
                Else
                    Result = SignFile(InputPDF, OutputPDF, LicenseKey, DefaultReason, UseStatic, ErrorText, EffectiveLevel)
                End If
            Catch ex As Exception
                Result = False
                ErrorText = ex.Message
            End Try
        End Sub
    End Class

    '--- small progress window, the user can not close it ---
    Private Class ProgressForm
        Inherits Form
        Private lblMsg As New Label()
        Private lblTime As New Label()
        Private bar As New ProgressBar()
        ''' <summary>
        ''' It starts at -1, so the first SetElapsed call with 0 seconds still updates the label.
        ''' </summary>
        Private lastSec As Integer = -1
        Public AllowClose As Boolean = False
        Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
            ' Only closing by the user is blocked. Closing by code works after WaitFor sets
            ' AllowClose, and other reasons, such as Windows shutting down, are not blocked.
            If (Not AllowClose) AndAlso e.CloseReason = CloseReason.UserClosing Then e.Cancel = True
            MyBase.OnFormClosing(e)
        End Sub
        ''' <summary>
        ''' The form sizes itself from the label and the marquee bar. The label wraps at 420 pixels,
        ''' so a long message grows the form downwards rather than sideways.
        ''' </summary>
        Public Sub New(ByVal Message As String)
            Text = T("Signing", "Signieren")
            FormBorderStyle = FormBorderStyle.FixedDialog
            ControlBox = False
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False
            ' The start position is manual because ShowOver places the form itself over the owner.
            StartPosition = FormStartPosition.Manual
            Font = SystemFonts.MessageBoxFont
            AutoScaleMode = AutoScaleMode.Font
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
            Padding = New Padding(16, 14, 16, 14)
            Dim pnl As New TableLayoutPanel()
            pnl.AutoSize = True
            pnl.ColumnCount = 1
            pnl.Dock = DockStyle.Fill
            lblMsg.Text = Message
            lblMsg.AutoSize = True
            lblMsg.MaximumSize = New Size(420, 0)
            bar.Style = ProgressBarStyle.Marquee
            bar.MarqueeAnimationSpeed = 30
            bar.Size = New Size(380, 18)
            bar.Margin = New Padding(3, 10, 3, 6)
            lblTime.AutoSize = True
            lblTime.ForeColor = SystemColors.GrayText
            lblTime.Text = T("Please wait …", "Bitte warten …")
            pnl.Controls.Add(lblMsg)
            pnl.Controls.Add(bar)
            pnl.Controls.Add(lblTime)
            Controls.Add(pnl)
        End Sub
        '--- shows owned by the owner (or centered on screen without one) ---
        Public Sub ShowOver(ByVal owner As Form)
            ' The form can be owned only by an owner that is still usable and visible. Otherwise
            ' it is centered on screen and kept on top, so it does not vanish behind other
            ' windows.
            If owner IsNot Nothing AndAlso Not owner.IsDisposed AndAlso owner.Visible Then
                MyBase.Show(owner)
                ' Example: an 800 by 600 owner and a 420 by 140 form put the form 190 pixels right
                ' and 230 pixels down from the owner's corner. Math.Max pins a form larger than
                ' the owner to its top-left corner.
                Location = New Point(owner.Left + Math.Max(0, (owner.Width - Width) \ 2), owner.Top + Math.Max(0, (owner.Height - Height) \ 2))
            Else
                StartPosition = FormStartPosition.CenterScreen
                TopMost = True
                MyBase.Show()
            End If
            ' Refresh paints the form at once, before the UI thread starts its waiting loop.
            Refresh()
        End Sub
        Public Sub SetElapsed(ByVal seconds As Integer)
            ' WaitFor calls this about every 50 ms. The label text changes only when the whole
            ' second changes, so about one in twenty calls repaints.
            If IsDisposed OrElse seconds = lastSec Then Return
            lastSec = seconds
            lblTime.Text = T("Please wait … ", "Bitte warten … ") & seconds.ToString() & " s"
        End Sub
    End Class

    '--- runs a job in a background thread with a progress window owned
    '    by the active form; all other open forms are disabled while it
    '    runs, so nothing can slip behind a message box ---
    Private Sub WaitFor(ByVal job As SignJob, ByVal Message As String)
        '--- remember the active form and collect the enabled open forms ---
        Dim disabled As New List(Of Form)()
        ' Form.ActiveForm can be Nothing when the application is not in the foreground. The
        ' progress window is then centered on screen, and no form is re-activated at the end.
        Dim owner As Form = Nothing
        Try
            owner = Form.ActiveForm
            ' The enabled forms are collected before the progress form is created, so it is not
            ' disabled itself. Forms that were already disabled are left out, so they are not
            ' enabled by mistake later.
            For Each f As Form In Application.OpenForms
                If f.Enabled Then disabled.Add(f)
            Next
        Catch ex As Exception
        End Try
        Dim pf As ProgressForm = Nothing
        Try
            ' A failing progress window does not stop the job. The loop then runs without it.
            pf = New ProgressForm(Message)
            pf.ShowOver(owner)
        Catch ex As Exception
            pf = Nothing
        End Try
        ' Disabling the forms stops the user from starting other actions while DoEvents below
        ' keeps processing their messages.
        For Each f As Form In disabled
            Try
                f.Enabled = False
            Catch ex As Exception
            End Try
        Next
        Application.UseWaitCursor = True
        Dim started As Date = Date.Now
        Try
            ' Run reaches the instance's fields through the delegate, so the caller's job object
            ' receives the results.
            Dim t As New System.Threading.Thread(AddressOf job.Run)
            t.IsBackground = True
            t.Start()
            While t.IsAlive
                ' DoEvents keeps the forms painting and the marquee moving. Join(50) then waits at
                ' most 50 ms, so the loop ends soon after the thread finishes.
                Application.DoEvents()
                t.Join(50)
                ' The elapsed time comes from the wall clock and is rounded by CInt, so the label
                ' shows whole seconds.
                If pf IsNot Nothing Then pf.SetElapsed(CInt((Date.Now - started).TotalSeconds))
            End While
        Finally
            Application.UseWaitCursor = False
            If pf IsNot Nothing Then
                Try
                    ' AllowClose must be set before Close, or OnFormClosing could block the close.
                    pf.AllowClose = True
                    pf.Close()
                    pf.Dispose()
                Catch ex As Exception
                End Try
            End If
            ' Only the forms this call disabled are enabled again. Forms closed during the job are
            ' skipped.
            For Each f As Form In disabled
                Try
                    If Not f.IsDisposed Then f.Enabled = True
                Catch ex As Exception
                End Try
            Next
            Try
                ' The remembered form is activated again, so focus returns to the window that
                ' started the job.
                If owner IsNot Nothing AndAlso Not owner.IsDisposed Then owner.Activate()
            Catch ex As Exception
            End Try
        End Try
    End Sub

    '--- like SignFile, but a remote sign runs with a focus-safe progress
    '    window in a background thread ---
    Public Function SignFileUI(ByVal InputPDF As String, ByVal OutputPDF As String, ByVal LicenseKey As String, ByVal DefaultReason As String, ByVal UseStaticPDFSign As Boolean, ByRef ErrorText As String, ByRef EffectiveLevel As String) As Boolean
        ' Local signing runs directly on the calling thread, with no progress window. Only remote
        ' signing goes through the background job.
        If Not IsRemote() Then
            Return SignFile(InputPDF, OutputPDF, LicenseKey, DefaultReason, UseStaticPDFSign, ErrorText, EffectiveLevel)
        End If
        ' The file and reason fields are copied into a job. Run then calls SignFile on the worker
        ' thread, so the same configuration checks apply.
        Dim job As New SignJob()
        job.InputPDF = InputPDF
        job.OutputPDF = OutputPDF
        job.LicenseKey = LicenseKey
        job.DefaultReason = DefaultReason
        job.UseStatic = UseStaticPDFSign
        WaitFor(job, T("The PDF is being signed by the CodeB remote signing service." & vbCrLf & "This can take up to a minute.", _
                       "Das PDF wird über die CodeB-Fernsignatur signiert." & vbCrLf & "Das kann bis zu einer Minute dauern."))
        ' The results are read only after WaitFor returns, and that happens only once the worker
        ' thread has ended.
        ErrorText = job.ErrorText
        EffectiveLevel = job.EffectiveLevel
        Return job.Result
    End Function


    ' ---------------------------------------------------------------------
    '  Connection test - seals a small test PDF and reports the outcome
    ' ---------------------------------------------------------------------
    Public Function TestRemote(ByVal URL As String, ByVal User As String, ByVal Password As String, ByVal Level As String, ByVal LicenseKey As String, ByRef ErrorText As String, ByRef EffectiveLevel As String) As Boolean
        '--- the test runs in a background thread with a focus-safe progress window ---
        Dim job As New SignJob()
        ' The test uses the values passed in rather than the saved configuration, so a dialog can
        ' test settings before they are saved.
        job.TestOnly = True
        job.TestURL = URL
        job.TestUser = User
        job.TestPassword = Password
        job.TestLevel = Level
        job.LicenseKey = LicenseKey
        WaitFor(job, T("Testing the connection to the CodeB remote signing service …", "Verbindung zur CodeB-Fernsignatur wird getestet …"))
        ErrorText = job.ErrorText
        EffectiveLevel = job.EffectiveLevel
        Return job.Result
    End Function

    ''' <summary>
    ''' It builds a one-page PDF in memory with five objects: catalog, page tree, page, content
    ''' stream and Helvetica font. The cross-reference table points at each object's byte offset.
    ''' </summary>
    Public Function MakeTestPDF() As Byte()
        ' The page's content stream draws one line of 16-point text 72 points from the left edge,
        ' near the top of the 595 by 842 point (A4) page.
        Dim s As String = "BT /F1 16 Tf 72 760 Td (Selravio ZUGFeRD - signature connection test) Tj ET"
        Dim objs() As String = _
            {"<< /Type /Catalog /Pages 2 0 R >>", _
             "<< /Type /Pages /Kids [3 0 R] /Count 1 >>", _
             "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>", _
             "<< /Length " & s.Length.ToString() & " >>" & vbLf & "stream" & vbLf & s & vbLf & "endstream", _
             "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>"}
        Dim body As New StringBuilder()
        ' All text is ASCII, so the StringBuilder length always equals the byte count. That is why
        ' body.Length can be used as an offset.
        body.Append("%PDF-1.4" & vbLf)
        Dim offsets(objs.Length - 1) As Integer
        For n As Integer = 0 To objs.Length - 1
            ' An object's offset is the length of everything before it. Example: the header
            ' "%PDF-1.4" plus line feed is 9 characters, so object 1 starts at offset 9.
            offsets(n) = body.Length
            body.Append((n + 1).ToString() & " 0 obj" & vbLf & objs(n) & vbLf & "endobj" & vbLf)
        Next
        Dim xref As Integer = body.Length
        ' The subsection starts at object 0 and has six entries: the free entry 0 plus the five
        ' objects.
        body.Append("xref" & vbLf & "0 " & (objs.Length + 1).ToString() & vbLf)
        ' Each cross-reference entry must be exactly 20 bytes. Ten digits, a space, five digits, a
        ' space, the keyword and CR LF make 20, which is why these lines end in vbCrLf and the
        ' rest in vbLf.
        body.Append("0000000000 65535 f" & vbCrLf)
        For n As Integer = 0 To objs.Length - 1
            ' Example: offset 9 is written as "0000000009 00000 n".
            body.Append(offsets(n).ToString("0000000000") & " 00000 n" & vbCrLf)
        Next
        ' /Size counts the free entry too, so it is the number of objects plus one, matching the
        ' xref subsection.
        body.Append("trailer" & vbLf & "<< /Size " & (objs.Length + 1).ToString() & " /Root 1 0 R >>" & vbLf)
        ' startxref gives the byte offset of the xref keyword, taken from the builder length
        ' before the table was appended.
        body.Append("startxref" & vbLf & xref.ToString() & vbLf & "%%EOF" & vbLf)
        Return System.Text.Encoding.ASCII.GetBytes(body.ToString())
    End Function

    '--- opens the information page about the remote signing server ---
    Public Sub OpenInfoPage()
        Try
            ' Process.Start with a URL opens it in the default handler. Any failure is ignored, so
            ' a missing browser does not interrupt the dialog.
            Process.Start(InfoURL)
        Catch ex As Exception
        End Try
    End Sub

    '--- True if the URL's host is the CodeB test server; a URL that can
    '    not be parsed is checked for the host name anywhere in it ---
    Public Function IsTestServer(ByVal URL As String) As Boolean
        If URL Is Nothing Then Return False
        Try
            ' Only the parsed host is compared, case-insensitively, so a URL that merely mentions
            ' the test host in its path does not match.
            Return (New Uri(Trim(URL)).Host.ToLowerInvariant() = TestServerHost)
        Catch ex As Exception
            ' Text that cannot be parsed as an absolute URI, such as a bare host name without a
            ' scheme, is checked by substring instead.
            Return URL.ToLowerInvariant().Contains(TestServerHost)
        End Try
    End Function

    '--- warning text when the CodeB test server is configured ---
    Public Function TestServerWarning() As String
        ' The warning is returned in the current UI language. Describe appends its own shorter
        ' note when the test server is configured.
        Return T("https://phone.codeb.io is only the CodeB test server - use it for tests, not in production. Enter the URL of your production CodeB server.", _
                 "https://phone.codeb.io ist nur der Testserver von CodeB - für Tests geeignet, nicht für den produktiven Einsatz. Tragen Sie die URL Ihres produktiven CodeB-Servers ein.")
    End Function

End Module
End Namespace
