Option Strict Off
Option Explicit On
Namespace DesignerUI
Partial Class PagePropertiesGeneralLayoutFileGeneratedFilesPage
#Region "Windows Form Designer generated code "
	Friend WithEvents pnlComponenBindingFileArea As System.Windows.Forms.Panel
	Friend WithEvents lblCodeBehind As System.Windows.Forms.Label
	Friend WithEvents lblPage As System.Windows.Forms.Label
	Friend WithEvents tbxSafeCodeBehind As System.Windows.Forms.TextBox
	Friend WithEvents tbxPage As System.Windows.Forms.TextBox
	Friend WithEvents lnlSafeCodeBehind As System.Windows.Forms.Label
	Friend WithEvents tbxGeneratedCodeBehind As System.Windows.Forms.TextBox
	Friend WithEvents lblNotYetGenerated As System.Windows.Forms.Label
	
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
        Me.lblNotYetGenerated = New System.Windows.Forms.Label
        Me.lnlSafeCodeBehind = New System.Windows.Forms.Label
        Me.tbxPage = New System.Windows.Forms.TextBox
        Me.tbxSafeCodeBehind = New System.Windows.Forms.TextBox
        Me.tbxGeneratedCodeBehind = New System.Windows.Forms.TextBox
        Me.lblCodeBehind = New System.Windows.Forms.Label
        Me.lblPage = New System.Windows.Forms.Label
        Me.pnlComponenBindingFileArea.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlComponenBindingFileArea
        '
        Me.pnlComponenBindingFileArea.Controls.Add(Me.lblNotYetGenerated)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.lnlSafeCodeBehind)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.tbxPage)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.tbxSafeCodeBehind)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.tbxGeneratedCodeBehind)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.lblCodeBehind)
        Me.pnlComponenBindingFileArea.Controls.Add(Me.lblPage)
        Me.pnlComponenBindingFileArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlComponenBindingFileArea.Location = New System.Drawing.Point(0, 0)
        Me.pnlComponenBindingFileArea.Name = "pnlComponenBindingFileArea"
        Me.pnlComponenBindingFileArea.Size = New System.Drawing.Size(344, 104)
        Me.pnlComponenBindingFileArea.TabIndex = 0
        '
        'lblNotYetGenerated
        '
        Me.lblNotYetGenerated.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNotYetGenerated.AutoSize = True
        Me.lblNotYetGenerated.Location = New System.Drawing.Point(136, 80)
        Me.lblNotYetGenerated.Name = "lblNotYetGenerated"
        Me.lblNotYetGenerated.Size = New System.Drawing.Size(167, 16)
        Me.lblNotYetGenerated.TabIndex = 6
        Me.lblNotYetGenerated.Text = "* file has not yet been generated"
        Me.lblNotYetGenerated.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lnlSafeCodeBehind
        '
        Me.lnlSafeCodeBehind.AutoSize = True
        Me.lnlSafeCodeBehind.Location = New System.Drawing.Point(8, 56)
        Me.lnlSafeCodeBehind.Name = "lnlSafeCodeBehind"
        Me.lnlSafeCodeBehind.Size = New System.Drawing.Size(107, 16)
        Me.lnlSafeCodeBehind.TabIndex = 2
        Me.lnlSafeCodeBehind.Text = """Safe"" Code-behind:"
        '
        'tbxPage
        '
        Me.tbxPage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxPage.BackColor = System.Drawing.SystemColors.Control
        Me.tbxPage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxPage.Location = New System.Drawing.Point(136, 8)
        Me.tbxPage.Name = "tbxPage"
        Me.tbxPage.ReadOnly = True
        Me.tbxPage.Size = New System.Drawing.Size(216, 13)
        Me.tbxPage.TabIndex = 3
        Me.tbxPage.Text = "<none>"
        '
        'tbxSafeCodeBehind
        '
        Me.tbxSafeCodeBehind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxSafeCodeBehind.BackColor = System.Drawing.SystemColors.Control
        Me.tbxSafeCodeBehind.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxSafeCodeBehind.Location = New System.Drawing.Point(136, 56)
        Me.tbxSafeCodeBehind.Name = "tbxSafeCodeBehind"
        Me.tbxSafeCodeBehind.ReadOnly = True
        Me.tbxSafeCodeBehind.Size = New System.Drawing.Size(216, 13)
        Me.tbxSafeCodeBehind.TabIndex = 5
        Me.tbxSafeCodeBehind.Text = "<none>"
        '
        'tbxGeneratedCodeBehind
        '
        Me.tbxGeneratedCodeBehind.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tbxGeneratedCodeBehind.BackColor = System.Drawing.SystemColors.Control
        Me.tbxGeneratedCodeBehind.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxGeneratedCodeBehind.Location = New System.Drawing.Point(136, 32)
        Me.tbxGeneratedCodeBehind.Name = "tbxGeneratedCodeBehind"
        Me.tbxGeneratedCodeBehind.ReadOnly = True
        Me.tbxGeneratedCodeBehind.Size = New System.Drawing.Size(216, 13)
        Me.tbxGeneratedCodeBehind.TabIndex = 4
        Me.tbxGeneratedCodeBehind.Text = "<none>"
        '
        'lblCodeBehind
        '
        Me.lblCodeBehind.AutoSize = True
        Me.lblCodeBehind.Location = New System.Drawing.Point(8, 32)
        Me.lblCodeBehind.Name = "lblCodeBehind"
        Me.lblCodeBehind.Size = New System.Drawing.Size(72, 16)
        Me.lblCodeBehind.TabIndex = 1
        Me.lblCodeBehind.Text = "Code-behind:"
        '
        'lblPage
        '
        Me.lblPage.AutoSize = True
        Me.lblPage.Location = New System.Drawing.Point(8, 8)
        Me.lblPage.Name = "lblPage"
        Me.lblPage.Size = New System.Drawing.Size(34, 16)
        Me.lblPage.TabIndex = 0
        Me.lblPage.Text = "Page:"
        '
        'PagePropertiesGeneralLayoutFileGeneratedFilesPage
        '
        Me.Controls.Add(Me.pnlComponenBindingFileArea)
        Me.Name = "PagePropertiesGeneralLayoutFileGeneratedFilesPage"
        Me.Size = New System.Drawing.Size(344, 104)
        Me.pnlComponenBindingFileArea.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class
End Namespace
