Namespace DesignerUI
Partial Friend Class HyperLinkBinder
    Inherits DesignerUI.TagBinderBase

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblTargetWindow As System.Windows.Forms.Label
    Friend WithEvents lblRedirectURL As System.Windows.Forms.Label
    Friend WithEvents lblText As System.Windows.Forms.Label
    Friend WithEvents txtTargetWindow As System.Windows.Forms.TextBox
    Friend WithEvents txtRedirectURL As System.Windows.Forms.TextBox
    Friend WithEvents txtText As System.Windows.Forms.TextBox
    Friend WithEvents gbxUI As ClippedGroupBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTargetWindow = New System.Windows.Forms.Label()
        Me.lblRedirectURL = New System.Windows.Forms.Label()
        Me.lblText = New System.Windows.Forms.Label()
        Me.txtTargetWindow = New System.Windows.Forms.TextBox()
        Me.txtRedirectURL = New System.Windows.Forms.TextBox()
        Me.txtText = New System.Windows.Forms.TextBox()
        Me.gbxUI = New ClippedGroupBox()
        Me.SuspendLayout()
        '
        'lblTargetWindow
        '
        Me.lblTargetWindow.AutoSize = True
        Me.lblTargetWindow.Location = New System.Drawing.Point(8, 76)
        Me.lblTargetWindow.Name = "lblTargetWindow"
        Me.lblTargetWindow.Size = New System.Drawing.Size(83, 16)
        Me.lblTargetWindow.TabIndex = 17
        Me.lblTargetWindow.Text = "T&arget Window:"
        '
        'lblRedirectURL
        '
        Me.lblRedirectURL.AutoSize = True
        Me.lblRedirectURL.Location = New System.Drawing.Point(8, 53)
        Me.lblRedirectURL.Name = "lblRedirectURL"
        Me.lblRedirectURL.Size = New System.Drawing.Size(75, 16)
        Me.lblRedirectURL.TabIndex = 16
        Me.lblRedirectURL.Text = "&Redirect URL:"
        '
        'lblText
        '
        Me.lblText.AutoSize = True
        Me.lblText.Location = New System.Drawing.Point(8, 30)
        Me.lblText.Name = "lblText"
        Me.lblText.Size = New System.Drawing.Size(29, 16)
        Me.lblText.TabIndex = 15
        Me.lblText.Text = "&Text:"
        '
        'txtTargetWindow
        '
        Me.txtTargetWindow.Location = New System.Drawing.Point(128, 71)
        Me.txtTargetWindow.Name = "txtTargetWindow"
        Me.txtTargetWindow.Size = New System.Drawing.Size(312, 20)
        Me.txtTargetWindow.TabIndex = 14
        Me.txtTargetWindow.Text = ""
        '
        'txtRedirectURL
        '
        Me.txtRedirectURL.Location = New System.Drawing.Point(128, 47)
        Me.txtRedirectURL.Name = "txtRedirectURL"
        Me.txtRedirectURL.Size = New System.Drawing.Size(312, 20)
        Me.txtRedirectURL.TabIndex = 13
        Me.txtRedirectURL.Text = ""
        '
        'txtText
        '
        Me.txtText.Location = New System.Drawing.Point(128, 23)
        Me.txtText.Name = "txtText"
        Me.txtText.Size = New System.Drawing.Size(312, 20)
        Me.txtText.TabIndex = 12
        Me.txtText.Text = ""
        '
        'gbxUI
        '
        Me.gbxUI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxUI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxUI.LineText = "Display Properties"
        Me.gbxUI.Location = New System.Drawing.Point(0, 7)
        Me.gbxUI.Name = "gbxUI"
        Me.gbxUI.Size = New System.Drawing.Size(449, 14)
        Me.gbxUI.TabIndex = 18
        '
        'HyperLinkBinder
        '
        Me.Controls.Add(Me.gbxUI)
        Me.Controls.Add(Me.lblTargetWindow)
        Me.Controls.Add(Me.lblRedirectURL)
        Me.Controls.Add(Me.lblText)
        Me.Controls.Add(Me.txtTargetWindow)
        Me.Controls.Add(Me.txtRedirectURL)
        Me.Controls.Add(Me.txtText)
        Me.Name = "HyperLinkBinder"
        Me.Size = New System.Drawing.Size(449, 105)
        Me.ResumeLayout(False)

    End Sub


End Class
End Namespace
