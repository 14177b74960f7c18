Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.ComponentDefinition

Namespace DesignerUI
Friend Class HyperLinkBinder
    Inherits DesignerUI.TagBinderBase

#Region " Windows Form Designer generated code "

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region


#Region "Public Methods"

    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As Designer.Cdf.ComponentDefinition)
        MyBase.New(node, cbf, "HyperLink")
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        txtText.Text = GetPassthrough("Text")
        ' These boxes are loaded after InitializeComponent, since their fields are Nothing until
        ' it runs.
        txtRedirectURL.Text = GetPassthrough("NavigateURL")
        txtTargetWindow.Text = GetPassthrough("Target")


    End Sub

    ''' <summary>
    ''' The names Text, NavigateURL and Target must match the ones the constructor reads back.
    ''' </summary>
    Friend Overrides Sub SaveBindings(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
        SetPassthrough("Text", txtText.Text, True)
        SetPassthrough("NavigateURL", txtRedirectURL.Text, True)
        SetPassthrough("Target", txtTargetWindow.Text, True)

        MyBase.SaveBindings(deviceSize)
    End Sub
#End Region

End Class
End Namespace
