Option Explicit On
Option Strict On

Namespace DesignerUI
Partial Class SearchFilterStyleBinder
    Inherits TagBinderBase

#Region " Windows Form Designer generated code "

    Friend Sub New()
        MyBase.New()

        'This call is required by the Win Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Friend Sub New(ByVal node As BinderTreeNode, _
                   ByVal cbf As Designer.Cdf.ComponentDefinition)
        MyBase.New(node, cbf, node.TagType)

        'This call is required by the Win Form Designer.
        InitializeComponent()
        txtTextBoxColumns.Text = GetPassthrough("Columns")

        ' Fallback key example: compositor "Search1" reads "Search1TextBox:Columns".
        If txtTextBoxColumns.Text = "" Then
            txtTextBoxColumns.Text = GetPassthrough(CurrentCompositorName & "TextBox:Columns")
        End If

    End Sub

    Friend Overrides Sub SaveBindings(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
        ' The value is saved only under Columns, never under the fallback key.
        SetPassthrough("Columns", txtTextBoxColumns.Text, True)

        MyBase.SaveBindings(deviceSize)
    End Sub

End Class
End Namespace
