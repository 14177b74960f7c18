Namespace DesignerUI
Partial Class RenameDialog
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        AddHandler OkButtonControl.Click, AddressOf OkButtonControl_Click
    End Sub
    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not Components Is Nothing Then
                Components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    'Required by the Windows Form Designer
    Friend Components As System.ComponentModel.IContainer
    Friend WithEvents OldNameLabelControl As System.Windows.Forms.Label
    Friend WithEvents OldNameValueLabelControl As System.Windows.Forms.Label
    Friend WithEvents NewNameLabelControl As System.Windows.Forms.Label
    Friend WithEvents NewNameTextBoxControl As System.Windows.Forms.TextBox
    Friend WithEvents OkButtonControl As System.Windows.Forms.Button
    Friend WithEvents CancelButtonControl As System.Windows.Forms.Button
    Friend WithEvents WarningLabelControl As System.Windows.Forms.Label
#End Region

End Class
End Namespace
