Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf.ComponentDefinition


Namespace DesignerUI

Friend Class TextBoxBinder
    Inherits DesignerUI.TagBinderBase

#Region " Windows Form Designer generated code "

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    Friend Sub New(ByVal node As DesignerUI.BinderTreeNode, ByVal cbf As Designer.Cdf.ComponentDefinition)
        MyBase.New(node, cbf, "TextBox")
        'The InitializeComponent() call is required for Windows Forms designer support.
        InitializeComponent()
        ' The text box is filled only after InitializeComponent, because the control field is
        ' Nothing until that call creates it.
        txtTextBox.Text = GetPassthrough("Text")

    End Sub

    ''' <summary>
    ''' The Text value from the text box is written first, then the base class saves for the given
    ''' device size.
    ''' </summary>
    Friend Overrides Sub SaveBindings(ByVal deviceSize As Designer.Cdf.Constants.DeviceSizeEnum)
        ' Save or update the Text property

        SetPassthrough("Text", txtTextBox.Text, True)
        MyBase.SaveBindings(deviceSize)

    End Sub
End Class

End Namespace
