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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.CloseButtonControl = New System.Windows.Forms.Button
        Me.LinkTextBoxControl = New GalvaVik.CSharpUtilities.CustomControls.RichTextBoxEx
        Me.LogoPictureControl = New System.Windows.Forms.PictureBox
        Me.IconPictureControl = New System.Windows.Forms.PictureBox
        Me.BannerPictureControl = New System.Windows.Forms.PictureBox
        Me.TitleLabelControl = New System.Windows.Forms.Label
        Me.SubtitleLabelControl = New System.Windows.Forms.Label
        Me.VersionLabelControl = New System.Windows.Forms.Label
        Me.FooterLabelControl = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'BannerPictureControl
        '
        Me.BannerPictureControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.BannerPictureControl.Name = "BannerPictureControl"
        Me.BannerPictureControl.Size = New System.Drawing.Size(480, 60)
        Me.BannerPictureControl.BackColor = System.Drawing.SystemColors.Window
        '
        'IconPictureControl
        '
        Me.IconPictureControl.Location = New System.Drawing.Point(12, 72)
        Me.IconPictureControl.Name = "IconPictureControl"
        Me.IconPictureControl.Size = New System.Drawing.Size(48, 48)
        '
        'TitleLabelControl
        '
        Me.TitleLabelControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.TitleLabelControl.Location = New System.Drawing.Point(72, 72)
        Me.TitleLabelControl.Name = "TitleLabelControl"
        Me.TitleLabelControl.Size = New System.Drawing.Size(396, 24)
        Me.TitleLabelControl.Text = "GalvaVik Designer"
        '
        'SubtitleLabelControl
        '
        Me.SubtitleLabelControl.Location = New System.Drawing.Point(72, 98)
        Me.SubtitleLabelControl.Name = "SubtitleLabelControl"
        Me.SubtitleLabelControl.Size = New System.Drawing.Size(396, 18)
        Me.SubtitleLabelControl.Text = "Builds ASP.NET applications from a database schema."
        '
        'VersionLabelControl
        '
        Me.VersionLabelControl.Location = New System.Drawing.Point(72, 118)
        Me.VersionLabelControl.Name = "VersionLabelControl"
        Me.VersionLabelControl.Size = New System.Drawing.Size(396, 18)
        Me.VersionLabelControl.Text = "Version " & My.Application.Info.Version.ToString()
        '
        'LinkTextBoxControl
        '
        Me.LinkTextBoxControl.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LinkTextBoxControl.Location = New System.Drawing.Point(72, 142)
        Me.LinkTextBoxControl.Name = "LinkTextBoxControl"
        Me.LinkTextBoxControl.ReadOnly = True
        Me.LinkTextBoxControl.Size = New System.Drawing.Size(396, 60)
        Me.LinkTextBoxControl.Text = "See the product features chart to compare the editions." & Microsoft.VisualBasic.vbNewLine & "Purchase"
        '
        'LogoPictureControl
        '
        Me.LogoPictureControl.Location = New System.Drawing.Point(12, 212)
        Me.LogoPictureControl.Name = "LogoPictureControl"
        Me.LogoPictureControl.Size = New System.Drawing.Size(120, 40)
        '
        'FooterLabelControl
        '
        Me.FooterLabelControl.Location = New System.Drawing.Point(140, 212)
        Me.FooterLabelControl.Name = "FooterLabelControl"
        Me.FooterLabelControl.Size = New System.Drawing.Size(240, 40)
        Me.FooterLabelControl.Text = My.Application.Info.Copyright
        '
        'CloseButtonControl
        '
        Me.CloseButtonControl.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.CloseButtonControl.Location = New System.Drawing.Point(393, 222)
        Me.CloseButtonControl.Name = "CloseButtonControl"
        Me.CloseButtonControl.Size = New System.Drawing.Size(75, 23)
        Me.CloseButtonControl.Text = "Close"
        '
        'AboutDialog
        '
        Me.AcceptButton = Me.CloseButtonControl
        Me.CancelButton = Me.CloseButtonControl
        Me.ClientSize = New System.Drawing.Size(480, 260)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.BannerPictureControl, Me.IconPictureControl, Me.TitleLabelControl, _
            Me.SubtitleLabelControl, Me.VersionLabelControl, Me.LinkTextBoxControl, Me.LogoPictureControl, Me.FooterLabelControl, Me.CloseButtonControl})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AboutDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About GalvaVik Designer"
        Me.ResumeLayout(False)
    End Sub
#End Region

End Class
End Namespace
