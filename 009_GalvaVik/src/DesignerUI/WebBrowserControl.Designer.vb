Namespace DesignerUI

Partial Friend Class WebBrowserControl
    Inherits System.Windows.Forms.UserControl

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        Cleanup()
        Me.Editor = Nothing
        _webBrowser = Nothing
        MyBase.Dispose(disposing)
    End Sub

#Region "Windows Form Designer generated code"

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlContents As System.Windows.Forms.Panel
    Friend WithEvents pnlHeader As System.Windows.Forms.Panel
    Friend WithEvents tbxFocus As System.Windows.Forms.TextBox

    'NOTE: This method is required by the Windows Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlContents = New System.Windows.Forms.Panel()
        Me.tbxFocus = New System.Windows.Forms.TextBox()
        Me.pnlHeader = New System.Windows.Forms.Panel()
        Me.pnlContents.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlContents
        '
        Me.pnlContents.Controls.Add(Me.tbxFocus)
        Me.pnlContents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlContents.Location = New System.Drawing.Point(0, 28)
        Me.pnlContents.Name = "pnlContents"
        Me.pnlContents.Size = New System.Drawing.Size(150, 122)
        Me.pnlContents.TabIndex = 0
        '
        'tbxFocus
        '
        Me.tbxFocus.Location = New System.Drawing.Point(-100, 32)
        Me.tbxFocus.Name = "tbxFocus"
        Me.tbxFocus.TabIndex = 1
        Me.tbxFocus.Text = "TextBox1"
        '
        'pnlHeader
        '
        Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
        Me.pnlHeader.Name = "pnlHeader"
        Me.pnlHeader.Size = New System.Drawing.Size(150, 28)
        Me.pnlHeader.TabIndex = 0
        '
        'WebBrowserControl
        '
        Me.Controls.Add(Me.pnlContents)
        Me.Controls.Add(Me.pnlHeader)
        Me.Name = "WebBrowserControl"
        Me.pnlContents.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class

End Namespace
