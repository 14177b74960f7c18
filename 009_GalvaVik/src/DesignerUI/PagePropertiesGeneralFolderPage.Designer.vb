Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.IO
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Generators


Namespace DesignerUI
Partial Class PagePropertiesGeneralFolderPage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents pnlFolderProperties As System.Windows.Forms.Panel
    Friend WithEvents lblDirectory As System.Windows.Forms.Label
    Friend WithEvents lblCreatedDate As System.Windows.Forms.Label
    Friend WithEvents lblModifiedDate As System.Windows.Forms.Label
    Friend WithEvents tbxDirectory As System.Windows.Forms.TextBox
    Friend WithEvents tbxCreatedDate As System.Windows.Forms.TextBox
    Friend WithEvents tbxModifiedDate As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlFolderProperties = New System.Windows.Forms.Panel
        Me.tbxModifiedDate = New System.Windows.Forms.TextBox
        Me.tbxCreatedDate = New System.Windows.Forms.TextBox
        Me.tbxDirectory = New System.Windows.Forms.TextBox
        Me.lblModifiedDate = New System.Windows.Forms.Label
        Me.lblCreatedDate = New System.Windows.Forms.Label
        Me.lblDirectory = New System.Windows.Forms.Label
        Me.pnlFolderProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFolderProperties
        '
        Me.pnlFolderProperties.Controls.Add(Me.tbxModifiedDate)
        Me.pnlFolderProperties.Controls.Add(Me.tbxCreatedDate)
        Me.pnlFolderProperties.Controls.Add(Me.tbxDirectory)
        Me.pnlFolderProperties.Controls.Add(Me.lblModifiedDate)
        Me.pnlFolderProperties.Controls.Add(Me.lblCreatedDate)
        Me.pnlFolderProperties.Controls.Add(Me.lblDirectory)
        Me.pnlFolderProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFolderProperties.Location = New System.Drawing.Point(0, 0)
        Me.pnlFolderProperties.Name = "pnlFolderProperties"
        Me.pnlFolderProperties.Size = New System.Drawing.Size(456, 80)
        Me.pnlFolderProperties.TabIndex = 0
        '
        'tbxModifiedDate
        '
        Me.tbxModifiedDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxModifiedDate.BackColor = System.Drawing.SystemColors.Control
        Me.tbxModifiedDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxModifiedDate.Location = New System.Drawing.Point(136, 56)
        Me.tbxModifiedDate.Name = "tbxModifiedDate"
        Me.tbxModifiedDate.ReadOnly = True
        Me.tbxModifiedDate.Size = New System.Drawing.Size(320, 13)
        Me.tbxModifiedDate.TabIndex = 6
        Me.tbxModifiedDate.Text = ""
        '
        'tbxCreatedDate
        '
        Me.tbxCreatedDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxCreatedDate.BackColor = System.Drawing.SystemColors.Control
        Me.tbxCreatedDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxCreatedDate.Location = New System.Drawing.Point(136, 32)
        Me.tbxCreatedDate.Name = "tbxCreatedDate"
        Me.tbxCreatedDate.ReadOnly = True
        Me.tbxCreatedDate.Size = New System.Drawing.Size(320, 13)
        Me.tbxCreatedDate.TabIndex = 5
        Me.tbxCreatedDate.Text = ""
        '
        'tbxDirectory
        '
        Me.tbxDirectory.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxDirectory.BackColor = System.Drawing.SystemColors.Control
        Me.tbxDirectory.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxDirectory.Location = New System.Drawing.Point(136, 8)
        Me.tbxDirectory.Name = "tbxDirectory"
        Me.tbxDirectory.ReadOnly = True
        Me.tbxDirectory.Size = New System.Drawing.Size(320, 13)
        Me.tbxDirectory.TabIndex = 4
        Me.tbxDirectory.Text = ""
        '
        'lblModifiedDate
        '
        Me.lblModifiedDate.AutoSize = True
        Me.lblModifiedDate.Location = New System.Drawing.Point(8, 56)
        Me.lblModifiedDate.Name = "lblModifiedDate"
        Me.lblModifiedDate.Size = New System.Drawing.Size(50, 16)
        Me.lblModifiedDate.TabIndex = 2
        Me.lblModifiedDate.Text = "Modified:"
        '
        'lblCreatedDate
        '
        Me.lblCreatedDate.AutoSize = True
        Me.lblCreatedDate.Location = New System.Drawing.Point(8, 32)
        Me.lblCreatedDate.Name = "lblCreatedDate"
        Me.lblCreatedDate.Size = New System.Drawing.Size(48, 16)
        Me.lblCreatedDate.TabIndex = 1
        Me.lblCreatedDate.Text = "Created:"
        '
        'lblDirectory
        '
        Me.lblDirectory.AutoSize = True
        Me.lblDirectory.Location = New System.Drawing.Point(8, 8)
        Me.lblDirectory.Name = "lblDirectory"
        Me.lblDirectory.Size = New System.Drawing.Size(53, 16)
        Me.lblDirectory.TabIndex = 0
        Me.lblDirectory.Text = "Directory:"
        '
        'PagePropertiesGeneralFolderPage
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.pnlFolderProperties)
        Me.Name = "PagePropertiesGeneralFolderPage"
        Me.Size = New System.Drawing.Size(456, 80)
        Me.pnlFolderProperties.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
