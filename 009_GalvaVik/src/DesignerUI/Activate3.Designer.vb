Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Activate3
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Activate3))
        Me.pbxHaveKey = New System.Windows.Forms.PictureBox()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.tbxProductKeyCode = New System.Windows.Forms.TextBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.tbxActivationCode = New System.Windows.Forms.TextBox()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.tbxIntroText = New System.Windows.Forms.TextBox()
        Me.tbxTitle = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cbCountryCode = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tbxPhone = New System.Windows.Forms.TextBox()
        Me.tbxAreaCode = New System.Windows.Forms.TextBox()
        Me.lblRequired6 = New System.Windows.Forms.Label()
        Me.lblRequired2 = New System.Windows.Forms.Label()
        Me.lblRequired5 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblRequired1 = New System.Windows.Forms.Label()
        Me.tbxEmailAddress = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblRequired3 = New System.Windows.Forms.Label()
        Me.tbxCompany = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.tbxLastName = New System.Windows.Forms.TextBox()
        Me.tbxFirstName = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.tbxVersion = New System.Windows.Forms.TextBox()
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label21 = New System.Windows.Forms.Label()
        Me.pnlUp = New System.Windows.Forms.Panel()
        Me.pnlDown = New System.Windows.Forms.Panel()
        Me.pnlConnections = New System.Windows.Forms.Panel()
        Me.lblConns = New System.Windows.Forms.Label()
        Me.lblConn1 = New System.Windows.Forms.Label()
        Me.lblConn2 = New System.Windows.Forms.Label()
        Me.rbtnConn1 = New System.Windows.Forms.RadioButton()
        Me.rbtnConn2 = New System.Windows.Forms.RadioButton()
        CType(Me.pbxHaveKey, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInfo.SuspendLayout()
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
        Me.lblKey.Location = New System.Drawing.Point(32, 109)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(88, 16)
        Me.lblKey.TabIndex = 0
        Me.lblKey.Text = "Product &key:"
        Me.lblKey.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbxProductKeyCode
        '
        Me.tbxProductKeyCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxProductKeyCode.Location = New System.Drawing.Point(122, 109)
        Me.tbxProductKeyCode.Name = "tbxProductKeyCode"
        Me.tbxProductKeyCode.Size = New System.Drawing.Size(408, 20)
        Me.tbxProductKeyCode.TabIndex = 1
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(16, 77)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(233, 13)
        Me.lblMessage.TabIndex = 35
        Me.lblMessage.Text = ""
        '
        'tbxActivationCode
        '
        Me.tbxActivationCode.Enabled = False
        Me.tbxActivationCode.Location = New System.Drawing.Point(122, 149)
        Me.tbxActivationCode.Name = "tbxActivationCode"
        Me.tbxActivationCode.Size = New System.Drawing.Size(408, 20)
        Me.tbxActivationCode.TabIndex = 3
        '
        'lblCode
        '
        Me.lblCode.Location = New System.Drawing.Point(32, 149)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(88, 16)
        Me.lblCode.TabIndex = 2
        Me.lblCode.Text = "Activation &code:"
        Me.lblCode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlInfo
        '
        Me.pnlInfo.Controls.Add(Me.TextBox1)
        Me.pnlInfo.Controls.Add(Me.tbxIntroText)
        Me.pnlInfo.Controls.Add(Me.tbxTitle)
        Me.pnlInfo.Controls.Add(Me.Label8)
        Me.pnlInfo.Controls.Add(Me.cbCountryCode)
        Me.pnlInfo.Controls.Add(Me.Label12)
        Me.pnlInfo.Controls.Add(Me.Label11)
        Me.pnlInfo.Controls.Add(Me.tbxPhone)
        Me.pnlInfo.Controls.Add(Me.tbxAreaCode)
        Me.pnlInfo.Controls.Add(Me.lblRequired6)
        Me.pnlInfo.Controls.Add(Me.lblRequired2)
        Me.pnlInfo.Controls.Add(Me.lblRequired5)
        Me.pnlInfo.Controls.Add(Me.Label7)
        Me.pnlInfo.Controls.Add(Me.lblRequired1)
        Me.pnlInfo.Controls.Add(Me.tbxEmailAddress)
        Me.pnlInfo.Controls.Add(Me.Label6)
        Me.pnlInfo.Controls.Add(Me.lblRequired3)
        Me.pnlInfo.Controls.Add(Me.tbxCompany)
        Me.pnlInfo.Controls.Add(Me.Label5)
        Me.pnlInfo.Controls.Add(Me.tbxLastName)
        Me.pnlInfo.Controls.Add(Me.tbxFirstName)
        Me.pnlInfo.Controls.Add(Me.Label4)
        Me.pnlInfo.Controls.Add(Me.Label3)
        Me.pnlInfo.Location = New System.Drawing.Point(16, 149)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(530, 199)
        Me.pnlInfo.TabIndex = 42
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox1.Location = New System.Drawing.Point(16, 164)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(498, 34)
        Me.TextBox1.TabIndex = 60
        Me.TextBox1.Tag = ""
        Me.TextBox1.Text = "Your information will be immediately updated in our records and an email confirma" & _
            "tion will be sent to the license owner and your GalvaVik account manager."
        '
        'tbxIntroText
        '
        Me.tbxIntroText.BackColor = System.Drawing.SystemColors.Control
        Me.tbxIntroText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxIntroText.Location = New System.Drawing.Point(16, 0)
        Me.tbxIntroText.Multiline = True
        Me.tbxIntroText.Name = "tbxIntroText"
        Me.tbxIntroText.Size = New System.Drawing.Size(498, 34)
        Me.tbxIntroText.TabIndex = 59
        Me.tbxIntroText.Text = "Please tell us who is using this product license. This helps us provide Technical" & _
            " Support and Service to the appropriate person."
        '
        'tbxTitle
        '
        Me.tbxTitle.Location = New System.Drawing.Point(106, 62)
        Me.tbxTitle.Name = "tbxTitle"
        Me.tbxTitle.Size = New System.Drawing.Size(408, 20)
        Me.tbxTitle.TabIndex = 9
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(16, 62)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 16)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "&Title:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cbCountryCode
        '
        Me.cbCountryCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCountryCode.Location = New System.Drawing.Point(106, 110)
        Me.cbCountryCode.MaxDropDownItems = 20
        Me.cbCountryCode.Name = "cbCountryCode"
        Me.cbCountryCode.Size = New System.Drawing.Size(137, 21)
        Me.cbCountryCode.TabIndex = 24
        Me.cbCountryCode.Text = "country code"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label12.Location = New System.Drawing.Point(342, 110)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(8, 16)
        Me.Label12.TabIndex = 58
        Me.Label12.Text = "*"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label11.Location = New System.Drawing.Point(242, 110)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(8, 16)
        Me.Label11.TabIndex = 57
        Me.Label11.Text = "*"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tbxPhone
        '
        Me.tbxPhone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxPhone.Location = New System.Drawing.Point(357, 110)
        Me.tbxPhone.Name = "tbxPhone"
        Me.tbxPhone.Size = New System.Drawing.Size(80, 20)
        Me.tbxPhone.TabIndex = 26
        Me.tbxPhone.Text = "phone number"
        '
        'tbxAreaCode
        '
        Me.tbxAreaCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxAreaCode.Location = New System.Drawing.Point(260, 110)
        Me.tbxAreaCode.Name = "tbxAreaCode"
        Me.tbxAreaCode.Size = New System.Drawing.Size(80, 20)
        Me.tbxAreaCode.TabIndex = 25
        Me.tbxAreaCode.Text = "area/city code"
        '
        'lblRequired6
        '
        Me.lblRequired6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRequired6.Location = New System.Drawing.Point(437, 134)
        Me.lblRequired6.Name = "lblRequired6"
        Me.lblRequired6.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired6.TabIndex = 53
        Me.lblRequired6.Text = "*"
        Me.lblRequired6.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblRequired2
        '
        Me.lblRequired2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired2.Location = New System.Drawing.Point(514, 38)
        Me.lblRequired2.Name = "lblRequired2"
        Me.lblRequired2.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired2.TabIndex = 41
        Me.lblRequired2.Text = "*"
        Me.lblRequired2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblRequired5
        '
        Me.lblRequired5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired5.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRequired5.Location = New System.Drawing.Point(437, 110)
        Me.lblRequired5.Name = "lblRequired5"
        Me.lblRequired5.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired5.TabIndex = 47
        Me.lblRequired5.Text = "*"
        Me.lblRequired5.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 134)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 16)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "&Email address:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRequired1
        '
        Me.lblRequired1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired1.Location = New System.Drawing.Point(260, 38)
        Me.lblRequired1.Name = "lblRequired1"
        Me.lblRequired1.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired1.TabIndex = 38
        Me.lblRequired1.Text = "*"
        Me.lblRequired1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tbxEmailAddress
        '
        Me.tbxEmailAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxEmailAddress.Location = New System.Drawing.Point(106, 134)
        Me.tbxEmailAddress.Name = "tbxEmailAddress"
        Me.tbxEmailAddress.Size = New System.Drawing.Size(331, 20)
        Me.tbxEmailAddress.TabIndex = 28
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 110)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 16)
        Me.Label6.TabIndex = 23
        Me.Label6.Text = "&Phone:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRequired3
        '
        Me.lblRequired3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired3.Location = New System.Drawing.Point(514, 86)
        Me.lblRequired3.Name = "lblRequired3"
        Me.lblRequired3.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired3.TabIndex = 42
        Me.lblRequired3.Text = "*"
        Me.lblRequired3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tbxCompany
        '
        Me.tbxCompany.Location = New System.Drawing.Point(106, 86)
        Me.tbxCompany.Name = "tbxCompany"
        Me.tbxCompany.Size = New System.Drawing.Size(408, 20)
        Me.tbxCompany.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 86)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 16)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Co&mpany:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbxLastName
        '
        Me.tbxLastName.Location = New System.Drawing.Point(342, 38)
        Me.tbxLastName.Name = "tbxLastName"
        Me.tbxLastName.Size = New System.Drawing.Size(172, 20)
        Me.tbxLastName.TabIndex = 7
        '
        'tbxFirstName
        '
        Me.tbxFirstName.Location = New System.Drawing.Point(106, 38)
        Me.tbxFirstName.Name = "tbxFirstName"
        Me.tbxFirstName.Size = New System.Drawing.Size(154, 20)
        Me.tbxFirstName.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(277, 38)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "&Last name:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 38)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "&First name:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnHelp)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Controls.Add(Me.btnNext)
        Me.pnlButtons.Controls.Add(Me.btnBack)
        Me.pnlButtons.Location = New System.Drawing.Point(88, 415)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(376, 40)
        Me.pnlButtons.TabIndex = 43
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(288, 0)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(88, 23)
        Me.btnHelp.TabIndex = 32
        Me.btnHelp.Text = "&Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(192, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.btnCancel.TabIndex = 31
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(96, 0)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(88, 23)
        Me.btnNext.TabIndex = 30
        Me.btnNext.Text = "&Finish >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(0, 0)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(88, 23)
        Me.btnBack.TabIndex = 29
        Me.btnBack.Text = "< &Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'tbxVersion
        '
        Me.tbxVersion.BackColor = System.Drawing.SystemColors.Control
        Me.tbxVersion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxVersion.Location = New System.Drawing.Point(389, 16)
        Me.tbxVersion.Name = "tbxVersion"
        Me.tbxVersion.ReadOnly = True
        Me.tbxVersion.Size = New System.Drawing.Size(149, 13)
        Me.tbxVersion.TabIndex = 45
        Me.tbxVersion.Text = "Version"
        Me.tbxVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(530, 109)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(8, 16)
        Me.Label21.TabIndex = 46
        Me.Label21.Text = "*"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'pnlUp
        '
        Me.pnlUp.Location = New System.Drawing.Point(16, 149)
        Me.pnlUp.Name = "pnlUp"
        Me.pnlUp.Size = New System.Drawing.Size(1, 1)
        Me.pnlUp.TabIndex = 47
        Me.pnlUp.Visible = False
        '
        'pnlDown
        '
        Me.pnlDown.Location = New System.Drawing.Point(16, 185)
        Me.pnlDown.Name = "pnlDown"
        Me.pnlDown.Size = New System.Drawing.Size(1, 1)
        Me.pnlDown.TabIndex = 48
        Me.pnlDown.Visible = False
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
        Me.pnlConnections.TabIndex = 49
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
        'Activate3
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlConnections)
        Me.Controls.Add(Me.pnlDown)
        Me.Controls.Add(Me.pnlUp)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.tbxVersion)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.pnlInfo)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lblKey)
        Me.Controls.Add(Me.tbxProductKeyCode)
        Me.Controls.Add(Me.pbxHaveKey)
        Me.Controls.Add(Me.tbxActivationCode)
        Me.Controls.Add(Me.lblCode)
        Me.Name = "Activate3"
        Me.Size = New System.Drawing.Size(552, 452)
        CType(Me.pbxHaveKey, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo.PerformLayout()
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
    Friend WithEvents tbxActivationCode As System.Windows.Forms.TextBox
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents pnlInfo As System.Windows.Forms.Panel
    Friend WithEvents cbCountryCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents tbxPhone As System.Windows.Forms.TextBox
    Friend WithEvents tbxAreaCode As System.Windows.Forms.TextBox
    Friend WithEvents lblRequired6 As System.Windows.Forms.Label
    Friend WithEvents lblRequired2 As System.Windows.Forms.Label
    Friend WithEvents lblRequired5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblRequired1 As System.Windows.Forms.Label
    Friend WithEvents tbxEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbxLastName As System.Windows.Forms.TextBox
    Friend WithEvents tbxFirstName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbxTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents tbxVersion As System.Windows.Forms.TextBox
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents tbxIntroText As System.Windows.Forms.TextBox
    Friend WithEvents lblRequired3 As System.Windows.Forms.Label
    Friend WithEvents tbxCompany As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents pnlDown As System.Windows.Forms.Panel
    Friend WithEvents pnlUp As System.Windows.Forms.Panel
    Friend WithEvents pnlConnections As System.Windows.Forms.Panel
    Friend WithEvents lblConns As System.Windows.Forms.Label
    Friend WithEvents lblConn1 As System.Windows.Forms.Label
    Friend WithEvents lblConn2 As System.Windows.Forms.Label
    Friend WithEvents rbtnConn1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnConn2 As System.Windows.Forms.RadioButton
End Class
End Namespace
