' ======================================================================
'  RemoteSigner - seals a PDF over the CodeB remote signing service.
' ======================================================================

Option Explicit On

Namespace AlviNia
Public Class RemoteSigner

    Public LicenseKey As String = ""
    Public ServerURL As String = ""
    Public UserName As String = ""
    Public Password As String = ""
    Public Level As String = "B-LTA"
    Public MinLevel As String = "B-B"
    Public Reason As String = ""
    Public Location As String = ""
    Public ContactInfo As String = ""
    Public TimeoutSeconds As Integer = 120

    '--- the outcome of the last seal ---
    Public EffectiveLevel As String = ""
    Public LevelNote As String = ""
    Public LastError As String = ""

    Public Function SealBytes(ByVal PDF As Byte()) As Byte()
        Throw New NotImplementedException()
    End Function

    Public Function SealFile(ByVal InputPDF As String, ByVal OutputPDF As String) As Boolean
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
