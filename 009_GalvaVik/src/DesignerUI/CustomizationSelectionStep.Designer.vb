Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
Partial Class CustomizationSelectionStep
    Inherits CustomizationWizardBaseStep

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.   
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim CustomizationSelectionStepDocument As ActiproSoftware.SyntaxEditor.Document = New ActiproSoftware.SyntaxEditor.Document()
        Me.pnlMainPanel = New System.Windows.Forms.Panel()
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.pnlDescriptionPanel = New System.Windows.Forms.Panel()
        Me.tabCutomizationInfo = New Crownwood.DotNetMagic.Controls.TabControl()
        Me.tabpageDescription = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabpagePreview = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.custSelectionStepSyntaxEditor = New ActiproSoftware.SyntaxEditor.SyntaxEditor()
        Me.pnlTreePanel = New System.Windows.Forms.Panel()
        Me.toggleTree = New System.Windows.Forms.Button()
        Me.showAll = New System.Windows.Forms.Button()
        Me.tvCustomizationTree = New System.Windows.Forms.TreeView()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.pnlStepDescription.SuspendLayout()
        Me.pnlMainPanel.SuspendLayout()
        Me.pnlDescriptionPanel.SuspendLayout()
        Me.tabCutomizationInfo.SuspendLayout()
        Me.tabpagePreview.SuspendLayout()
        Me.pnlTreePanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Text = "Select the code customization to add"
        '
        'pnlMainPanel
        '
        Me.pnlMainPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.pnlMainPanel.Controls.Add(Me.Splitter1)
        Me.pnlMainPanel.Controls.Add(Me.pnlDescriptionPanel)
        Me.pnlMainPanel.Controls.Add(Me.pnlTreePanel)
        Me.pnlMainPanel.Location = New System.Drawing.Point(0, 34)
        Me.pnlMainPanel.Name = "pnlMainPanel"
        Me.pnlMainPanel.Size = New System.Drawing.Size(648, 476)
        Me.pnlMainPanel.TabIndex = 7
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(250, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 476)
        Me.Splitter1.TabIndex = 7
        Me.Splitter1.TabStop = False
        '
        'pnlDescriptionPanel
        '
        Me.pnlDescriptionPanel.Controls.Add(Me.tabCutomizationInfo)
        Me.pnlDescriptionPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlDescriptionPanel.Location = New System.Drawing.Point(250, 0)
        Me.pnlDescriptionPanel.Name = "pnlDescriptionPanel"
        Me.pnlDescriptionPanel.Size = New System.Drawing.Size(398, 476)
        Me.pnlDescriptionPanel.TabIndex = 6
        '
        'tabCutomizationInfo
        '
        Me.tabCutomizationInfo.AllowDragReorder = False
        Me.tabCutomizationInfo.BoldSelectedPage = True
        Me.tabCutomizationInfo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabCutomizationInfo.IDEPixelArea = False
        Me.tabCutomizationInfo.Location = New System.Drawing.Point(0, 0)
        Me.tabCutomizationInfo.Name = "tabCutomizationInfo"
        Me.tabCutomizationInfo.OfficeDockSides = False
        Me.tabCutomizationInfo.PositionTop = True
        Me.tabCutomizationInfo.SelectedIndex = 0
        Me.tabCutomizationInfo.ShowDropSelect = False
        Me.tabCutomizationInfo.Size = New System.Drawing.Size(398, 476)
        Me.tabCutomizationInfo.Style = Crownwood.DotNetMagic.Common.VisualStyle.IDE
        Me.tabCutomizationInfo.TabIndex = 3
        Me.tabCutomizationInfo.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.tabpageDescription, Me.tabpagePreview})
        Me.tabCutomizationInfo.TextTips = True
        '
        'tabpageDescription
        '
        Me.tabpageDescription.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageDescription.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageDescription.InactiveTextColor = System.Drawing.Color.Black
        Me.tabpageDescription.Location = New System.Drawing.Point(1, 24)
        Me.tabpageDescription.Name = "tabpageDescription"
        Me.tabpageDescription.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpageDescription.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpageDescription.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpageDescription.Size = New System.Drawing.Size(396, 451)
        Me.tabpageDescription.TabIndex = 0
        Me.tabpageDescription.Text = "Description"
        Me.tabpageDescription.Title = "Description"
        Me.tabpageDescription.ToolTip = "Page"
        '
        'tabpagePreview
        '
        Me.tabpagePreview.Controls.Add(Me.custSelectionStepSyntaxEditor)
        Me.tabpagePreview.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpagePreview.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpagePreview.InactiveTextColor = System.Drawing.Color.Black
        Me.tabpagePreview.Location = New System.Drawing.Point(1, 24)
        Me.tabpagePreview.Name = "tabpagePreview"
        Me.tabpagePreview.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpagePreview.Selected = False
        Me.tabpagePreview.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpagePreview.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpagePreview.Size = New System.Drawing.Size(396, 451)
        Me.tabpagePreview.TabIndex = 1
        Me.tabpagePreview.Text = "Code Preview"
        Me.tabpagePreview.Title = "Preview"
        Me.tabpagePreview.ToolTip = "Page"
        '
        'custSelectionStepSyntaxEditor
        '
        Me.custSelectionStepSyntaxEditor.Dock = System.Windows.Forms.DockStyle.Fill
        CustomizationSelectionStepDocument.ReadOnly = True
        Me.custSelectionStepSyntaxEditor.Document = CustomizationSelectionStepDocument
        Me.custSelectionStepSyntaxEditor.Location = New System.Drawing.Point(0, 0)
        Me.custSelectionStepSyntaxEditor.Name = "custSelectionStepSyntaxEditor"
        Me.custSelectionStepSyntaxEditor.Size = New System.Drawing.Size(396, 451)
        Me.custSelectionStepSyntaxEditor.TabIndex = 0
        '
        'pnlTreePanel
        '
        Me.pnlTreePanel.Controls.Add(Me.toggleTree)
        Me.pnlTreePanel.Controls.Add(Me.showAll)
        Me.pnlTreePanel.Controls.Add(Me.tvCustomizationTree)
        Me.pnlTreePanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.pnlTreePanel.Location = New System.Drawing.Point(0, 0)
        Me.pnlTreePanel.Name = "pnlTreePanel"
        Me.pnlTreePanel.Size = New System.Drawing.Size(250, 476)
        Me.pnlTreePanel.TabIndex = 5
        '
        'toggleTree
        '
        Me.toggleTree.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.toggleTree.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.toggleTree.Location = New System.Drawing.Point(80, 454)
        Me.toggleTree.Name = "toggleTree"
        Me.toggleTree.Size = New System.Drawing.Size(100, 23)
        Me.toggleTree.TabIndex = 4
        Me.toggleTree.Text = "Collapse Tree"
        '
        'showAll
        '
        Me.showAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.showAll.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.showAll.Location = New System.Drawing.Point(0, 454)
        Me.showAll.Name = "showAll"
        Me.showAll.Size = New System.Drawing.Size(75, 23)
        Me.showAll.TabIndex = 3
        Me.showAll.Text = "Show All"
        Me.ToolTip1.SetToolTip(Me.showAll, "Click to see all the code customizations")
        '
        'tvCustomizationTree
        '
        Me.tvCustomizationTree.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvCustomizationTree.HideSelection = False
        Me.tvCustomizationTree.Location = New System.Drawing.Point(0, 2)
        Me.tvCustomizationTree.Name = "tvCustomizationTree"
        Me.tvCustomizationTree.Size = New System.Drawing.Size(250, 451)
        Me.tvCustomizationTree.TabIndex = 2
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnPrint.Location = New System.Drawing.Point(526, 33)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(120, 20)
        Me.btnPrint.TabIndex = 27
        Me.btnPrint.Text = "Print Description..."
        '
        'CustomizationSelectionStep
        '
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.pnlMainPanel)
        Me.Name = "CustomizationSelectionStep"
        Me.NextStep = "CustomizationParameterSubstitutionStep"
        Me.PreviousStep = "CustomizationIntroductionStep"
        Me.Size = New System.Drawing.Size(648, 510)
        Me.StepDescription = "Select the code customization to add"
        Me.Controls.SetChildIndex(Me.pnlMainPanel, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.btnPrint, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        Me.pnlMainPanel.ResumeLayout(False)
        Me.pnlDescriptionPanel.ResumeLayout(False)
        Me.tabCutomizationInfo.ResumeLayout(False)
        Me.tabpagePreview.ResumeLayout(False)
        Me.pnlTreePanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

    'CustomizationSelectionStep overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents pnlMainPanel As System.Windows.Forms.Panel
    Friend WithEvents pnlTreePanel As System.Windows.Forms.Panel
    Friend WithEvents tvCustomizationTree As System.Windows.Forms.TreeView
    Friend WithEvents pnlDescriptionPanel As System.Windows.Forms.Panel
    Friend WithEvents tabCutomizationInfo As Crownwood.DotNetMagic.Controls.TabControl
    Friend WithEvents tabpageDescription As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents tabpagePreview As Crownwood.DotNetMagic.Controls.TabPage
    Friend WithEvents custSelectionStepSyntaxEditor As ActiproSoftware.SyntaxEditor.SyntaxEditor
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents btnPrint As System.Windows.Forms.Button
    Friend WithEvents showAll As System.Windows.Forms.Button
    Friend WithEvents toggleTree As System.Windows.Forms.Button
End Class
End Namespace
