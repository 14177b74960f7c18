Namespace DesignerUI
Partial Class NotBindable
    Inherits System.Windows.Forms.Control

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub


    Friend Sub New(ByVal node As BinderTreeNode)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Replaces the default message; needs a non-null node and a selected wizard tab.
        Me.lblNotBindableText.Text = "There are no " & BindingWizard.Instance.tabctrlBinderMain.SelectedTab.Title & " properties for " & node.Text & "."
    End Sub

End Class
End Namespace
