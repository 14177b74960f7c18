Option Strict Off
Option Explicit On
Namespace DesignerUI
Partial Class PagePropertiesGeneralLayoutFileComponentBindingFilePage
#Region "Windows Form Designer generated code "
	Friend WithEvents pnlComponenBindingFileArea As System.Windows.Forms.Panel
	Friend WithEvents lblFilename As System.Windows.Forms.Label
	Friend WithEvents lblModifiedDate As System.Windows.Forms.Label
    Friend WithEvents tbxModifiedDate As System.Windows.Forms.TextBox
	Friend WithEvents btnBind As Genghis.Windows.Forms.ThemedButton
	Friend WithEvents tbxFile As System.Windows.Forms.TextBox
	
	'UserControl overrides dispose to clean up the component list.
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlComponenBindingFileArea = New System.Windows.Forms.Panel
        Me.tbxFile = New System.Windows.Forms.TextBox
        Me.tbxModifiedDate = New System.Windows.Forms.TextBox
        Me.lblModifiedDate = New System.Windows.Forms.Label
        Me.lblFilename = New System.Windows.Forms.Label
        Me.btnBind = New Genghis.Windows.Forms.ThemedButton
        Me.pnlComponenBindingFileArea.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlComponenBindingFileArea
        '
        Me.pnlComponenBindingFileArea.Controls.Add(Me.tbxFile)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.tbxModifiedDate)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.lblModifiedDate)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.lblFilename)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.btnBind)
        Me.pnlComponenBindingFileArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlComponenBindingFileArea.Location = New System.Drawing.Point(0, 0)
        Me.pnlComponenBindingFileArea.Name = "pnlComponenBindingFileArea"
        Me.pnlComponenBindingFileArea.Size = New System.Drawing.Size(344, 88)
        Me.pnlComponenBindingFileArea.TabIndex = 0
        '
        'tbxFile
        '
        Me.tbxFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxFile.BackColor = System.Drawing.SystemColors.Control
        Me.tbxFile.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxFile.Location = New System.Drawing.Point(136, 10)
        Me.tbxFile.Name = "tbxFile"
        Me.tbxFile.ReadOnly = True
        Me.tbxFile.Size = New System.Drawing.Size(216, 13)
        Me.tbxFile.TabIndex = 2
        Me.tbxFile.Text = "<none>"
        '
        'tbxModifiedDate
        '
        Me.tbxModifiedDate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxModifiedDate.BackColor = System.Drawing.SystemColors.Control
        Me.tbxModifiedDate.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxModifiedDate.Location = New System.Drawing.Point(136, 32)
        Me.tbxModifiedDate.Name = "tbxModifiedDate"
        Me.tbxModifiedDate.ReadOnly = True
        Me.tbxModifiedDate.Size = New System.Drawing.Size(216, 13)
        Me.tbxModifiedDate.TabIndex = 3
        Me.tbxModifiedDate.Text = "<none>"
        '
        'lblModifiedDate
        '
        Me.lblModifiedDate.AutoSize = True
        Me.lblModifiedDate.Location = New System.Drawing.Point(8, 32)
        Me.lblModifiedDate.Name = "lblModifiedDate"
        Me.lblModifiedDate.Size = New System.Drawing.Size(50, 16)
        Me.lblModifiedDate.TabIndex = 1
        Me.lblModifiedDate.Text = "Modified:"
        '
        'lblFilename
        '
        Me.lblFilename.AutoSize = True
        Me.lblFilename.Location = New System.Drawing.Point(8, 8)
        Me.lblFilename.Name = "lblFilename"
        Me.lblFilename.Size = New System.Drawing.Size(26, 16)
        Me.lblFilename.TabIndex = 0
        Me.lblFilename.Text = "File:"
        '
        'btnBind
        '
        Me.btnBind.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnBind.Location = New System.Drawing.Point(136, 56)
        Me.btnBind.Name = "btnBind"
        Me.btnBind.Size = New System.Drawing.Size(136, 24)
        Me.btnBind.TabIndex = 4
        Me.btnBind.Text = "Properties..."
        Me.btnBind.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PagePropertiesGeneralLayoutFileComponentBindingFilePage
        '
        Me.Controls.Add(Me.pnlComponenBindingFileArea)
        Me.Name = "PagePropertiesGeneralLayoutFileComponentBindingFilePage"
        Me.Size = New System.Drawing.Size(344, 88)
        Me.pnlComponenBindingFileArea.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
End Namespace
