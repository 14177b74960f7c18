Imports GalvaVik.Designer
Imports GalvaVik.BluePrint
Imports System.ComponentModel
Imports GalvaVik.CommonSupport
Imports GalvaVik.Designer.Cank.Hub
Namespace DesignerUI
Partial Friend Class RedirectURLBinder
    Inherits TagBinderBase

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition)
        ' node must not be Nothing, because its TagType is read before the base constructor runs.
        MyBase.New(node, cbf, node.TagType)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Friend Overrides Sub SaveBindings(ByVal deviceSize As GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum)


        ' The panel saves its own settings first, then the base saves the node's bindings for this
        ' device size.
        Me.ButtonPropertiesPanel1.SaveBindings()


        MyBase.SaveBindings(deviceSize)
    End Sub
End Class
End Namespace
