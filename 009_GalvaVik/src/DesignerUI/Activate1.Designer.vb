Namespace DesignerUI
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Activate1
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Activate1))
        Me.pbxHaveKey = New System.Windows.Forms.PictureBox()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.lblMyAccount = New System.Windows.Forms.LinkLabel()
        Me.lnkSupport = New System.Windows.Forms.LinkLabel()
        Me.pbxEmailMe = New System.Windows.Forms.PictureBox()
        Me.pnlInfo = New System.Windows.Forms.Panel()
        Me.cbCountryCode = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.tbxPhone = New System.Windows.Forms.TextBox()
        Me.tbxAreaCode = New System.Windows.Forms.TextBox()
        Me.lblRequired6 = New System.Windows.Forms.Label()
        Me.lblRequired2 = New System.Windows.Forms.Label()
        Me.lblRequired5 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblPrivacyPolicy = New System.Windows.Forms.LinkLabel()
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
        Me.tbxProductKeyCode = New System.Windows.Forms.TextBox()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tbxVersion = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.rbtnEmailMe = New System.Windows.Forms.RadioButton()
        Me.rbtnHaveKey = New System.Windows.Forms.RadioButton()
        Me.pnlConnections = New System.Windows.Forms.Panel()
        Me.lblConns = New System.Windows.Forms.Label()
        Me.lblConn1 = New System.Windows.Forms.Label()
        Me.lblConn2 = New System.Windows.Forms.Label()
        Me.rbtnConn1 = New System.Windows.Forms.RadioButton()
        Me.rbtnConn2 = New System.Windows.Forms.RadioButton()
        CType(Me.pbxHaveKey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbxEmailMe, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlInfo.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pnlConnections.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbxHaveKey
        '
        Me.pbxHaveKey.Image = CType(resources.GetObject("pbxHaveKey.Image"), System.Drawing.Image)
        Me.pbxHaveKey.Location = New System.Drawing.Point(47, 16)
        Me.pbxHaveKey.Name = "pbxHaveKey"
        Me.pbxHaveKey.Size = New System.Drawing.Size(260, 41)
        Me.pbxHaveKey.TabIndex = 1
        Me.pbxHaveKey.TabStop = False
        '
        'lblKey
        '
        Me.lblKey.AutoSize = True
        Me.lblKey.Location = New System.Drawing.Point(42, 77)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.Size = New System.Drawing.Size(64, 13)
        Me.lblKey.TabIndex = 1
        Me.lblKey.Text = "Product &key"
        '
        'lblMyAccount
        '
        Me.lblMyAccount.LinkArea = New System.Windows.Forms.LinkArea(46, 10)
        Me.lblMyAccount.Location = New System.Drawing.Point(45, 111)
        Me.lblMyAccount.Name = "lblMyAccount"
        Me.lblMyAccount.Size = New System.Drawing.Size(344, 16)
        Me.lblMyAccount.TabIndex = 20
        Me.lblMyAccount.TabStop = True
        Me.lblMyAccount.Text = "Upgrading? Retrieve your new product key from My Account."
        Me.lblMyAccount.UseCompatibleTextRendering = True
        '
        'lnkSupport
        '
        Me.lnkSupport.AutoSize = True
        Me.lnkSupport.LinkArea = New System.Windows.Forms.LinkArea(18, 17)
        Me.lnkSupport.Location = New System.Drawing.Point(45, 131)
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.Size = New System.Drawing.Size(198, 17)
        Me.lnkSupport.TabIndex = 21
        Me.lnkSupport.TabStop = True
        Me.lnkSupport.Text = "Problems? Contact Technical Support."
        Me.lnkSupport.UseCompatibleTextRendering = True
        '
        'pbxEmailMe
        '
        Me.pbxEmailMe.Image = CType(resources.GetObject("pbxEmailMe.Image"), System.Drawing.Image)
        Me.pbxEmailMe.Location = New System.Drawing.Point(47, 167)
        Me.pbxEmailMe.Name = "pbxEmailMe"
        Me.pbxEmailMe.Size = New System.Drawing.Size(260, 42)
        Me.pbxEmailMe.TabIndex = 28
        Me.pbxEmailMe.TabStop = False
        '
        'pnlInfo
        '
        Me.pnlInfo.Controls.Add(Me.cbCountryCode)
        Me.pnlInfo.Controls.Add(Me.Label12)
        Me.pnlInfo.Controls.Add(Me.Label11)
        Me.pnlInfo.Controls.Add(Me.tbxPhone)
        Me.pnlInfo.Controls.Add(Me.tbxAreaCode)
        Me.pnlInfo.Controls.Add(Me.lblRequired6)
        Me.pnlInfo.Controls.Add(Me.lblRequired2)
        Me.pnlInfo.Controls.Add(Me.lblRequired5)
        Me.pnlInfo.Controls.Add(Me.Label7)
        Me.pnlInfo.Controls.Add(Me.lblPrivacyPolicy)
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
        Me.pnlInfo.Location = New System.Drawing.Point(8, 225)
        Me.pnlInfo.Name = "pnlInfo"
        Me.pnlInfo.Size = New System.Drawing.Size(532, 119)
        Me.pnlInfo.TabIndex = 29
        '
        'cbCountryCode
        '
        Me.cbCountryCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbCountryCode.Location = New System.Drawing.Point(125, 48)
        Me.cbCountryCode.MaxDropDownItems = 20
        Me.cbCountryCode.Name = "cbCountryCode"
        Me.cbCountryCode.Size = New System.Drawing.Size(137, 21)
        Me.cbCountryCode.TabIndex = 11
        Me.cbCountryCode.Text = "country code"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label12.Location = New System.Drawing.Point(361, 48)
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
        Me.Label11.Location = New System.Drawing.Point(262, 48)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(8, 16)
        Me.Label11.TabIndex = 57
        Me.Label11.Text = "*"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tbxPhone
        '
        Me.tbxPhone.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxPhone.Location = New System.Drawing.Point(376, 47)
        Me.tbxPhone.Name = "tbxPhone"
        Me.tbxPhone.Size = New System.Drawing.Size(80, 20)
        Me.tbxPhone.TabIndex = 13
        Me.tbxPhone.Text = "phone number"
        '
        'tbxAreaCode
        '
        Me.tbxAreaCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxAreaCode.Location = New System.Drawing.Point(279, 47)
        Me.tbxAreaCode.Name = "tbxAreaCode"
        Me.tbxAreaCode.Size = New System.Drawing.Size(80, 20)
        Me.tbxAreaCode.TabIndex = 12
        Me.tbxAreaCode.Text = "area/city code"
        '
        'lblRequired6
        '
        Me.lblRequired6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblRequired6.Location = New System.Drawing.Point(458, 72)
        Me.lblRequired6.Name = "lblRequired6"
        Me.lblRequired6.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired6.TabIndex = 53
        Me.lblRequired6.Text = "*"
        Me.lblRequired6.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblRequired2
        '
        Me.lblRequired2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired2.Location = New System.Drawing.Point(458, 0)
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
        Me.lblRequired5.Location = New System.Drawing.Point(458, 48)
        Me.lblRequired5.Name = "lblRequired5"
        Me.lblRequired5.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired5.TabIndex = 47
        Me.lblRequired5.Text = "*"
        Me.lblRequired5.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(34, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(88, 16)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "&Email address:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPrivacyPolicy
        '
        Me.lblPrivacyPolicy.AutoSize = True
        Me.lblPrivacyPolicy.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrivacyPolicy.Location = New System.Drawing.Point(368, 96)
        Me.lblPrivacyPolicy.Name = "lblPrivacyPolicy"
        Me.lblPrivacyPolicy.Size = New System.Drawing.Size(76, 13)
        Me.lblPrivacyPolicy.TabIndex = 22
        Me.lblPrivacyPolicy.TabStop = True
        Me.lblPrivacyPolicy.Text = "Privacy Policy& "
        '
        'lblRequired1
        '
        Me.lblRequired1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired1.Location = New System.Drawing.Point(237, 0)
        Me.lblRequired1.Name = "lblRequired1"
        Me.lblRequired1.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired1.TabIndex = 38
        Me.lblRequired1.Text = "*"
        Me.lblRequired1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tbxEmailAddress
        '
        Me.tbxEmailAddress.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxEmailAddress.Location = New System.Drawing.Point(125, 72)
        Me.tbxEmailAddress.Name = "tbxEmailAddress"
        Me.tbxEmailAddress.Size = New System.Drawing.Size(331, 20)
        Me.tbxEmailAddress.TabIndex = 15
        Me.tbxEmailAddress.Text = "product key will be sent to this email address"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(34, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(88, 16)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "&Phone:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRequired3
        '
        Me.lblRequired3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRequired3.Location = New System.Drawing.Point(458, 24)
        Me.lblRequired3.Name = "lblRequired3"
        Me.lblRequired3.Size = New System.Drawing.Size(8, 16)
        Me.lblRequired3.TabIndex = 42
        Me.lblRequired3.Text = "*"
        Me.lblRequired3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tbxCompany
        '
        Me.tbxCompany.Location = New System.Drawing.Point(125, 24)
        Me.tbxCompany.Name = "tbxCompany"
        Me.tbxCompany.Size = New System.Drawing.Size(331, 20)
        Me.tbxCompany.TabIndex = 9
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(34, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(88, 16)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Co&mpany:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbxLastName
        '
        Me.tbxLastName.Location = New System.Drawing.Point(328, 0)
        Me.tbxLastName.Name = "tbxLastName"
        Me.tbxLastName.Size = New System.Drawing.Size(128, 20)
        Me.tbxLastName.TabIndex = 7
        '
        'tbxFirstName
        '
        Me.tbxFirstName.Location = New System.Drawing.Point(125, 0)
        Me.tbxFirstName.Name = "tbxFirstName"
        Me.tbxFirstName.Size = New System.Drawing.Size(112, 20)
        Me.tbxFirstName.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(256, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "&Last name:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(34, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "&First name:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tbxProductKeyCode
        '
        Me.tbxProductKeyCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbxProductKeyCode.Location = New System.Drawing.Point(132, 74)
        Me.tbxProductKeyCode.Name = "tbxProductKeyCode"
        Me.tbxProductKeyCode.Size = New System.Drawing.Size(399, 20)
        Me.tbxProductKeyCode.TabIndex = 2
        Me.tbxProductKeyCode.Text = "copy and paste your product key here"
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
        Me.pnlButtons.TabIndex = 36
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(288, 0)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(88, 23)
        Me.btnHelp.TabIndex = 19
        Me.btnHelp.Text = "&Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(192, 0)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.btnCancel.TabIndex = 18
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(96, 0)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(88, 23)
        Me.btnNext.TabIndex = 17
        Me.btnNext.Text = "&Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnBack.Location = New System.Drawing.Point(0, 0)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(88, 23)
        Me.btnBack.TabIndex = 16
        Me.btnBack.Text = "< &Back"
        Me.btnBack.UseVisualStyleBackColor = True
        Me.btnBack.Visible = False
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(532, 74)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(8, 16)
        Me.Label1.TabIndex = 42
        Me.Label1.Text = "*"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'tbxVersion
        '
        Me.tbxVersion.BackColor = System.Drawing.SystemColors.Control
        Me.tbxVersion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbxVersion.Location = New System.Drawing.Point(391, 16)
        Me.tbxVersion.Name = "tbxVersion"
        Me.tbxVersion.ReadOnly = True
        Me.tbxVersion.Size = New System.Drawing.Size(149, 13)
        Me.tbxVersion.TabIndex = 43
        Me.tbxVersion.Text = "Version"
        Me.tbxVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.rbtnEmailMe)
        Me.Panel1.Controls.Add(Me.rbtnHaveKey)
        Me.Panel1.Location = New System.Drawing.Point(16, 16)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(20, 192)
        Me.Panel1.TabIndex = 0
        '
        'rbtnEmailMe
        '
        Me.rbtnEmailMe.AutoSize = True
        Me.rbtnEmailMe.Location = New System.Drawing.Point(3, 160)
        Me.rbtnEmailMe.Name = "rbtnEmailMe"
        Me.rbtnEmailMe.Size = New System.Drawing.Size(14, 13)
        Me.rbtnEmailMe.TabIndex = 4
        Me.rbtnEmailMe.TabStop = True
        Me.rbtnEmailMe.UseVisualStyleBackColor = True
        '
        'rbtnHaveKey
        '
        Me.rbtnHaveKey.AutoSize = True
        Me.rbtnHaveKey.Location = New System.Drawing.Point(3, 10)
        Me.rbtnHaveKey.Name = "rbtnHaveKey"
        Me.rbtnHaveKey.Size = New System.Drawing.Size(14, 13)
        Me.rbtnHaveKey.TabIndex = 1
        Me.rbtnHaveKey.TabStop = True
        Me.rbtnHaveKey.UseVisualStyleBackColor = True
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
        Me.pnlConnections.TabIndex = 44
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
        Me.rbtnConn2.TabStop = True
        Me.rbtnConn2.UseVisualStyleBackColor = True
        '
        'Activate1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.tbxVersion)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pnlButtons)
        Me.Controls.Add(Me.tbxProductKeyCode)
        Me.Controls.Add(Me.pnlInfo)
        Me.Controls.Add(Me.pbxEmailMe)
        Me.Controls.Add(Me.lnkSupport)
        Me.Controls.Add(Me.lblMyAccount)
        Me.Controls.Add(Me.lblKey)
        Me.Controls.Add(Me.pbxHaveKey)
        Me.Controls.Add(Me.pnlConnections)
        Me.Name = "Activate1"
        Me.Size = New System.Drawing.Size(552, 452)
        CType(Me.pbxHaveKey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbxEmailMe, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlInfo.ResumeLayout(False)
        Me.pnlInfo.PerformLayout()
        Me.pnlButtons.ResumeLayout(False)
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.pnlConnections.ResumeLayout(False)
        Me.pnlConnections.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pbxHaveKey As System.Windows.Forms.PictureBox
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents lblMyAccount As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents pbxEmailMe As System.Windows.Forms.PictureBox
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
    Friend WithEvents lblPrivacyPolicy As System.Windows.Forms.LinkLabel
    Friend WithEvents lblRequired1 As System.Windows.Forms.Label
    Friend WithEvents tbxEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblRequired3 As System.Windows.Forms.Label
    Friend WithEvents tbxCompany As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents tbxLastName As System.Windows.Forms.TextBox
    Friend WithEvents tbxFirstName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tbxProductKeyCode As System.Windows.Forms.TextBox
    Friend WithEvents pnlButtons As System.Windows.Forms.Panel
    Friend WithEvents btnBack As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tbxVersion As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents rbtnEmailMe As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnHaveKey As System.Windows.Forms.RadioButton
    Friend WithEvents pnlConnections As System.Windows.Forms.Panel
    Friend WithEvents rbtnConn1 As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnConn2 As System.Windows.Forms.RadioButton
    Friend WithEvents lblConn2 As System.Windows.Forms.Label
    Friend WithEvents lblConn1 As System.Windows.Forms.Label
    Friend WithEvents lblConns As System.Windows.Forms.Label

End Class
End Namespace
