Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AboutDialog
    Inherits System.Windows.Forms.Form
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not Components Is Nothing Then
                    Components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    'Required by the Windows Form Designer
    Friend Components As System.ComponentModel.IContainer
    Friend WithEvents CloseButtonControl As System.Windows.Forms.Button
    Friend WithEvents LinkTextBoxControl As GalvaVik.CSharpUtilities.CustomControls.RichTextBoxEx
    Friend WithEvents LogoPictureControl As System.Windows.Forms.PictureBox
    Friend WithEvents IconPictureControl As System.Windows.Forms.PictureBox
    Friend WithEvents BannerPictureControl As System.Windows.Forms.PictureBox
    Friend WithEvents TitleLabelControl As System.Windows.Forms.Label
    Friend WithEvents SubtitleLabelControl As System.Windows.Forms.Label
    Friend WithEvents VersionLabelControl As System.Windows.Forms.Label
    Friend WithEvents FooterLabelControl As System.Windows.Forms.Label
#End Region

End Class
End Namespace
