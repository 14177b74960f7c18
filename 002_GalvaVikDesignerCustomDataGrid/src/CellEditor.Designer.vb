<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CellEditor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim Document1 As ActiproSoftware.SyntaxEditor.Document
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CellEditor))
        Document1 = New ActiproSoftware.SyntaxEditor.Document()
        Me.DynamicSyntaxLanguage1 = New ActiproSoftware.SyntaxEditor.Addons.Dynamic.DynamicSyntaxLanguage(Me.components)
        Me.toolStrip = New System.Windows.Forms.ToolStrip()
        Me.fontFaceCB = New System.Windows.Forms.ToolStripComboBox()
        Me.fontSizeCB = New System.Windows.Forms.ToolStripComboBox()
        Me.widthCB = New System.Windows.Forms.ToolStripComboBox()
        Me.boldBtn = New System.Windows.Forms.ToolStripButton()
        Me.italicBtn = New System.Windows.Forms.ToolStripButton()
        Me.underlineBtn = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.fontColorBtn = New System.Windows.Forms.ToolStripSplitButton()
        Me.SetFontColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetFontColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.backColorBtn = New System.Windows.Forms.ToolStripSplitButton()
        Me.SetBackgroundColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetBackColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.leftJustifyBtn = New System.Windows.Forms.ToolStripButton()
        Me.centerJustifyBtn = New System.Windows.Forms.ToolStripButton()
        Me.rightJustifyBtn = New System.Windows.Forms.ToolStripButton()
        Me.justifyJustifyBtn = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.topJustifyBtn = New System.Windows.Forms.ToolStripButton()
        Me.middleJustifyBtn = New System.Windows.Forms.ToolStripButton()
        Me.bottomJustifyBtn = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.borderBtn = New System.Windows.Forms.ToolStripSplitButton()
        Me.resetBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.noBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.leftBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.topBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.rightBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.bottomBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.sidesBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.topBottomBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.allBorderMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.leftBorder2MI = New System.Windows.Forms.ToolStripMenuItem()
        Me.topBorder2MI = New System.Windows.Forms.ToolStripMenuItem()
        Me.rightBorder2MI = New System.Windows.Forms.ToolStripMenuItem()
        Me.bottomBorder2MI = New System.Windows.Forms.ToolStripMenuItem()
        Me.topBottomBorder2MI = New System.Windows.Forms.ToolStripMenuItem()
        Me.allBorder2MI = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.borderCustomMI = New System.Windows.Forms.ToolStripMenuItem()
        Me.borderColorBtn = New System.Windows.Forms.ToolStripSplitButton()
        Me.SetBorderColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetBorderColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnExpandCollapse = New System.Windows.Forms.ToolStripButton()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.editor = New ActiproSoftware.SyntaxEditor.SyntaxEditor()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cellAttributesTextLb = New System.Windows.Forms.Label()
        Me.sidesBorder2MI = New System.Windows.Forms.ToolStripMenuItem()
        Me.cellAttrTooltips = New System.Windows.Forms.ToolTip(Me.components)
        Me.toolStrip.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'DynamicSyntaxLanguage1
        '
        Me.DynamicSyntaxLanguage1.DefinitionXml = resources.GetString("DynamicSyntaxLanguage1.DefinitionXml")
        '
        'toolStrip
        '
        Me.toolStrip.Font = New System.Drawing.Font("Segoe UI", 8.25!)
        Me.toolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.fontFaceCB, Me.fontSizeCB, Me.widthCB, Me.boldBtn, Me.italicBtn, Me.underlineBtn, Me.ToolStripSeparator1, Me.fontColorBtn, Me.backColorBtn, Me.ToolStripSeparator2, Me.leftJustifyBtn, Me.centerJustifyBtn, Me.rightJustifyBtn, Me.justifyJustifyBtn, Me.ToolStripSeparator3, Me.topJustifyBtn, Me.middleJustifyBtn, Me.bottomJustifyBtn, Me.ToolStripSeparator4, Me.borderBtn, Me.borderColorBtn, Me.btnExpandCollapse})
        Me.toolStrip.Location = New System.Drawing.Point(0, 0)
        Me.toolStrip.Name = "toolStrip"
        Me.toolStrip.Size = New System.Drawing.Size(982, 25)
        Me.toolStrip.TabIndex = 0
        Me.toolStrip.Text = "ToolStrip1"
        '
        'fontFaceCB
        '
        Me.fontFaceCB.Items.AddRange(New Object() {"Default font type", "Arial", "Comic Sans MS", "Courier New", "Tahoma", "Times New Roman", "Verdana"})
        Me.fontFaceCB.Name = "fontFaceCB"
        Me.fontFaceCB.Size = New System.Drawing.Size(110, 25)
        Me.fontFaceCB.Text = "Default font type"
        Me.fontFaceCB.ToolTipText = "Font"
        '
        'fontSizeCB
        '
        Me.fontSizeCB.Items.AddRange(New Object() {"Default font size", "8pt", "9pt", "10pt", "11pt", "12pt", "14pt", "16pt", "18pt", "20pt", "22pt", "24pt", "26pt", "28pt", "36pt", "72pt"})
        Me.fontSizeCB.Name = "fontSizeCB"
        Me.fontSizeCB.Size = New System.Drawing.Size(110, 25)
        Me.fontSizeCB.Text = "Default font size"
        Me.fontSizeCB.ToolTipText = "Font Size"
        '
        'widthCB
        '
        Me.widthCB.Items.AddRange(New Object() {"Default width", "50px", "75px", "100px", "125px", "150px", "200px", "225px", "250px", "300px", "350px", "400px", "450px", "500px"})
        Me.widthCB.Name = "widthCB"
        Me.widthCB.Size = New System.Drawing.Size(95, 25)
        Me.widthCB.Text = "Default width"
        Me.widthCB.ToolTipText = "Width"
        '
        'boldBtn
        '
        Me.boldBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.boldBtn.Image = CType(resources.GetObject("boldBtn.Image"), System.Drawing.Image)
        Me.boldBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.boldBtn.Name = "boldBtn"
        Me.boldBtn.Size = New System.Drawing.Size(23, 22)
        Me.boldBtn.Text = "ToolStripButton1"
        Me.boldBtn.ToolTipText = "Bold"
        '
        'italicBtn
        '
        Me.italicBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.italicBtn.Image = CType(resources.GetObject("italicBtn.Image"), System.Drawing.Image)
        Me.italicBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.italicBtn.Name = "italicBtn"
        Me.italicBtn.Size = New System.Drawing.Size(23, 22)
        Me.italicBtn.Text = "ToolStripButton2"
        Me.italicBtn.ToolTipText = "Italic"
        '
        'underlineBtn
        '
        Me.underlineBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.underlineBtn.Image = CType(resources.GetObject("underlineBtn.Image"), System.Drawing.Image)
        Me.underlineBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.underlineBtn.Name = "underlineBtn"
        Me.underlineBtn.Size = New System.Drawing.Size(23, 22)
        Me.underlineBtn.Text = "ToolStripButton3"
        Me.underlineBtn.ToolTipText = "Underline"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'fontColorBtn
        '
        Me.fontColorBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.fontColorBtn.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetFontColorToolStripMenuItem, Me.ResetFontColorToolStripMenuItem})
        Me.fontColorBtn.Image = CType(resources.GetObject("fontColorBtn.Image"), System.Drawing.Image)
        Me.fontColorBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.fontColorBtn.Name = "fontColorBtn"
        Me.fontColorBtn.Size = New System.Drawing.Size(32, 22)
        Me.fontColorBtn.Text = "ToolStripButton4"
        Me.fontColorBtn.ToolTipText = "Font Color"
        '
        'SetFontColorToolStripMenuItem
        '
        Me.SetFontColorToolStripMenuItem.Name = "SetFontColorToolStripMenuItem"
        Me.SetFontColorToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.SetFontColorToolStripMenuItem.Text = "Set Font Color"
        '
        'ResetFontColorToolStripMenuItem
        '
        Me.ResetFontColorToolStripMenuItem.Name = "ResetFontColorToolStripMenuItem"
        Me.ResetFontColorToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.ResetFontColorToolStripMenuItem.Text = "Reset Font Color"
        '
        'backColorBtn
        '
        Me.backColorBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.backColorBtn.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetBackgroundColorToolStripMenuItem, Me.ResetBackColorToolStripMenuItem})
        Me.backColorBtn.Image = CType(resources.GetObject("backColorBtn.Image"), System.Drawing.Image)
        Me.backColorBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.backColorBtn.Name = "backColorBtn"
        Me.backColorBtn.Size = New System.Drawing.Size(32, 22)
        Me.backColorBtn.Text = "ToolStripButton5"
        Me.backColorBtn.ToolTipText = "Background Color"
        '
        'SetBackgroundColorToolStripMenuItem
        '
        Me.SetBackgroundColorToolStripMenuItem.Name = "SetBackgroundColorToolStripMenuItem"
        Me.SetBackgroundColorToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.SetBackgroundColorToolStripMenuItem.Text = "Set Background Color"
        '
        'ResetBackColorToolStripMenuItem
        '
        Me.ResetBackColorToolStripMenuItem.Name = "ResetBackColorToolStripMenuItem"
        Me.ResetBackColorToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.ResetBackColorToolStripMenuItem.Text = "Reset Background Color"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'leftJustifyBtn
        '
        Me.leftJustifyBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.leftJustifyBtn.Image = CType(resources.GetObject("leftJustifyBtn.Image"), System.Drawing.Image)
        Me.leftJustifyBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.leftJustifyBtn.Name = "leftJustifyBtn"
        Me.leftJustifyBtn.Size = New System.Drawing.Size(23, 22)
        Me.leftJustifyBtn.Text = "ToolStripButton1"
        Me.leftJustifyBtn.ToolTipText = "Align Text Left"
        '
        'centerJustifyBtn
        '
        Me.centerJustifyBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.centerJustifyBtn.Image = CType(resources.GetObject("centerJustifyBtn.Image"), System.Drawing.Image)
        Me.centerJustifyBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.centerJustifyBtn.Name = "centerJustifyBtn"
        Me.centerJustifyBtn.Size = New System.Drawing.Size(23, 22)
        Me.centerJustifyBtn.Text = "Center"
        '
        'rightJustifyBtn
        '
        Me.rightJustifyBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.rightJustifyBtn.Image = CType(resources.GetObject("rightJustifyBtn.Image"), System.Drawing.Image)
        Me.rightJustifyBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.rightJustifyBtn.Name = "rightJustifyBtn"
        Me.rightJustifyBtn.Size = New System.Drawing.Size(23, 22)
        Me.rightJustifyBtn.Text = "Align Text Right"
        '
        'justifyJustifyBtn
        '
        Me.justifyJustifyBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.justifyJustifyBtn.Image = CType(resources.GetObject("justifyJustifyBtn.Image"), System.Drawing.Image)
        Me.justifyJustifyBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.justifyJustifyBtn.Name = "justifyJustifyBtn"
        Me.justifyJustifyBtn.Size = New System.Drawing.Size(23, 22)
        Me.justifyJustifyBtn.Text = "Justify"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'topJustifyBtn
        '
        Me.topJustifyBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.topJustifyBtn.Image = CType(resources.GetObject("topJustifyBtn.Image"), System.Drawing.Image)
        Me.topJustifyBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.topJustifyBtn.Name = "topJustifyBtn"
        Me.topJustifyBtn.Size = New System.Drawing.Size(23, 22)
        Me.topJustifyBtn.Text = "Top Align"
        '
        'middleJustifyBtn
        '
        Me.middleJustifyBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.middleJustifyBtn.Image = CType(resources.GetObject("middleJustifyBtn.Image"), System.Drawing.Image)
        Me.middleJustifyBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.middleJustifyBtn.Name = "middleJustifyBtn"
        Me.middleJustifyBtn.Size = New System.Drawing.Size(23, 22)
        Me.middleJustifyBtn.Text = "Middle Align"
        '
        'bottomJustifyBtn
        '
        Me.bottomJustifyBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.bottomJustifyBtn.Image = CType(resources.GetObject("bottomJustifyBtn.Image"), System.Drawing.Image)
        Me.bottomJustifyBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.bottomJustifyBtn.Name = "bottomJustifyBtn"
        Me.bottomJustifyBtn.Size = New System.Drawing.Size(23, 22)
        Me.bottomJustifyBtn.Text = "Bottom Align"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'borderBtn
        '
        Me.borderBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.borderBtn.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.resetBorderMI, Me.noBorderMI, Me.ToolStripSeparator5, Me.leftBorderMI, Me.topBorderMI, Me.rightBorderMI, Me.bottomBorderMI, Me.sidesBorderMI, Me.topBottomBorderMI, Me.allBorderMI, Me.ToolStripSeparator6, Me.leftBorder2MI, Me.topBorder2MI, Me.rightBorder2MI, Me.bottomBorder2MI, Me.topBottomBorder2MI, Me.allBorder2MI, Me.ToolStripSeparator7, Me.borderCustomMI})
        Me.borderBtn.Image = CType(resources.GetObject("borderBtn.Image"), System.Drawing.Image)
        Me.borderBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.borderBtn.Name = "borderBtn"
        Me.borderBtn.Size = New System.Drawing.Size(32, 22)
        Me.borderBtn.Text = "ToolStripSplitButton1"
        Me.borderBtn.ToolTipText = "Border"
        '
        'resetBorderMI
        '
        Me.resetBorderMI.Image = CType(resources.GetObject("resetBorderMI.Image"), System.Drawing.Image)
        Me.resetBorderMI.Name = "resetBorderMI"
        Me.resetBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.resetBorderMI.Text = "Default"
        '
        'noBorderMI
        '
        Me.noBorderMI.Image = CType(resources.GetObject("noBorderMI.Image"), System.Drawing.Image)
        Me.noBorderMI.Name = "noBorderMI"
        Me.noBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.noBorderMI.Tag = "0px 0px 0px 0px"
        Me.noBorderMI.Text = "No Border"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(182, 6)
        '
        'leftBorderMI
        '
        Me.leftBorderMI.Image = CType(resources.GetObject("leftBorderMI.Image"), System.Drawing.Image)
        Me.leftBorderMI.Name = "leftBorderMI"
        Me.leftBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.leftBorderMI.Tag = "0px 0px 0px 1px"
        Me.leftBorderMI.Text = "1px - Left"
        '
        'topBorderMI
        '
        Me.topBorderMI.Image = CType(resources.GetObject("topBorderMI.Image"), System.Drawing.Image)
        Me.topBorderMI.Name = "topBorderMI"
        Me.topBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.topBorderMI.Tag = "1px 0px 0px 0px"
        Me.topBorderMI.Text = "1px - Top"
        '
        'rightBorderMI
        '
        Me.rightBorderMI.Image = CType(resources.GetObject("rightBorderMI.Image"), System.Drawing.Image)
        Me.rightBorderMI.Name = "rightBorderMI"
        Me.rightBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.rightBorderMI.Tag = "0px 1px 0px 0px"
        Me.rightBorderMI.Text = "1px - Right"
        '
        'bottomBorderMI
        '
        Me.bottomBorderMI.Image = CType(resources.GetObject("bottomBorderMI.Image"), System.Drawing.Image)
        Me.bottomBorderMI.Name = "bottomBorderMI"
        Me.bottomBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.bottomBorderMI.Tag = "0px 0px 1px 0px"
        Me.bottomBorderMI.Text = "1px - Bottom"
        '
        'sidesBorderMI
        '
        Me.sidesBorderMI.Image = CType(resources.GetObject("sidesBorderMI.Image"), System.Drawing.Image)
        Me.sidesBorderMI.Name = "sidesBorderMI"
        Me.sidesBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.sidesBorderMI.Tag = "0px 1px 0px 1px"
        Me.sidesBorderMI.Text = "1px - Sides"
        '
        'topBottomBorderMI
        '
        Me.topBottomBorderMI.Image = CType(resources.GetObject("topBottomBorderMI.Image"), System.Drawing.Image)
        Me.topBottomBorderMI.Name = "topBottomBorderMI"
        Me.topBottomBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.topBottomBorderMI.Tag = "1px 0px 1px 0px"
        Me.topBottomBorderMI.Text = "1px - Top and Bottom"
        '
        'allBorderMI
        '
        Me.allBorderMI.Image = CType(resources.GetObject("allBorderMI.Image"), System.Drawing.Image)
        Me.allBorderMI.Name = "allBorderMI"
        Me.allBorderMI.Size = New System.Drawing.Size(185, 22)
        Me.allBorderMI.Tag = "1px 1px 1px 1px"
        Me.allBorderMI.Text = "1px - All"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(182, 6)
        '
        'leftBorder2MI
        '
        Me.leftBorder2MI.Image = CType(resources.GetObject("leftBorder2MI.Image"), System.Drawing.Image)
        Me.leftBorder2MI.Name = "leftBorder2MI"
        Me.leftBorder2MI.Size = New System.Drawing.Size(185, 22)
        Me.leftBorder2MI.Tag = "0px 0px 0px 2px"
        Me.leftBorder2MI.Text = "2px - Left"
        '
        'topBorder2MI
        '
        Me.topBorder2MI.Image = CType(resources.GetObject("topBorder2MI.Image"), System.Drawing.Image)
        Me.topBorder2MI.Name = "topBorder2MI"
        Me.topBorder2MI.Size = New System.Drawing.Size(185, 22)
        Me.topBorder2MI.Tag = "2px 0px 0px 0px"
        Me.topBorder2MI.Text = "2px - Top"
        '
        'rightBorder2MI
        '
        Me.rightBorder2MI.Image = CType(resources.GetObject("rightBorder2MI.Image"), System.Drawing.Image)
        Me.rightBorder2MI.Name = "rightBorder2MI"
        Me.rightBorder2MI.Size = New System.Drawing.Size(185, 22)
        Me.rightBorder2MI.Tag = "0px 2px 0px 0px"
        Me.rightBorder2MI.Text = "2px - Right"
        '
        'bottomBorder2MI
        '
        Me.bottomBorder2MI.Image = CType(resources.GetObject("bottomBorder2MI.Image"), System.Drawing.Image)
        Me.bottomBorder2MI.Name = "bottomBorder2MI"
        Me.bottomBorder2MI.Size = New System.Drawing.Size(185, 22)
        Me.bottomBorder2MI.Tag = "0px 0px 2px 0px"
        Me.bottomBorder2MI.Text = "2px - Bottom"
        '
        'topBottomBorder2MI
        '
        Me.topBottomBorder2MI.Image = CType(resources.GetObject("topBottomBorder2MI.Image"), System.Drawing.Image)
        Me.topBottomBorder2MI.Name = "topBottomBorder2MI"
        Me.topBottomBorder2MI.Size = New System.Drawing.Size(185, 22)
        Me.topBottomBorder2MI.Tag = "2px 0px 2px 0px"
        Me.topBottomBorder2MI.Text = "2px - Top and Bottom"
        '
        'allBorder2MI
        '
        Me.allBorder2MI.Image = CType(resources.GetObject("allBorder2MI.Image"), System.Drawing.Image)
        Me.allBorder2MI.Name = "allBorder2MI"
        Me.allBorder2MI.Size = New System.Drawing.Size(185, 22)
        Me.allBorder2MI.Tag = "2px 2px 2px 2px"
        Me.allBorder2MI.Text = "2px - All"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        Me.ToolStripSeparator7.Size = New System.Drawing.Size(182, 6)
        '
        'borderCustomMI
        '
        Me.borderCustomMI.Image = CType(resources.GetObject("borderCustomMI.Image"), System.Drawing.Image)
        Me.borderCustomMI.Name = "borderCustomMI"
        Me.borderCustomMI.Size = New System.Drawing.Size(185, 22)
        Me.borderCustomMI.Text = "Custom..."
        '
        'borderColorBtn
        '
        Me.borderColorBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.borderColorBtn.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetBorderColorToolStripMenuItem, Me.ResetBorderColorToolStripMenuItem})
        Me.borderColorBtn.Image = CType(resources.GetObject("borderColorBtn.Image"), System.Drawing.Image)
        Me.borderColorBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.borderColorBtn.Name = "borderColorBtn"
        Me.borderColorBtn.Size = New System.Drawing.Size(32, 22)
        Me.borderColorBtn.Text = "ToolStripSplitButton1"
        Me.borderColorBtn.ToolTipText = "Border Color"
        '
        'SetBorderColorToolStripMenuItem
        '
        Me.SetBorderColorToolStripMenuItem.Name = "SetBorderColorToolStripMenuItem"
        Me.SetBorderColorToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.SetBorderColorToolStripMenuItem.Text = "Set Border Color"
        '
        'ResetBorderColorToolStripMenuItem
        '
        Me.ResetBorderColorToolStripMenuItem.Name = "ResetBorderColorToolStripMenuItem"
        Me.ResetBorderColorToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.ResetBorderColorToolStripMenuItem.Text = "Reset Border Color"
        '
        'btnExpandCollapse
        '
        Me.btnExpandCollapse.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnExpandCollapse.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnExpandCollapse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExpandCollapse.Name = "btnExpandCollapse"
        Me.btnExpandCollapse.Size = New System.Drawing.Size(23, 22)
        Me.btnExpandCollapse.ToolTipText = "Maximize / Restore"
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.editor)
        Me.Panel2.Controls.Add(Me.Panel1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 25)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(982, 318)
        Me.Panel2.TabIndex = 4
        '
        'editor
        '
        Me.editor.Dock = System.Windows.Forms.DockStyle.Fill
        Document1.Language = DynamicSyntaxLanguage1
        Me.editor.Document = Document1
        Me.editor.IndicatorMarginVisible = False
        Me.editor.Location = New System.Drawing.Point(0, 23)
        Me.editor.Name = "editor"
        Me.editor.ScrollBarType = ActiproSoftware.SyntaxEditor.ScrollBarType.None
        Me.editor.Size = New System.Drawing.Size(982, 295)
        Me.editor.TabIndex = 5
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cellAttributesTextLb)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(982, 23)
        Me.Panel1.TabIndex = 4
        '
        'cellAttributesTextLb
        '
        Me.cellAttributesTextLb.AutoSize = True
        Me.cellAttributesTextLb.Location = New System.Drawing.Point(10, 7)
        Me.cellAttributesTextLb.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
        Me.cellAttributesTextLb.Name = "cellAttributesTextLb"
        Me.cellAttributesTextLb.Size = New System.Drawing.Size(95, 13)
        Me.cellAttributesTextLb.TabIndex = 4
        Me.cellAttributesTextLb.Text = "Cell Attributes Text"
        '
        'sidesBorder2MI
        '
        Me.sidesBorder2MI.Image = CType(resources.GetObject("sidesBorder2MI.Image"), System.Drawing.Image)
        Me.sidesBorder2MI.Name = "sidesBorder2MI"
        Me.sidesBorder2MI.Size = New System.Drawing.Size(181, 22)
        Me.sidesBorder2MI.Tag = "0px 2px 0px 2px"
        Me.sidesBorder2MI.Text = "2px - Sides"
        '
        'CellEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.toolStrip)
        Me.Name = "CellEditor"
        Me.Size = New System.Drawing.Size(982, 343)
        Me.toolStrip.ResumeLayout(False)
        Me.toolStrip.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents toolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents boldBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents italicBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents underlineBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents fontFaceCB As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents fontSizeCB As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents leftJustifyBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents centerJustifyBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents rightJustifyBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents DynamicSyntaxLanguage1 As ActiproSoftware.SyntaxEditor.Addons.Dynamic.DynamicSyntaxLanguage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cellAttributesTextLb As System.Windows.Forms.Label
    Friend WithEvents justifyJustifyBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents topJustifyBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents middleJustifyBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents bottomJustifyBtn As System.Windows.Forms.ToolStripButton
    Private WithEvents editor As ActiproSoftware.SyntaxEditor.SyntaxEditor 'don't want others to be able to accidentally edit the text
    Friend WithEvents btnExpandCollapse As System.Windows.Forms.ToolStripButton
    Friend WithEvents fontColorBtn As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ResetFontColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents backColorBtn As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ResetBackColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetFontColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetBackgroundColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents widthCB As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents borderBtn As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents leftBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents topBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rightBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents bottomBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sidesBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents topBottomBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents allBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents borderColorBtn As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents SetBorderColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ResetBorderColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents resetBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents noBorderMI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents leftBorder2MI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents topBorder2MI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents rightBorder2MI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents bottomBorder2MI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents sidesBorder2MI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents topBottomBorder2MI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents allBorder2MI As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cellAttrTooltips As System.Windows.Forms.ToolTip
    Friend WithEvents borderCustomMI As System.Windows.Forms.ToolStripMenuItem
End Class
