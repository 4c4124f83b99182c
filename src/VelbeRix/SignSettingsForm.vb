' Builds and runs a modal dialog that chooses how PDFs are signed: with a local certificate from
' the current user's store, or with a remote signing service reached by URL, user name and
' password. The constructor lays out three group boxes of label, field and button rows with
' NewGrid and AddRow. It then fills every field from SignConfig and only after that wires the
' event handlers. Nothing is written back until OK: btnOK_Click validates the remote choices,
' copies all fields into SignConfig and calls Save, and only a successful save closes the dialog
' with OK. ShowSettings is the entry point; it sets LicenseKey, shows the form and disposes it.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography.X509Certificates
Imports System.ComponentModel
Namespace VelbeRix
Public Class SignSettingsForm
    Inherits Form

    ''' <summary>
    ''' Set by ShowSettings after construction and read only by the connection test, so the
    ''' constructor must not rely on it.
    ''' </summary>
    Public LicenseKey As String = ""

    Public Sub New()
        ' Loaded first because every caption and initial value below comes from SignConfig.
        SignConfig.EnsureLoaded()

        ' SignConfig.T is given the English and the German wording of every caption, so a new
        ' control needs both texts.
        Text = SignConfig.T("Signature settings", "Signatur-Einstellungen")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        AutoScaleMode = AutoScaleMode.Font
        Font = SystemFonts.MessageBoxFont

        ' group boxes grow with their content, then share full width of the form
        AutoSize = True
        ' GrowAndShrink makes the form follow the size of root in both directions, so the user
        ' cannot resize the window and only the content sets its size.
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Padding = New Padding(10)

        ' A single-column grid stacks, from top to bottom, the two method radio buttons, the three
        ' group boxes and the button row.
        Dim root As New TableLayoutPanel
        root.AutoSize = True
        root.ColumnCount = 1
        root.Dock = DockStyle.Fill

        rbLocal.Text = SignConfig.T("Local certificate (Windows certificate store or smart card)", "Lokales Zertifikat (Windows-Zertifikatsspeicher oder Smartcard)")
        rbRemote.Text = SignConfig.T("CodeB remote signing service (PAdES, no local certificate needed)", "CodeB-Fernsignatur (PAdES, kein lokales Zertifikat nötig)")
        rbLocal.AutoSize = True
        rbRemote.AutoSize = True
        ' Both radio buttons share one container, which makes them mutually exclusive without
        ' extra code.
        root.Controls.Add(rbLocal)
        root.Controls.Add(rbRemote)

        grpLocal.Text = SignConfig.T("Local certificate", "Lokales Zertifikat")
        Dim gl As TableLayoutPanel = NewGrid()

        lblSerial.Text = SignConfig.T("Certificate serial number:", "Seriennummer des Zertifikats:")
        btnCert.Text = SignConfig.T("Choose...", "Auswählen...")
        btnCert.AutoSize = True
        AddRow(gl, lblSerial, txtSerial, btnCert)

        lblSerialHint.Text = SignConfig.T("Empty = the certificate is chosen when signing.", "Leer = Zertifikat wird beim Signieren ausgewählt.")
        lblSerialHint.AutoSize = True
        lblSerialHint.ForeColor = SystemColors.GrayText
        ' Passing Nothing for the label leaves column 0 empty, so the hint lines up under the text
        ' box.
        AddRow(gl, Nothing, lblSerialHint, Nothing)

        lblTSA.Text = SignConfig.T("Time stamp server URL (optional):", "Zeitstempel-Server-URL (optional):")
        AddRow(gl, lblTSA, txtTSA, Nothing)

        grpLocal.Controls.Add(gl)
        FitGroup(grpLocal, gl)
        root.Controls.Add(grpLocal)

        grpRemote.Text = SignConfig.T("CodeB remote signing service", "CodeB-Fernsignatur")
        Dim gr As TableLayoutPanel = NewGrid()

        lblURL.Text = SignConfig.T("Server URL:", "Server-URL:")
        AddRow(gr, lblURL, txtURL, Nothing)
        Dim lblURLHint As New Label
        lblURLHint.Text = SignConfig.T("URL of your production CodeB server. https://phone.codeb.io is only the CodeB test server (not for production).", "URL Ihres produktiven CodeB-Servers. https://phone.codeb.io ist nur der Testserver von CodeB (nicht für den Produktivbetrieb).")
        lblURLHint.AutoSize = True
        ' The width cap matches the 340 pixel middle column from NewGrid, so the long hint wraps
        ' inside that column instead of widening the grid.
        lblURLHint.MaximumSize = New Size(340, 0)
        lblURLHint.ForeColor = SystemColors.GrayText
        AddRow(gr, Nothing, lblURLHint, Nothing)

        lblUser.Text = SignConfig.T("User name:", "Benutzername:")
        AddRow(gr, lblUser, txtUser, Nothing)

        lblPassword.Text = SignConfig.T("Password:", "Passwort:")
        txtPassword.UseSystemPasswordChar = True
        AddRow(gr, lblPassword, txtPassword, Nothing)

        chkSavePW.Text = SignConfig.T("Save password (encrypted for this Windows user)", "Passwort speichern (verschlüsselt für diesen Windows-Benutzer)")
        chkSavePW.AutoSize = True
        AddRow(gr, Nothing, chkSavePW, Nothing)
        ' Spans the empty button column too, so wider fonts (Mono) do not clip the text.
        gr.SetColumnSpan(chkSavePW, 2)

        lblLevel.Text = SignConfig.T("Signature level:", "Signaturstufe:")
        cboLevel.DropDownStyle = ComboBoxStyle.DropDownList
        ' On load these strings are matched against the stored SignConfig level through
        ' SelectedItem, and on OK the selected string is stored back, so the entries must match
        ' the stored texts exactly.
        cboLevel.Items.AddRange(New Object() {"B-B", "B-T", "B-LT", "B-LTA"})
        btnTest.Text = SignConfig.T("Test connection", "Verbindung testen")
        btnTest.AutoSize = True
        AddRow(gr, lblLevel, cboLevel, btnTest)

        lblMinLevel.Text = SignConfig.T("Minimum level:", "Mindeststufe:")
        cboMinLevel.DropDownStyle = ComboBoxStyle.DropDownList
        cboMinLevel.Items.AddRange(New Object() {"B-B", "B-T", "B-LT", "B-LTA"})
        AddRow(gr, lblMinLevel, cboMinLevel, Nothing)

        lnkInfo.Text = SignConfig.T("How remote signing works (signing-help.example)", "So funktioniert die Fernsignatur (signing-help.example)")
        lnkInfo.AutoSize = True
        AddRow(gr, Nothing, lnkInfo, Nothing)

        grpRemote.Controls.Add(gr)
        FitGroup(grpRemote, gr)
        root.Controls.Add(grpRemote)

        grpDetails.Text = SignConfig.T("Signature details (optional)", "Angaben in der Signatur (optional)")
        Dim gd As TableLayoutPanel = NewGrid()

        lblReason.Text = SignConfig.T("Reason:", "Grund:")
        AddRow(gd, lblReason, txtReason, Nothing)

        lblLocation.Text = SignConfig.T("Location:", "Ort:")
        AddRow(gd, lblLocation, txtLocation, Nothing)

        lblContact.Text = SignConfig.T("Contact:", "Kontakt:")
        AddRow(gd, lblContact, txtContact, Nothing)

        grpDetails.Controls.Add(gd)
        FitGroup(grpDetails, gd)
        root.Controls.Add(grpDetails)

        Dim flButtons As New FlowLayoutPanel
        flButtons.FlowDirection = FlowDirection.RightToLeft
        flButtons.AutoSize = True
        flButtons.Dock = DockStyle.Fill
        btnCancel.Text = SignConfig.T("Cancel", "Abbrechen")
        btnOK.Text = "OK"
        btnCancel.AutoSize = True
        btnOK.AutoSize = True
        ' Only Cancel closes the dialog by itself. OK has no DialogResult, so the dialog stays
        ' open until btnOK_Click has validated and saved.
        btnCancel.DialogResult = DialogResult.Cancel
        flButtons.Controls.Add(btnCancel)
        flButtons.Controls.Add(btnOK)
        root.Controls.Add(flButtons)

        Controls.Add(root)
        ' Enter and Escape map to these buttons, so pressing Enter runs the same checks as
        ' clicking OK.
        AcceptButton = btnOK
        CancelButton = btnCancel

        ' load current values
        rbRemote.Checked = SignConfig.IsRemote()
        ' Both radio buttons are set explicitly, so exactly one is checked before any handler
        ' exists.
        rbLocal.Checked = Not rbRemote.Checked
        txtSerial.Text = SignConfig.CertSerial
        txtTSA.Text = SignConfig.TSAURL
        txtURL.Text = SignConfig.RemoteURL
        txtUser.Text = SignConfig.RemoteUser
        ' The stored password is preloaded so that Test connection and OK can use it without
        ' retyping.
        txtPassword.Text = SignConfig.GetPassword()
        chkSavePW.Checked = SignConfig.SavePassword
        cboLevel.SelectedItem = SignConfig.RemoteLevel
        ' Assigning a text that is not in the list leaves SelectedIndex at -1. For example, an
        ' empty or unknown stored level falls back to B-LTA here, and the minimum falls back to
        ' B-B below.
        If cboLevel.SelectedIndex < 0 Then cboLevel.SelectedItem = "B-LTA"
        cboMinLevel.SelectedItem = SignConfig.RemoteMinLevel
        If cboMinLevel.SelectedIndex < 0 Then cboMinLevel.SelectedItem = "B-B"
        txtReason.Text = SignConfig.Reason
        txtLocation.Text = SignConfig.Location
        txtContact.Text = SignConfig.Contact
        ' Called by hand because the CheckedChanged handlers are attached only afterwards, so
        ' setting Checked above raised no event.
        UpdateEnabled()

        AddHandler rbLocal.CheckedChanged, AddressOf Method_Changed
        AddHandler rbRemote.CheckedChanged, AddressOf Method_Changed
        AddHandler btnCert.Click, AddressOf btnCert_Click
        AddHandler btnTest.Click, AddressOf btnTest_Click
        AddHandler btnOK.Click, AddressOf btnOK_Click
        AddHandler lnkInfo.LinkClicked, AddressOf lnkInfo_LinkClicked

        GuiTheme.Apply(Me)
    End Sub

    ''' <summary>
    ''' Each group gets its own three-column grid: an auto-sized label column, a fixed 340 pixel
    ''' field column and an auto-sized column for an optional button.
    ''' </summary>
    Private Function NewGrid() As TableLayoutPanel
        Dim g As New TableLayoutPanel
        g.ColumnCount = 3
        g.AutoSize = True
        g.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        g.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 340))
        g.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        ' Offset from the group box's top-left corner so the grid clears the group caption; this
        ' placement takes effect only because the grid is not docked.
        g.Location = New Point(8, 20)
        Return g
    End Function

    Private Sub AddRow(ByVal g As TableLayoutPanel, ByVal lbl As Label, ByVal ctl As Control, ByVal extra As Control)
        ' A new grid starts with RowCount 0, so the first call fills row 0 and each later call
        ' appends the next row. For example, the third AddRow on gr places its controls in row 2.
        Dim r As Integer = g.RowCount
        g.RowCount = r + 1
        g.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        If lbl IsNot Nothing Then
            lbl.AutoSize = True
            lbl.Anchor = AnchorStyles.Left
            g.Controls.Add(lbl, 0, r)
        End If
        ' Anchoring left and right stretches the field to the full width of the 340 pixel column.
        ctl.Anchor = AnchorStyles.Left Or AnchorStyles.Right
        g.Controls.Add(ctl, 1, r)
        If extra IsNot Nothing Then g.Controls.Add(extra, 2, r)
    End Sub

    ''' <summary>
    ''' Each group box fills the width of root's single column, and its height follows the grid
    ''' inside it.
    ''' </summary>
    Private Sub FitGroup(ByVal grp As GroupBox, ByVal g As TableLayoutPanel)
        grp.AutoSize = True
        grp.AutoSizeMode = AutoSizeMode.GrowAndShrink
        grp.Dock = DockStyle.Fill
        grp.Padding = New Padding(8, 4, 8, 8)
        ' The grid stays undocked at its place: docked to fill, Mono grows it and the group in turn.
    End Sub

    ''' <summary>
    ''' Only the group of the selected method is enabled. grpDetails is not touched here and stays
    ''' enabled in both modes.
    ''' </summary>
    Private Sub UpdateEnabled()
        grpLocal.Enabled = rbLocal.Checked
        grpRemote.Enabled = rbRemote.Checked
    End Sub

    ''' <summary>
    ''' Attached to both radio buttons, so one switch raises it twice: once for the button being
    ''' cleared and once for the one being set. This is harmless because UpdateEnabled only reads
    ''' the current state.
    ''' </summary>
    Private Sub Method_Changed(ByVal sender As Object, ByVal e As EventArgs)
        UpdateEnabled()
    End Sub

    Private Sub lnkInfo_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs)
        SignConfig.OpenInfoPage()
    End Sub

    Private Sub btnCert_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Reads the current user's personal store and keeps only certificates that have a
            ' private key and whose NotAfter lies after the current local time.
            Dim Store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
            Store.Open(OpenFlags.ReadOnly)
            Dim Certs As New X509Certificate2Collection
            For Each c As X509Certificate2 In Store.Certificates
                If c.HasPrivateKey AndAlso c.NotAfter > Now Then Certs.Add(c)
            Next
            Store.Close()

            ' With no candidates, the picker is skipped and txtSerial is left unchanged.
            If Certs.Count = 0 Then
                MsgBox(SignConfig.T("No valid certificate with private key found in your certificate store.", "Im Zertifikatsspeicher wurde kein gültiges Zertifikat mit privatem Schlüssel gefunden."), MsgBoxStyle.Information, Text)
                Return
            End If

            ' Shows the Windows certificate picker, owned by this form's handle and limited to one
            ' choice. An empty or missing result leaves txtSerial as it was.
            Dim Selected As X509Certificate2Collection = X509Certificate2UI.SelectFromCollection(Certs, Text, SignConfig.T("Choose the signing certificate", "Signaturzertifikat auswählen"), X509SelectionFlag.SingleSelection, Handle)
            If Selected IsNot Nothing AndAlso Selected.Count > 0 Then
                ' Only the serial number is kept, and it reaches SignConfig only when OK is
                ' pressed.
                txtSerial.Text = Selected(0).SerialNumber
            End If
        Catch ex As Exception
            ' Any store or picker error is shown in a message box, and txtSerial keeps its
            ' previous value.
            MsgBox(ex.Message, MsgBoxStyle.Critical, Text)
        End Try
    End Sub

    Private Sub btnTest_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' URL and user name are trimmed for this check and for the call, but the password is used
        ' as typed, so a password made of spaces counts as given.
        If Trim(txtURL.Text) = "" OrElse Trim(txtUser.Text) = "" OrElse txtPassword.Text = "" Then
            MsgBox(SignConfig.T("Please enter server URL, user name and password.", "Bitte Server-URL, Benutzername und Passwort eingeben."), MsgBoxStyle.Information, Text)
            Return
        End If
        ' Disabled during the call to block a second click. TestRemote runs on the UI thread, so
        ' the form does not respond until it returns.
        btnTest.Enabled = False
        Dim Err As String = ""
        Dim Delivered As String = ""
        ' Tests the values currently in the form, not the saved ones. Err and Delivered start
        ' empty and are read afterwards for the failure text and the delivered level.
        Dim Ok As Boolean = SignConfig.TestRemote(Trim(txtURL.Text), Trim(txtUser.Text), txtPassword.Text, CStr(cboLevel.SelectedItem), LicenseKey, Err, Delivered)
        btnTest.Enabled = True
        If Ok Then
            Dim Msg As String = SignConfig.T("Connection OK - the service signed a test PDF.", "Verbindung OK - der Dienst hat ein Test-PDF signiert.")
            If Delivered <> "" Then
                Msg = Msg & vbCrLf & SignConfig.T("Signature level delivered: PAdES ", "Gelieferte Signaturstufe: PAdES ") & SignConfig.NormLevel(Delivered)
            End If
            ' Only a difference after NormLevel is reported. For example, requesting B-LTA and
            ' receiving B-T adds the lowering note, plus the service's reason when
            ' SignConfig.LastLevelNote is not empty.
            If Delivered <> "" AndAlso SignConfig.NormLevel(Delivered) <> SignConfig.NormLevel(CStr(cboLevel.SelectedItem)) Then
                Msg = Msg & vbCrLf & SignConfig.T("Note: the service lowered the requested level ", "Hinweis: Der Dienst hat die angeforderte Stufe ") & CStr(cboLevel.SelectedItem) & SignConfig.T(" (e.g. no time stamp server available).", " herabgesetzt (z. B. kein Zeitstempeldienst verfügbar).")
                If SignConfig.LastLevelNote <> "" Then
                    Msg = Msg & vbCrLf & SignConfig.T("Reason given by the service: ", "Begründung des Dienstes: ") & SignConfig.LastLevelNote
                End If
            End If
            ' Compares the delivered level with the minimum chosen in the form through LevelRank.
            ' This only adds a warning; the test still reports success.
            If Delivered <> "" AndAlso SignConfig.LevelRank(Delivered) < SignConfig.LevelRank(CStr(cboMinLevel.SelectedItem)) Then
                Msg = Msg & vbCrLf & SignConfig.T("Below the minimum level ", "Unter der Mindeststufe ") & CStr(cboMinLevel.SelectedItem) & SignConfig.T(" - real signatures would currently be refused.", " - echte Signaturen würden derzeit abgelehnt.")
            End If
            If SignConfig.IsTestServer(txtURL.Text) Then
                Msg = Msg & vbCrLf & vbCrLf & SignConfig.TestServerWarning()
            End If
            MsgBox(Msg, MsgBoxStyle.Information, Text)
        Else
            ' On failure only Err is shown, and Delivered is ignored.
            MsgBox(SignConfig.T("Connection test failed:", "Verbindungstest fehlgeschlagen:") & vbCrLf & Err, MsgBoxStyle.Critical, Text)
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim RemoteURL As String = Trim(txtURL.Text)
        If rbRemote.Checked AndAlso Not RemoteURL.ToLowerInvariant().StartsWith("https://") Then
            MsgBox(SignConfig.T("Please enter the server URL of your CodeB server (starting with https://).", "Bitte die Server-URL Ihres CodeB-Servers eingeben (beginnt mit https://)."), MsgBoxStyle.Exclamation, Text)
            Return
        End If

        ' minimum level must not be higher than the signature level
        If rbRemote.Checked AndAlso SignConfig.LevelRank(CStr(cboMinLevel.SelectedItem)) > SignConfig.LevelRank(CStr(cboLevel.SelectedItem)) Then
            ' For example, a minimum of B-LTA with a level of B-T lands here whenever LevelRank
            ' ranks B-LTA higher, and the dialog stays open.
            MsgBox(SignConfig.T("The minimum level cannot be higher than the signature level.", "Die Mindeststufe darf nicht höher sein als die Signaturstufe."), MsgBoxStyle.Exclamation, Text)
            Return
        End If

        ' test server: save only after confirmation
        If rbRemote.Checked AndAlso SignConfig.IsTestServer(RemoteURL) Then
            ' Any answer other than Yes aborts the save and keeps the dialog open.
            If MsgBox(SignConfig.TestServerWarning() & vbCrLf & vbCrLf & SignConfig.T("Save anyway (for tests)?", "Trotzdem speichern (für Tests)?"), MsgBoxStyle.YesNo Or MsgBoxStyle.Critical, Text) <> MsgBoxResult.Yes Then Return
        End If

        ' From here every field is written into SignConfig before Save runs. If Save fails, the
        ' new values remain in SignConfig even though the dialog stays open.
        SignConfig.Method = IIf(rbRemote.Checked, "remote", "local").ToString()
        SignConfig.CertSerial = Trim(txtSerial.Text)
        SignConfig.TSAURL = Trim(txtTSA.Text)
        SignConfig.RemoteURL = RemoteURL
        SignConfig.RemoteUser = Trim(txtUser.Text)
        SignConfig.RemoteLevel = CStr(cboLevel.SelectedItem)
        SignConfig.RemoteMinLevel = CStr(cboMinLevel.SelectedItem)
        SignConfig.Reason = Trim(txtReason.Text)
        SignConfig.Location = Trim(txtLocation.Text)
        SignConfig.Contact = Trim(txtContact.Text)
        SignConfig.SetPassword(txtPassword.Text, chkSavePW.Checked)

        Dim Err As String = ""
        ' Save reports failure by returning False and filling Err. The dialog then stays open, so
        ' the user can correct the input, retry or cancel.
        If Not SignConfig.Save(Err) Then
            MsgBox(SignConfig.T("The settings could not be saved: ", "Die Einstellungen konnten nicht gespeichert werden: ") & Err, MsgBoxStyle.Critical, Text)
            Return
        End If
        ' Setting DialogResult makes ShowDialog return OK.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Public Shared Function ShowSettings(ByVal Owner As IWin32Window, ByVal LicenseKey As String) As Boolean
        ' The initializer sets LicenseKey only after the constructor has run, which works because
        ' only btnTest_Click reads it.
        Dim Frm As New SignSettingsForm With {.LicenseKey = LicenseKey}
        Try
            ' True only when OK passed every check and the save succeeded. Cancel, Escape or
            ' closing the window return False.
            Return (Frm.ShowDialog(Owner) = DialogResult.OK)
        Finally
            ' A form shown with ShowDialog is hidden, not disposed, when it closes, so it is
            ' disposed here, even if ShowDialog throws.
            Frm.Dispose()
        End Try
    End Function

End Class
End Namespace
