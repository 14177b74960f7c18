Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.ComponentDefinition

Namespace DesignerUI
Friend Class ButtonBinder
    Inherits DesignerUI.TagBinderBase

    Friend Sub New()
        MyBase.New()
        'The InitializeComponent() call is required for Windows Forms designer support.
        InitializeComponent()
    End Sub

    Friend Sub New(ByVal node As DesignerUI.BinderTreeNode, ByVal cbf As Designer.Cdf.ComponentDefinition)
        ' The tag type is read from node, so node must not be Nothing.
        MyBase.New(node, cbf, node.TagType)
        'The InitializeComponent() call is required for Windows Forms designer support.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The embedded button panel saves its values before the base class saves for the device size.
    ''' </summary>
    Friend Overrides Sub SaveBindings(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)

        ButtonPropertiesPanel1.SaveBindings()
        MyBase.SaveBindings(deviceSize)

    End Sub
End Class
End Namespace
