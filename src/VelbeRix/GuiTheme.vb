' ======================================================================
'  GuiTheme - gives a form and all its controls the common look.
' ======================================================================

Option Explicit On

Namespace VelbeRix
Public Module GuiTheme

    Public Sub Apply(ByVal frm As Form)
        Throw New NotImplementedException()
    End Sub

End Module
End Namespace
