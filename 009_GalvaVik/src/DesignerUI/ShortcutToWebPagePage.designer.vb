Imports GalvaVik.DesignerUI.AttributeBrowsing

Namespace DesignerUI
	Partial Class ShortcutToWebPagePage
		Inherits System.Windows.Forms.UserControl

		Friend WithEvents pnlMain As System.Windows.Forms.Panel

		Friend WithEvents ttpToolTip As System.Windows.Forms.ToolTip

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

		Friend WithEvents btnTutorial As Genghis.Windows.Forms.ThemedButton
		Friend WithEvents btnDocumentation As Genghis.Windows.Forms.ThemedButton
		Friend WithEvents btnCCW As Genghis.Windows.Forms.ThemedButton
		Friend WithEvents imglistTabImages As System.Windows.Forms.ImageList
		Friend WithEvents imgLock As System.Windows.Forms.PictureBox

		'NOTE: The following procedure is required by the Windows Form Designer
		'It can be modified using the Windows Form Designer.  
		'Do not modify it using the code editor.
		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Me.components = New System.ComponentModel.Container
			Dim componentResources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShortcutToWebPagePage))
			Me.pnlMain = New System.Windows.Forms.Panel
			Me.imgLock = New System.Windows.Forms.PictureBox
			Me.btnCCW = New Genghis.Windows.Forms.ThemedButton
			Me.btnDocumentation = New Genghis.Windows.Forms.ThemedButton
			Me.imglistTabImages = New System.Windows.Forms.ImageList(Me.components)
			Me.btnTutorial = New Genghis.Windows.Forms.ThemedButton
			Me.ttpToolTip = New System.Windows.Forms.ToolTip(Me.components)
			Me.pnlMain.SuspendLayout()
			CType(Me.imgLock, System.ComponentModel.ISupportInitialize).BeginInit()
			Me.SuspendLayout()
			'
			'pnlMain
			'
			Me.pnlMain.Controls.Add(Me.imgLock)
			Me.pnlMain.Controls.Add(Me.btnCCW)
			Me.pnlMain.Controls.Add(Me.btnDocumentation)
			Me.pnlMain.Controls.Add(Me.btnTutorial)
			Me.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill
			Me.pnlMain.Location = New System.Drawing.Point(0, 0)
			Me.pnlMain.Name = "pnlMain"
			Me.pnlMain.Size = New System.Drawing.Size(544, 28)
			Me.pnlMain.TabIndex = 0
			'
			'imgLock
			'
			Me.imgLock.Anchor = System.Windows.Forms.AnchorStyles.Right
			Me.imgLock.Image = CType(componentResources.GetObject("imgLock.Image"), System.Drawing.Image)
			Me.imgLock.Location = New System.Drawing.Point(448, 8)
			Me.imgLock.Name = "imgLock"
			Me.imgLock.Size = New System.Drawing.Size(16, 16)
			Me.imgLock.TabIndex = 11
			Me.imgLock.TabStop = False
			'
			'btnCCW
			'
			Me.btnCCW.Anchor = System.Windows.Forms.AnchorStyles.Right
			Me.btnCCW.BackColor = System.Drawing.SystemColors.Control
			Me.btnCCW.Image = CType(componentResources.GetObject("btnCCW.Image"), System.Drawing.Image)
			Me.btnCCW.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
			Me.btnCCW.Location = New System.Drawing.Point(414, 3)
			Me.btnCCW.Name = "btnCCW"
			Me.btnCCW.Size = New System.Drawing.Size(125, 23)
			Me.btnCCW.TabIndex = 10
			Me.btnCCW.Text = "Examples..."
			Me.btnCCW.UseVisualStyleBackColor = False
			'
			'btnDocumentation
			'
			Me.btnDocumentation.Anchor = System.Windows.Forms.AnchorStyles.Left
			Me.btnDocumentation.BackColor = System.Drawing.SystemColors.Control
			Me.btnDocumentation.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
			Me.btnDocumentation.ImageIndex = 2
			Me.btnDocumentation.ImageList = Me.imglistTabImages
			Me.btnDocumentation.Location = New System.Drawing.Point(0, 2)
			Me.btnDocumentation.Name = "btnDocumentation"
			Me.btnDocumentation.Size = New System.Drawing.Size(180, 23)
			Me.btnDocumentation.TabIndex = 9
			Me.btnDocumentation.Text = "Code Documentation..."
			Me.btnDocumentation.UseVisualStyleBackColor = False
			Me.btnDocumentation.Visible = False
			'
			'imglistTabImages
			'
			Me.imglistTabImages.ImageStream = CType(componentResources.GetObject("imglistTabImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
			Me.imglistTabImages.TransparentColor = System.Drawing.Color.Transparent
			Me.imglistTabImages.Images.SetKeyName(0, "")
			Me.imglistTabImages.Images.SetKeyName(1, "")
			Me.imglistTabImages.Images.SetKeyName(2, "")
			'
			'btnTutorial
			'
			Me.btnTutorial.Anchor = System.Windows.Forms.AnchorStyles.Left
			Me.btnTutorial.BackColor = System.Drawing.SystemColors.Control
			Me.btnTutorial.Image = CType(componentResources.GetObject("btnTutorial.Image"), System.Drawing.Image)
			Me.btnTutorial.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
			Me.btnTutorial.Location = New System.Drawing.Point(0, 2)
			Me.btnTutorial.Name = "btnTutorial"
			Me.btnTutorial.Size = New System.Drawing.Size(125, 23)
			Me.btnTutorial.TabIndex = 7
			Me.btnTutorial.Text = "Tutorial..."
			Me.btnTutorial.UseVisualStyleBackColor = False
			'
			'ShortcutToWebPagePage
			'
			Me.Controls.Add(Me.pnlMain)
			Me.Name = "ShortcutToWebPagePage"
			Me.Size = New System.Drawing.Size(544, 28)
			Me.pnlMain.ResumeLayout(False)
			CType(Me.imgLock, System.ComponentModel.ISupportInitialize).EndInit()
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
