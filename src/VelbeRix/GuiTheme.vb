' ======================================================================
'  GuiTheme - gives a form and all its controls the common look.
' ======================================================================

Option Explicit On

Namespace VelbeRix
Public Module GuiTheme

    Public Sub Apply(ByVal frm As Form)
        frm.BackColor = SystemColors.Control
        ApplyTo(frm)
    End Sub

    ' --- every child control at any depth: buttons, check boxes and radio buttons in the
    '     system's own style ---
    Private Sub ApplyTo(ByVal parent As Control)
        For Each c As Control In parent.Controls
            If TypeOf c Is ButtonBase Then DirectCast(c, ButtonBase).FlatStyle = FlatStyle.System
            ApplyTo(c)
        Next
    End Sub

End Module
End Namespace
