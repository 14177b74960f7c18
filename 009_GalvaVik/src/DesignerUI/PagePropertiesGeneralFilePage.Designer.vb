Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.IO
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Generators


Namespace DesignerUI
Partial Class PagePropertiesGeneralFilePage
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
    Friend WithEvents pnlFileProperties As System.Windows.Forms.Panel
    Friend WithEvents lblCreatedDate As System.Windows.Forms.Label
    Friend WithEvents lblModifiedDate As System.Windows.Forms.Label
    Friend WithEvents tbxCreatedDate As System.Windows.Forms.TextBox
    Friend WithEvents tbxModifiedDate As System.Windows.Forms.TextBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents lblFile As System.Windows.Forms.Label
    Friend WithEvents tbxType As System.Windows.Forms.TextBox
    Friend WithEvents tbxFile As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlFileProperties = New System.Windows.Forms.Panel
        Me.tbxType = New System.Windows.Forms.TextBox
        Me.tbxModifiedDate = New System.Windows.Forms.TextBox
        Me.tbxCreatedDate = New System.Windows.Forms.TextBox
        Me.tbxFile = New System.Windows.Forms.TextBox
        Me.lblType = New System.Windows.Forms.Label
        Me.lblModifiedDate = New System.Windows.Forms.Label
        Me.lblCreatedDate = New System.Windows.Forms.Label
        Me.lblFile = New System.Windows.Forms.Label
        Me.pnlFileProperties.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlFileProperties
        '
        Me.pnlFileProperties.Controls.Add(Me.tbxType)
        Me.pnlFileProperties.Controls.Add(Me.tbxModifiedDate)
        Me.pnlFileProperties.Controls.Add(Me.tbxCreatedDate)
        Me.pnlFileProperties.Controls.Add(Me.tbxFile)
        Me.pnlFileProperties.Controls.Add(Me.lblType)
        Me.pnlFileProperties.Controls.Add(Me.lblModifiedDate)
        Me.pnlFileProperties.Controls.Add(Me.lblCreatedDate)
        Me.pnlFileProperties.Controls.Add(Me.lblFile)
        Me.pnlFileProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlFileProperties.Location = New System.Drawing.Point(0, 0)
        Me.pnlFileProperties.Name = "pnlFileProperties"
        Me.pnlFileProperties.Size = New System.Drawing.Size(344, 104)
        Me.pnlFileProperties.TabIndex = 0
        '
        'tbxType
        '
        Me.tbxType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxType.BackColor = System.Drawing.SystemColors.Control
        Me.tbxType.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxType.Location = New System.Drawing.Point(136, 32)
        Me.tbxType.Name = "tbxType"
        Me.tbxType.ReadOnly = True
        Me.tbxType.Size = New System.Drawing.Size(216, 13)
        Me.tbxType.TabIndex = 5
        Me.tbxType.Text = "<none>"
        '
        'tbxModifiedDate
        '
        Me.tbxModifiedDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxModifiedDate.BackColor = System.Drawing.SystemColors.Control
        Me.tbxModifiedDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxModifiedDate.Location = New System.Drawing.Point(136, 80)
        Me.tbxModifiedDate.Name = "tbxModifiedDate"
        Me.tbxModifiedDate.ReadOnly = True
        Me.tbxModifiedDate.Size = New System.Drawing.Size(216, 13)
        Me.tbxModifiedDate.TabIndex = 7
        Me.tbxModifiedDate.Text = "<none>"
        '
        'tbxCreatedDate
        '
        Me.tbxCreatedDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxCreatedDate.BackColor = System.Drawing.SystemColors.Control
        Me.tbxCreatedDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxCreatedDate.Location = New System.Drawing.Point(136, 56)
        Me.tbxCreatedDate.Name = "tbxCreatedDate"
        Me.tbxCreatedDate.ReadOnly = True
        Me.tbxCreatedDate.Size = New System.Drawing.Size(216, 13)
        Me.tbxCreatedDate.TabIndex = 6
        Me.tbxCreatedDate.Text = "<none>"
        '
        'tbxFile
        '
        Me.tbxFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxFile.BackColor = System.Drawing.SystemColors.Control
        Me.tbxFile.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxFile.Location = New System.Drawing.Point(136, 8)
        Me.tbxFile.Name = "tbxFile"
        Me.tbxFile.ReadOnly = True
        Me.tbxFile.Size = New System.Drawing.Size(216, 13)
        Me.tbxFile.TabIndex = 4
        Me.tbxFile.Text = "<none>"
        '
        'lblType
        '
        Me.lblType.AutoSize = True
        Me.lblType.Location = New System.Drawing.Point(8, 32)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(33, 16)
        Me.lblType.TabIndex = 1
        Me.lblType.Text = "Type:"
        '
        'lblModifiedDate
        '
        Me.lblModifiedDate.AutoSize = True
        Me.lblModifiedDate.Location = New System.Drawing.Point(8, 80)
        Me.lblModifiedDate.Name = "lblModifiedDate"
        Me.lblModifiedDate.Size = New System.Drawing.Size(50, 16)
        Me.lblModifiedDate.TabIndex = 3
        Me.lblModifiedDate.Text = "Modified:"
        '
        'lblCreatedDate
        '
        Me.lblCreatedDate.AutoSize = True
        Me.lblCreatedDate.Location = New System.Drawing.Point(8, 56)
        Me.lblCreatedDate.Name = "lblCreatedDate"
        Me.lblCreatedDate.Size = New System.Drawing.Size(48, 16)
        Me.lblCreatedDate.TabIndex = 2
        Me.lblCreatedDate.Text = "Created:"
        '
        'lblFile
        '
        Me.lblFile.AutoSize = True
        Me.lblFile.Location = New System.Drawing.Point(8, 8)
        Me.lblFile.Name = "lblFile"
        Me.lblFile.Size = New System.Drawing.Size(26, 16)
        Me.lblFile.TabIndex = 0
        Me.lblFile.Text = "File:"
        '
        'PagePropertiesGeneralFilePage
        '
        Me.AutoScroll = True
        Me.Controls.Add(Me.pnlFileProperties)
        Me.Name = "PagePropertiesGeneralFilePage"
        Me.Size = New System.Drawing.Size(344, 104)
        Me.pnlFileProperties.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
