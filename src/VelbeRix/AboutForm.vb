Imports System.Drawing.Drawing2D
Imports System.Reflection

Namespace VelbeRix
Public Class AboutForm
    Inherits Form

    Private Const WebsiteUrl As String = "https://www.vendor.example"
    Private Const SupportMail As String = "info@vendor.example"

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses at the end of the class attach the click
    ''' handlers to these controls.
    ''' </summary>
    Private WithEvents WebLink As LinkLabel
    Private WithEvents MailLink As LinkLabel
    Private WithEvents OkButton As Button

    Public Sub New(AppIcon As Icon)
        ' Chains to the full constructor with a fixed product name and two description lines, so
        ' callers only supply the icon.
        Me.New(AppIcon, "Selravio PDF Viewer",
            SignConfig.T("View, edit and sign PDF documents and", "PDF-Dokumente und ZUGFeRD- / Factur-X-"),
            SignConfig.T("ZUGFeRD / Factur-X e-invoices.", "E-Rechnungen anzeigen, bearbeiten und signieren."))
    End Sub

    Public Sub New(AppIcon As Icon, ProductName As String, DescriptionLine1 As String, DescriptionLine2 As String)
        Dim asm As Assembly = Assembly.GetEntryAssembly()
        ' GetEntryAssembly can return Nothing when there is no managed entry point, so the
        ' executing assembly is used as a fallback for reading attributes.
        If asm Is Nothing Then asm = Assembly.GetExecutingAssembly()
        Dim copyright As String = AttributeText(asm, GetType(AssemblyCopyrightAttribute))
        Dim company As String = AttributeText(asm, GetType(AssemblyCompanyAttribute))
        ' AttributeText returns an empty string for a missing attribute, which is what triggers
        ' this fallback.
        If company = "" Then company = "Selravio Limited"

        Text = SignConfig.T("About ", "Über ") & ProductName
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Font = SystemFonts.MessageBoxFont
        AutoScaleMode = AutoScaleMode.Font
        ' With AutoSize and GrowAndShrink, the dialog sizes itself to the grid's content, and
        ' FixedDialog keeps the user from resizing it.
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        Padding = New Padding(16, 16, 16, 14)
        If AppIcon IsNot Nothing Then Icon = AppIcon

        'Two-column layout: large icon on the left, everything else on the right.
        Dim grid As New TableLayoutPanel()
        grid.AutoSize = True
        grid.ColumnCount = 2
        ' Row 0 holds the logo and the text column; row 1 holds only the OK button, in column 1,
        ' so it lines up under the text.
        grid.RowCount = 2
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        grid.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))

        Dim logo As New PictureBox()
        logo.Size = New Size(56, 56)
        logo.SizeMode = PictureBoxSizeMode.Zoom
        logo.Margin = New Padding(0, 0, 18, 0)
        ' LogoImage can return Nothing, which simply leaves the picture box empty.
        logo.Image = LogoImage(AppIcon, 48)
        grid.Controls.Add(logo, 0, 0)

        Dim col As New FlowLayoutPanel()
        col.FlowDirection = FlowDirection.TopDown
        col.WrapContents = False
        col.AutoSize = True
        col.Margin = New Padding(0)

        Dim headline As New Label()
        headline.Text = ProductName
        headline.Font = New Font(Font.FontFamily, Font.Size + 4, FontStyle.Bold)
        headline.AutoSize = True
        headline.Margin = New Padding(0, 0, 0, 10)
        col.Controls.Add(headline)

        'About block under the heading: version/copyright plus a short
        'description of what the program does.
        Dim about As New Label()
        about.AutoSize = True
        about.Margin = New Padding(0, 0, 0, 22)
        about.Text = ProductName & vbCrLf &
             If(copyright <> "", copyright & " ", "") & company & vbCrLf & vbCrLf &
             DescriptionLine1 & vbCrLf & DescriptionLine2 & vbCrLf & vbCrLf &
             SignConfig.T("Questions, licensing and support", "Fragen, Lizenzen und Support") & vbCrLf &
             "(" & SignConfig.T("contact ", "Kontakt: ") & SupportMail & ")."
        col.Controls.Add(about)

        Dim contactHeading As New Label()
        contactHeading.Text = SignConfig.T("Contact", "Kontakt")
        contactHeading.Font = New Font(Font, FontStyle.Bold)
        contactHeading.AutoSize = True
        contactHeading.Margin = New Padding(0, 0, 0, 6)
        col.Controls.Add(contactHeading)

        Dim contacts As New TableLayoutPanel()
        contacts.AutoSize = True
        contacts.ColumnCount = 2
        contacts.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        contacts.ColumnStyles.Add(New ColumnStyle(SizeType.AutoSize))
        contacts.Margin = New Padding(0, 0, 0, 14)

        ' No Links range is set on this label, so its whole text acts as the clickable area.
        MailLink = New LinkLabel()
        MailLink.Text = SupportMail
        AddRow(contacts, SignConfig.T("Email", "E-Mail"), MailLink)
        AddRow(contacts, SignConfig.T("Phone (DE 1)", "Telefon (DE 1)"), PlainLabel("+49 000 0000 0001"))
        AddRow(contacts, SignConfig.T("Phone (DE 2)", "Telefon (DE 2)"), PlainLabel("+49 000 0000 0002"))
        AddRow(contacts, SignConfig.T("Hours", "Erreichbarkeit"), PlainLabel(SignConfig.T("CET business hours, Mon – Fri", "Mo – Fr zu den üblichen Geschäftszeiten (MEZ)")))
        AddRow(contacts, SignConfig.T("Languages", "Sprachen"), PlainLabel(SignConfig.T("English, German", "Deutsch, Englisch")))
        col.Controls.Add(contacts)

        Dim moreText As String = SignConfig.T("More on ", "Mehr auf ")
        WebLink = New LinkLabel()
        WebLink.Text = moreText & WebsiteUrl
        WebLink.AutoSize = True
        WebLink.Links.Clear()
        ' Only the address part is clickable. The link starts after the prefix text, for example
        ' at offset 8 for the 8-character "More on " or offset 9 for "Mehr auf ", and spans the
        ' address's length. The address is stored as LinkData for the click handler.
        WebLink.Links.Add(moreText.Length, WebsiteUrl.Length, WebsiteUrl)
        WebLink.Margin = New Padding(0, 0, 0, 16)
        col.Controls.Add(WebLink)

        grid.Controls.Add(col, 1, 0)

        OkButton = New Button()
        OkButton.Text = "OK"
        OkButton.DialogResult = DialogResult.OK
        OkButton.Size = New Size(88, 28)
        OkButton.Anchor = AnchorStyles.Right
        grid.Controls.Add(OkButton, 1, 1)

        Me.Controls.Add(grid)
        AcceptButton = OkButton
        ' Enter and Esc both trigger the same OK button, so either key closes the dialog.
        CancelButton = OkButton
    End Sub

    Private Function PlainLabel(s As String) As Label
        Return New Label() With {.Text = s, .AutoSize = True}
    End Function

    Private Sub AddRow(grid As TableLayoutPanel, caption As String, value As Control)
        ' The new row's index is the current RowCount. The contacts table starts at 0 rows, so the
        ' five AddRow calls fill rows 0 through 4.
        Dim r As Integer = grid.RowCount
        grid.RowCount = r + 1
        grid.RowStyles.Add(New RowStyle(SizeType.AutoSize))
        Dim l As New Label()
        l.Text = caption
        l.AutoSize = True
        l.ForeColor = SystemColors.GrayText
        l.Margin = New Padding(0, 2, 12, 2)
        value.AutoSize = True
        value.Margin = New Padding(0, 2, 0, 2)
        grid.Controls.Add(l, 0, r)
        grid.Controls.Add(value, 1, r)
    End Sub

    Private Shared Function LogoImage(ic As Icon, size As Integer) As Image
        Try
            If ic Is Nothing Then Return Nothing
            ' Asking the Icon constructor for 256×256 selects the icon's closest-sized image, so
            ' the downscale below starts from the most detailed image available.
            Using big As New Icon(ic, 256, 256)
                Using bmp As Bitmap = big.ToBitmap()
                    ' dst is not disposed here because it is returned and becomes the picture
                    ' box's image.
                    Dim dst As New Bitmap(size, size)
                    Using g As Graphics = Graphics.FromImage(dst)
                        g.InterpolationMode = InterpolationMode.HighQualityBicubic
                        g.SmoothingMode = SmoothingMode.HighQuality
                        g.PixelOffsetMode = PixelOffsetMode.HighQuality
                        g.DrawImage(bmp, New Rectangle(0, 0, size, size))
                    End Using
                    Return dst
                End Using
            End Using
        Catch ex As Exception
            Try
                ' If the high-quality scaling throws, the icon's own default bitmap is used
                ' instead. If that also fails, no image is shown.
                Return ic.ToBitmap()
            Catch ex2 As Exception
                Return Nothing
            End Try
        End Try
    End Function

    Private Shared Function AttributeText(asm As Assembly, t As Type) As String
        Try
            Dim a As Attribute = Attribute.GetCustomAttribute(asm, t)
            If a Is Nothing Then Return ""
            If TypeOf a Is AssemblyCopyrightAttribute Then Return Trim(DirectCast(a, AssemblyCopyrightAttribute).Copyright)
            If TypeOf a Is AssemblyCompanyAttribute Then Return Trim(DirectCast(a, AssemblyCompanyAttribute).Company)
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Private Sub OpenLink(target As String, link As LinkLabel)
        Try
            Process.Start(target)
            ' The link is marked visited only when the launch succeeded. A failure skips this and
            ' shows the target together with the error message instead.
            link.LinkVisited = True
        Catch ex As Exception
            MsgBox(target & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub

    Private Sub WebLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles WebLink.LinkClicked
        ' LinkData carries the address stored when the link range was set up in the constructor.
        OpenLink(CStr(e.Link.LinkData), WebLink)
    End Sub

    Private Sub MailLink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles MailLink.LinkClicked
        ' The mailto: prefix makes the shell open the default mail program with the support
        ' address.
        OpenLink("mailto:" & SupportMail, MailLink)
    End Sub
End Class
End Namespace
