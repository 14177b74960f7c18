Namespace Designer
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CodeTabs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CodeTabs))
        Me.proformaPnl = New System.Windows.Forms.Panel
        Me.noSelectionPnl = New System.Windows.Forms.Panel
        Me.tpgCodeEditorTab = New Crownwood.DotNetMagic.Controls.TabPage
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lnklblBuildNow = New System.Windows.Forms.LinkLabel
        Me.lblUnbuiltApp = New System.Windows.Forms.Label
        Me.codeEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor
        Me.toolStrip = New System.Windows.Forms.ToolStrip
        Me.btnCode = New System.Windows.Forms.ToolStripButton
        Me.btnExpandCollapse = New System.Windows.Forms.ToolStripButton
        Me.btnLaunchDocs = New System.Windows.Forms.ToolStripButton
        Me.btnDoc = New System.Windows.Forms.ToolStripButton
        Me.splitter = New System.Windows.Forms.Splitter
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.btnReset = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.lblDescription = New System.Windows.Forms.ToolStripLabel
        Me.brwDocWindow = New AxSHDocVw.AxWebBrowser
        Me.methodTree = New Crownwood.DotNetMagic.Controls.TreeControl
        Me.splitter.SuspendLayout()
        Me.methodTree.SuspendLayout()
        Me.tpgCodeEditorTab.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.toolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MethodTree
        '
        Me.methodTree.Dock = System.Windows.Forms.DockStyle.Left
        Me.methodTree.Location = New System.Drawing.Point(0, 10)
        Me.methodTree.Size = New System.Drawing.Size(182, 125)
        Me.methodTree.MinimumSize = New System.Drawing.Size(53, 100)
        Me.methodTree.Name = "MethodTree"
        Me.methodTree.BorderStyle = Crownwood.DotNetMagic.Controls.TreeBorderStyle.None
        Me.methodTree.Indicators = Crownwood.DotNetMagic.Controls.Indicators.None
        Me.methodTree.SelectedNoFocusBackColor = Me.methodTree.SelectedBackColor
        Me.methodTree.LineVisibility = Crownwood.DotNetMagic.Controls.LineBoxVisibility.Nowhere
        Me.methodTree.LineWidth = 0
        Me.methodTree.AutoEdit = False
        Me.methodTree.Tooltips = True
        Me.methodTree.VerticalScrollbar = Crownwood.DotNetMagic.Controls.ScrollVisibility.WhenNeeded
        Me._Section1_Method_Code_Table = New System.Collections.Hashtable(15, 0.5)
        Me._Section2_Method_Code_Table = New System.Collections.Hashtable(15, 0.5)
        Me._docLink_Table = New System.Collections.Hashtable(15, 0.5)
        Me._document_Table = New System.Collections.Hashtable(15, 0.5)
        '
        'tpgCodeEditorTab
        '
        Me.tpgCodeEditorTab.Controls.Add(Me.Panel1)
        Me.tpgCodeEditorTab.Controls.Add(Me.splitter)
        Me.tpgCodeEditorTab.Controls.Add(Me.toolStrip)
        Me.tpgCodeEditorTab.Controls.Add(Me.methodTree)
        Me.tpgCodeEditorTab.Dock = System.Windows.Forms.DockStyle.Right
        Me.tpgCodeEditorTab.InactiveBackColor = System.Drawing.Color.Khaki
        Me.tpgCodeEditorTab.InactiveTextBackColor = System.Drawing.Color.Empty
        Me.tpgCodeEditorTab.InactiveTextColor = System.Drawing.Color.Empty
        Me.tpgCodeEditorTab.Location = New System.Drawing.Point(100, 0)
        Me.tpgCodeEditorTab.Name = "tpgCodeEditorTab"
        Me.tpgCodeEditorTab.SelectBackColor = System.Drawing.Color.White
        Me.tpgCodeEditorTab.Selected = False
        Me.tpgCodeEditorTab.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tpgCodeEditorTab.SelectTextColor = System.Drawing.Color.Empty
        Me.tpgCodeEditorTab.Size = New System.Drawing.Size(150, 150)
        Me.tpgCodeEditorTab.TabIndex = 5
        Me.tpgCodeEditorTab.Title = "Code"
        Me.tpgCodeEditorTab.ToolTip = "Tag editor"
        '
        'splitter
        '
        Me.splitter.Dock = System.Windows.Forms.DockStyle.Left
        Me.splitter.Location = New System.Drawing.Point(167, 0)
        Me.splitter.Name = "splitter"
        Me.splitter.Size = New System.Drawing.Size(4, 300)
        Me.splitter.TabIndex = 18
        Me.splitter.TabStop = False
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Panel1.Controls.Add(Me.brwDocWindow)
        Me.Panel1.Controls.Add(Me.codeEditor)
        Me.Panel1.Controls.Add(Me.lblUnbuiltApp)
        Me.Panel1.Controls.Add(Me.lnklblBuildNow)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 25)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(150, 125)
        Me.Panel1.TabIndex = 3
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.None
        '
        'lnklblBuildNow
        '
        Me.lnklblBuildNow.AutoSize = True
        Me.lnklblBuildNow.Location = New System.Drawing.Point(3, 34)
        Me.lnklblBuildNow.Name = "lnklblBuildNow"
        Me.lnklblBuildNow.Size = New System.Drawing.Size(70, 13)
        Me.lnklblBuildNow.TabIndex = 9
        Me.lnklblBuildNow.TabStop = True
        Me.lnklblBuildNow.Text = "Build it now..."
        '
        'lblUnbuiltApp
        '
        Me.lblUnbuiltApp.AutoSize = True
        Me.lblUnbuiltApp.Location = New System.Drawing.Point(3, 11)
        Me.lblUnbuiltApp.Name = "lblUnbuiltApp"
        Me.lblUnbuiltApp.Size = New System.Drawing.Size(368, 13)
        Me.lblUnbuiltApp.TabIndex = 8
        Me.lblUnbuiltApp.Text = "This function does not exist.  It may not be applicable to this control, or may r" & _
            "equire the application to be re-built."
        '
        'codeEditor
        '
        Me.codeEditor.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.codeEditor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.codeEditor.IndicatorMarginVisible = False
        Me.codeEditor.Location = New System.Drawing.Point(200, 0)
        Me.codeEditor.Name = "codeEditor"
        Me.codeEditor.ScrollBarType = ActiproSoftware.SyntaxEditor.ScrollBarType.DotNetMagic
        Me.codeEditor.Size = New System.Drawing.Size(350, 125)
        Me.codeEditor.TabIndex = 6
        Me.codeEditor.Visible = False
        '
        'toolStrip
        '
        Me.toolStrip.Dock = System.Windows.Forms.DockStyle.Top
        Me.toolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnCode, Me.btnDoc, Me.ToolStripSeparator1, Me.btnLaunchDocs, Me.btnReset, Me.ToolStripSeparator2, Me.lblDescription, Me.btnExpandCollapse})
        Me.toolStrip.Location = New System.Drawing.Point(200, 0)
        Me.toolStrip.Name = "toolStrip"
        Me.toolStrip.Size = New System.Drawing.Size(150, 25)
        Me.toolStrip.TabIndex = 2
        Me.toolStrip.Text = "ToolStrip1"
        '
        'btnCode
        '
        Me.btnCode.Image = GalvaVik.DesignerUI.Main.MainForm.Instance.GetSubImage(std16, 47, New System.Drawing.Size(16, 16))
        Me.btnCode.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnCode.Name = "btnCode"
        Me.btnCode.Size = New System.Drawing.Size(52, 22)
        Me.btnCode.Text = "Code"
        '
        'btnDoc
        '
        Me.btnDoc.Image = GalvaVik.DesignerUI.Main.MainForm.Instance.GetSubImage(std16, 48, New System.Drawing.Size(16, 16))
        Me.btnDoc.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnDoc.Name = "btnDoc"
        Me.btnDoc.Size = New System.Drawing.Size(50, 22)
        Me.btnDoc.Text = "Docs"
        Me.btnDoc.ToolTipText = "Docs"
        '
        'btnLaunchDocs
        '
        Me.btnLaunchDocs.Image = GalvaVik.DesignerUI.Main.MainForm.LoadImageResource("LaunchDoc.gif")
        Me.btnLaunchDocs.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnLaunchDocs.Name = "btnLaunchDocs"
        Me.btnLaunchDocs.Size = New System.Drawing.Size(50, 22)
        Me.btnLaunchDocs.Text = "Open"
        Me.btnLaunchDocs.ToolTipText = "Open in Browser"
        '
        'btnExpandCollapse
        '
        Me.btnExpandCollapse.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnExpandCollapse.Name = "btnDoc"
        Me.btnExpandCollapse.Size = New System.Drawing.Size(50, 22)
        Me.btnExpandCollapse.ToolTipText = "Maximize / Restore"
        Me.btnExpandCollapse.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'btnReset
        '
        Me.btnReset.Enabled = False
        Me.btnReset.Image = GalvaVik.DesignerUI.Main.MainForm.Instance.GetSubImage(std16, 62, New System.Drawing.Size(16, 16))
        Me.btnReset.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(55, 20)
        Me.btnReset.Text = "&Restore..."
        Me.btnReset.ToolTipText = "Restore code to original version"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 6)
        '
        'lblDescription
        '
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(102, 13)
        Me.lblDescription.Text = "Help text goes here"
        Me.lblDescription.Visible = True
        Me.lblDescription.AutoSize = True
        '
        'brwDocWindow
        '
        Me.brwDocWindow.Dock = System.Windows.Forms.DockStyle.Fill
        Me.brwDocWindow.Location = New System.Drawing.Point(200, 0)
        Me.brwDocWindow.MinimumSize = New System.Drawing.Size(20, 20)
        Me.brwDocWindow.Name = "brwDocWindow"
        Me.brwDocWindow.Size = New System.Drawing.Size(150, 125)
        Me.brwDocWindow.TabIndex = 7
        Me.brwDocWindow.Visible = False
        '
        'CodeTabs
        '
        Me.lblUnbuiltApp.Visible = False  'set through code
        Me.lnklblBuildNow.Visible = False  'set through code

        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tpgCodeEditorTab)
        Me.Name = "CodeTabs"

        'proformaPnl
        '
        Me.proformaPnl.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'proformaLbl
        '
        Me.proformaLbl = New System.Windows.Forms.LinkLabel
        Me.proformaLbl.Text = "This page was created by an earlier version of Contoso Page Builder.  The Code tab" & _
            " is not available until the page is recreated in the current version of Contoso" & _
            " Page Builder.  " & vbCrLf & "Click here to recreate the page."
        Me.proformaLbl.Links.Add(Me.proformaLbl.Text.Length - 26, 4, Nothing)
        Me.proformaLbl.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'proformaPnl
        '
        Me.proformaPnl.Controls.Add(Me.proformaLbl)
        Me.tpgCodeEditorTab.Controls.Add(Me.proformaPnl)

        'noSelectionPnl
        '
        Me.noSelectionPnl.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'noSelectionLbl
        '
        Me.noSelectionLbl = New System.Windows.Forms.Label
        Me.noSelectionLbl.Text = "There is no control selected or the selected control has no code methods."
        Me.noSelectionLbl.Dock = System.Windows.Forms.DockStyle.Fill
        '
        'noSelectionPnl
        '
        Me.noSelectionPnl.Controls.Add(Me.noSelectionLbl)
        Me.tpgCodeEditorTab.Controls.Add(Me.noSelectionPnl)


        Me.splitter.ResumeLayout(False)
        Me.methodTree.ResumeLayout(False)
        Me.methodTree.PerformLayout()
        Me.tpgCodeEditorTab.ResumeLayout(False)
        Me.tpgCodeEditorTab.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.toolStrip.ResumeLayout(False)
        Me.toolStrip.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents proformaPnl As System.Windows.Forms.Panel
    Friend WithEvents proformaLbl As System.Windows.Forms.LinkLabel
    Friend WithEvents noSelectionPnl As System.Windows.Forms.Panel
    Friend WithEvents noSelectionLbl As System.Windows.Forms.Label
    Friend WithEvents tpgCodeEditorTab As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents toolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents btnReset As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents codeEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents btnCode As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnLaunchDocs As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnExpandCollapse As System.Windows.Forms.ToolStripButton
    Friend WithEvents lblDescription As System.Windows.Forms.ToolStripLabel
    Friend WithEvents btnDoc As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents splitter As System.Windows.Forms.Splitter
    Friend WithEvents brwDocWindow As AxSHDocVw.AxWebBrowser
    Friend WithEvents lblUnbuiltApp As System.Windows.Forms.Label
    Friend WithEvents lnklblBuildNow As System.Windows.Forms.LinkLabel
    Friend WithEvents methodTree As Crownwood.DotNetMagic.Controls.TreeControl
End Class
End Namespace
