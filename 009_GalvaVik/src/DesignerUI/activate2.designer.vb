Imports GalvaVik.Tools
Imports GalvaVik.Designer


Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Activate2
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Activate2))
        Me.pbxHaveKey = New System.Windows.Forms.PictureBox()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.tbxProductKeyCode = New System.Windows.Forms.TextBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lnkSupport = New System.Windows.Forms.LinkLabel()
        Me.tbxActivationCode = New System.Windows.Forms.TextBox()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.tbxVersion = New System.Windows.Forms.TextBox()
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.pnlConnections = New System.Windows.Forms.Panel()
        Me.lblConns = New System.Windows.Forms.Label()
        Me.lblConn1 = New System.Windows.Forms.Label()
        Me.lblConn2 = New System.Windows.Forms.Label()
        Me.rbtnConn1 = New System.Windows.Forms.RadioButton()
        Me.rbtnConn2 = New System.Windows.Forms.RadioButton()
        CType(Me.pbxHaveKey, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlButtons.SuspendLayout()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlConnections.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbxHaveKey
        '
        Me.pbxHaveKey.Image = CType(resources.GetObject("pbxHaveKey.Image"), System.Drawing.Image)
        Me.pbxHaveKey.Location = New System.Drawing.Point(16, 16)
        Me.pbxHaveKey.Name = "pbxHaveKey"
        Me.pbxHaveKey.Size = New System.Drawing.Size(260, 41)
        Me.pbxHaveKey.TabIndex = 31
        Me.pbxHaveKey.TabStop = False
        '
        'lblKey
        '
        Me.lblKey.Location = New System.Drawing.Point(16, 109)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(88, 16)
        Me.lblKey.TabIndex = 0
        Me.lblKey.Text = "Product &key:"
        Me.lblKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbxProductKeyCode
        '
        Me.tbxProductKeyCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxProductKeyCode.Location = New System.Drawing.Point(106, 109)
        Me.tbxProductKeyCode.Name = "tbxProductKeyCode"
        Me.tbxProductKeyCode.Size = New System.Drawing.Size(426, 20)
        Me.tbxProductKeyCode.TabIndex = 1
        Me.tbxProductKeyCode.Text = "copy and paste your product key here"
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(16, 77)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(99, 13)
        Me.lblMessage.TabIndex = 35
        Me.lblMessage.Text = "Enter your key here" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 148)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(344, 16)
        Me.Label2.TabIndex = 36
        Me.Label2.Text = "Did not receive a product key? Check your spam or junk mail folder."
        '
        'lnkSupport
        '
        Me.lnkSupport.AutoSize = True
        Me.lnkSupport.LinkArea = New System.Windows.Forms.LinkArea(18, 17)
        Me.lnkSupport.Location = New System.Drawing.Point(16, 164)
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.Size = New System.Drawing.Size(198, 17)
        Me.lnkSupport.TabIndex = 8
        Me.lnkSupport.TabStop = True
        Me.lnkSupport.Text = "Problems? Contact Technical Support."
        Me.lnkSupport.UseCompatibleTextRendering = True
        '
        'tbxActivationCode
        '
        Me.tbxActivationCode.Enabled = False
        Me.tbxActivationCode.Location = New System.Drawing.Point(106, 201)
        Me.tbxActivationCode.Name = "tbxActivationCode"
        Me.tbxActivationCode.Size = New System.Drawing.Size(426, 20)
        Me.tbxActivationCode.TabIndex = 3
        '
        'lblCode
        '
        Me.lblCode.Location = New System.Drawing.Point(16, 201)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(88, 16)
        Me.lblCode.TabIndex = 2
        Me.lblCode.Text = "Activation &code:"
        Me.lblCode.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnHelp)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Controls.Add(Me.btnNext)
        Me.pnlButtons.Controls.Add(Me.btnBack)
        Me.pnlButtons.Location = New System.Drawing.Point(88, 416)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(376, 40)
        Me.pnlButtons.TabIndex = 42
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(288, 0)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(88, 23)
        Me.btnHelp.TabIndex = 7
        Me.btnHelp.Text = "&Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(192, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(96, 0)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(88, 23)
        Me.btnNext.TabIndex = 5
        Me.btnNext.Text = "&Finish >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(0, 0)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(88, 23)
        Me.btnBack.TabIndex = 4
        Me.btnBack.Text = "< &Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'tbxVersion
        '
        Me.tbxVersion.BackColor = System.Drawing.SystemColors.Control
        Me.tbxVersion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxVersion.Location = New System.Drawing.Point(391, 16)
        Me.tbxVersion.Name = "tbxVersion"
        Me.tbxVersion.ReadOnly = True
        Me.tbxVersion.Size = New System.Drawing.Size(149, 13)
        Me.tbxVersion.TabIndex = 44
        Me.tbxVersion.Text = "Version"
        Me.tbxVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'pnlConnections
        '
        Me.pnlConnections.Controls.Add(Me.lblConns)
        Me.pnlConnections.Controls.Add(Me.lblConn1)
        Me.pnlConnections.Controls.Add(Me.lblConn2)
        Me.pnlConnections.Controls.Add(Me.rbtnConn1)
        Me.pnlConnections.Controls.Add(Me.rbtnConn2)
        Me.pnlConnections.Location = New System.Drawing.Point(88, 386)
        Me.pnlConnections.Name = "pnlConnections"
        Me.pnlConnections.Size = New System.Drawing.Size(376, 24)
        Me.pnlConnections.TabIndex = 45
        Me.pnlConnections.Visible = False
        '
        'lblConns
        '
        Me.lblConns.AutoSize = True
        Me.lblConns.Location = New System.Drawing.Point(3, 3)
        Me.lblConns.Name = "lblConns"
        Me.lblConns.Size = New System.Drawing.Size(69, 13)
        Me.lblConns.TabIndex = 7
        Me.lblConns.Text = "Connections:"
        '
        'lblConn1
        '
        Me.lblConn1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblConn1.AutoSize = True
        Me.lblConn1.Location = New System.Drawing.Point(117, 3)
        Me.lblConn1.Name = "lblConn1"
        Me.lblConn1.Size = New System.Drawing.Size(89, 13)
        Me.lblConn1.TabIndex = 6
        Me.lblConn1.Text = "Use Pro&xy Server"
        '
        'lblConn2
        '
        Me.lblConn2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblConn2.AutoSize = True
        Me.lblConn2.Location = New System.Drawing.Point(275, 3)
        Me.lblConn2.Name = "lblConn2"
        Me.lblConn2.Size = New System.Drawing.Size(84, 13)
        Me.lblConn2.TabIndex = 5
        Me.lblConn2.Text = "No Prox&y Server"
        '
        'rbtnConn1
        '
        Me.rbtnConn1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbtnConn1.AutoSize = True
        Me.rbtnConn1.Checked = True
        Me.rbtnConn1.Location = New System.Drawing.Point(96, 3)
        Me.rbtnConn1.Name = "rbtnConn1"
        Me.rbtnConn1.Size = New System.Drawing.Size(14, 13)
        Me.rbtnConn1.TabIndex = 4
        Me.rbtnConn1.TabStop = True
        Me.rbtnConn1.UseVisualStyleBackColor = True
        '
        'rbtnConn2
        '
        Me.rbtnConn2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rbtnConn2.AutoSize = True
        Me.rbtnConn2.Location = New System.Drawing.Point(247, 3)
        Me.rbtnConn2.Name = "rbtnConn2"
        Me.rbtnConn2.Size = New System.Drawing.Size(14, 13)
        Me.rbtnConn2.TabIndex = 1
        Me.rbtnConn2.UseVisualStyleBackColor = True
        '
        'Activate2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlConnections)
        Me.Controls.Add(Me.tbxVersion)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.tbxActivationCode)
        Me.Controls.Add(Me.lblCode)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lnkSupport)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lblKey)
        Me.Controls.Add(Me.tbxProductKeyCode)
        Me.Controls.Add(Me.pbxHaveKey)
        Me.Name = "Activate2"
        Me.Size = New System.Drawing.Size(552, 452)
        CType(Me.pbxHaveKey, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlButtons.ResumeLayout(False)
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlConnections.ResumeLayout(False)
        Me.pnlConnections.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbxHaveKey As System.Windows.Forms.PictureBox
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents tbxProductKeyCode As System.Windows.Forms.TextBox
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lnkSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents tbxActivationCode As System.Windows.Forms.TextBox
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents tbxVersion As System.Windows.Forms.TextBox
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents pnlConnections As System.Windows.Forms.Panel
    Friend WithEvents lblConns As System.Windows.Forms.Label
    Friend WithEvents lblConn1 As System.Windows.Forms.Label
    Friend WithEvents lblConn2 As System.Windows.Forms.Label
    Friend WithEvents rbtnConn1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnConn2 As System.Windows.Forms.RadioButton
End Class
End Namespace
