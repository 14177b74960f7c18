' Declares the chart properties dialog's state, with Option Strict Off permitting late-bound calls
' and implicit narrowing conversions.
Option Explicit On
Option Strict Off

Namespace DesignerUI

    Partial Friend Class ChartPropertiesDialog

        Friend ShowButtons As Boolean
        Friend Shared _settings As WizardSettings
        Friend _chartDefinition As LayoutDesignerControl.ChartDefinition
        Friend _chartTitle As String
        Friend _designerControl As LayoutDesignerControl
        Friend _isClosing As Boolean
        Friend Shared Instance As ChartPropertiesDialog
        ''' <summary>
        ''' Standard Win32 system-command message and close command values, 0x0112 and 0xF060.
        ''' </summary>
        Friend Const WM_SYSCOMMAND As Integer = 274
        Friend Const SC_CLOSE As Integer = 61536

    End Class

End Namespace
