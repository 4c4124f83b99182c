Namespace VelbeRix
Partial Class SignSettingsForm

    Private rbLocal As New RadioButton
    Private rbRemote As New RadioButton
    Private grpLocal As New GroupBox
    Private grpRemote As New GroupBox
    Private grpDetails As New GroupBox

    Private txtSerial As New TextBox
    Private btnCert As New Button
    Private lblSerial As New Label
    Private lblSerialHint As New Label
    Private txtTSA As New TextBox
    Private lblTSA As New Label

    Private txtURL As New TextBox
    Private lblURL As New Label
    Private txtUser As New TextBox
    Private lblUser As New Label
    Private txtPassword As New TextBox
    Private lblPassword As New Label
    Private chkSavePW As New CheckBox
    Private cboLevel As New ComboBox
    Private lblLevel As New Label
    Private cboMinLevel As New ComboBox
    Private lblMinLevel As New Label
    Private btnTest As New Button
    Private lnkInfo As New LinkLabel

    Private txtReason As New TextBox
    Private lblReason As New Label
    Private txtLocation As New TextBox
    Private lblLocation As New Label
    Private txtContact As New TextBox
    Private lblContact As New Label

    Private btnOK As New Button
    Private btnCancel As New Button

End Class
End Namespace
