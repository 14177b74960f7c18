' Builds the binding wizard dialog (a tree on the left, a splitter, a tabbed editing panel and a
' bottom button strip) and provides its entry points. The path overload of Open wraps a layout
' file in a temporary tree node and hands it to the node overload. The node overload copies the
' current state's component definition, sets the binding mode, runs Initialize, shows the tree,
' loads settings and shows the form modally. Small helpers convert sizes between tree-showing and
' tree-hidden widths, set the conversion flags and read layout HTML.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports Crownwood.DotNetMagic.Controls

Namespace DesignerUI
Partial Friend Class BindingWizard
    Inherits System.Windows.Forms.Form

    'tree widths

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BindingWizard))
        Me.treeBinderMain = New GalvaVik.DesignerUI.BinderTreeView()
        Me.splitBinderMain = New System.Windows.Forms.Splitter()
        Me.pnlBinderMain = New System.Windows.Forms.Panel()
        Me.pnlTagText = New System.Windows.Forms.Panel()
        Me.lblGenTagText = New System.Windows.Forms.Label()
        Me.tabctrlBinderMain = New Crownwood.DotNetMagic.Controls.TabControl()
        Me.tabpageStyles = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabpageControlType = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabpageInitialize = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabpageBindings = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.tabpageSecurity = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.usrSecurityBinder = New GalvaVik.DesignerUI.SecurityBinder()
        Me.tabpageProperties = New Crownwood.DotNetMagic.Controls.TabPage()
        Me.usrPropertiesBinder = New GalvaVik.DesignerUI.PropertiesBinder()
        Me.pnlButtons = New System.Windows.Forms.Panel()
        Me.btnVideo = New System.Windows.Forms.Button()
        Me.btnBasicAdvanced = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnUnbindTag = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlBinderMain.SuspendLayout()
        Me.pnlTagText.SuspendLayout()
        Me.tabctrlBinderMain.SuspendLayout()
        Me.tabpageSecurity.SuspendLayout()
        Me.tabpageProperties.SuspendLayout()
        Me.pnlButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'treeBinderMain
        '
        Me.treeBinderMain.Dock = System.Windows.Forms.DockStyle.Left
        Me.treeBinderMain.HideSelection = False
        Me.treeBinderMain.Location = New System.Drawing.Point(0, 0)
        Me.treeBinderMain.Name = "treeBinderMain"
        Me.treeBinderMain.Size = New System.Drawing.Size(200, 550)
        Me.treeBinderMain.SuppressAfterSelectProcessing = False
        Me.treeBinderMain.TabIndex = 0
        '
        'splitBinderMain
        '
        Me.splitBinderMain.Location = New System.Drawing.Point(200, 0)
        Me.splitBinderMain.Name = "splitBinderMain"
        Me.splitBinderMain.Size = New System.Drawing.Size(3, 550)
        Me.splitBinderMain.TabIndex = 1
        Me.splitBinderMain.TabStop = False
        '
        'pnlBinderMain
        '
        Me.pnlBinderMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(247, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(233, Byte), Integer))
        Me.pnlBinderMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlBinderMain.Controls.Add(Me.pnlTagText)
        Me.pnlBinderMain.Controls.Add(Me.tabctrlBinderMain)
        Me.pnlBinderMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlBinderMain.Location = New System.Drawing.Point(203, 0)
        Me.pnlBinderMain.Name = "pnlBinderMain"
        Me.pnlBinderMain.Size = New System.Drawing.Size(597, 550)
        Me.pnlBinderMain.TabIndex = 2
        '
        'pnlTagText
        '
        Me.pnlTagText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTagText.BackColor = System.Drawing.SystemColors.Control
        Me.pnlTagText.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTagText.Controls.Add(Me.lblGenTagText)
        Me.pnlTagText.Location = New System.Drawing.Point(-1, 526)
        Me.pnlTagText.Name = "pnlTagText"
        Me.pnlTagText.Size = New System.Drawing.Size(595, 23)
        Me.pnlTagText.TabIndex = 1
        '
        'lblGenTagText
        '
        Me.lblGenTagText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblGenTagText.AutoSize = True
        Me.lblGenTagText.BackColor = System.Drawing.SystemColors.Control
        Me.lblGenTagText.Location = New System.Drawing.Point(0, 0)
        Me.lblGenTagText.Name = "lblGenTagText"
        Me.lblGenTagText.Size = New System.Drawing.Size(0, 13)
        Me.lblGenTagText.TabIndex = 2
        Me.lblGenTagText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabctrlBinderMain
        '
        Me.tabctrlBinderMain.AllowDragReorder = False
        Me.tabctrlBinderMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tabctrlBinderMain.AutoScroll = True
        Me.tabctrlBinderMain.BoldSelectedPage = True
        Me.tabctrlBinderMain.HideTabsMode = Crownwood.DotNetMagic.Controls.HideTabsModes.HideUsingLogic
        Me.tabctrlBinderMain.IDEPixelArea = False
        Me.tabctrlBinderMain.InsetBorderPagesOnly = True
        Me.tabctrlBinderMain.InsetPlain = False
        Me.tabctrlBinderMain.Location = New System.Drawing.Point(0, 0)
        Me.tabctrlBinderMain.Name = "tabctrlBinderMain"
        Me.tabctrlBinderMain.OfficeDockSides = False
        Me.tabctrlBinderMain.PositionTop = True
        Me.tabctrlBinderMain.SelectedIndex = 0
        Me.tabctrlBinderMain.Size = New System.Drawing.Size(593, 527)
        Me.tabctrlBinderMain.Style = Crownwood.DotNetMagic.Common.VisualStyle.Office2003
        Me.tabctrlBinderMain.TabIndex = 0
        Me.tabctrlBinderMain.TabPages.AddRange(New Crownwood.DotNetMagic.Controls.TabPage() {Me.tabpageControlType, Me.tabpageStyles, Me.tabpageInitialize, Me.tabpageBindings, Me.tabpageSecurity, Me.tabpageProperties})
        Me.tabctrlBinderMain.TextTips = True
        '
        'tabpageStyles
        '
        Me.tabpageStyles.AutoScroll = True
        Me.tabpageStyles.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageStyles.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageStyles.InactiveTextColor = System.Drawing.Color.Black
        Me.tabpageStyles.Location = New System.Drawing.Point(0, 25)
        Me.tabpageStyles.Name = "tabpageStyles"
        Me.tabpageStyles.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpageStyles.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpageStyles.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpageStyles.Size = New System.Drawing.Size(593, 502)
        Me.tabpageStyles.TabIndex = 6
        Me.tabpageStyles.Title = "Display"
        Me.tabpageStyles.ToolTip = "Page"
        Me.tabpageStyles.Visible = False
        '
        'tabpageControlType
        '
        Me.tabpageControlType.AutoScroll = True
        Me.tabpageControlType.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageControlType.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageControlType.InactiveTextColor = System.Drawing.Color.Black
        Me.tabpageControlType.Location = New System.Drawing.Point(0, 25)
        Me.tabpageControlType.Name = "tabpageControlType"
        Me.tabpageControlType.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpageControlType.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpageControlType.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpageControlType.Size = New System.Drawing.Size(593, 502)
        Me.tabpageControlType.TabIndex = 5
        Me.tabpageControlType.Title = "Control Type"
        Me.tabpageControlType.ToolTip = "Page"
        Me.tabpageControlType.Visible = False
        '
        'tabpageInitialize
        '
        Me.tabpageInitialize.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageInitialize.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageInitialize.InactiveTextColor = System.Drawing.Color.Black
        Me.tabpageInitialize.Location = New System.Drawing.Point(0, 25)
        Me.tabpageInitialize.Name = "tabpageInitialize"
        Me.tabpageInitialize.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpageInitialize.Selected = False
        Me.tabpageInitialize.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpageInitialize.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpageInitialize.Size = New System.Drawing.Size(593, 502)
        Me.tabpageInitialize.TabIndex = 7
        Me.tabpageInitialize.Title = "Initial Value"
        Me.tabpageInitialize.ToolTip = "Set an field value's initial value"
        Me.tabpageInitialize.Visible = False
        '
        'tabpageBindings
        '
        Me.tabpageBindings.AutoScroll = True
        Me.tabpageBindings.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageBindings.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageBindings.InactiveTextColor = System.Drawing.Color.Black
        Me.tabpageBindings.Location = New System.Drawing.Point(0, 25)
        Me.tabpageBindings.Name = "tabpageBindings"
        Me.tabpageBindings.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpageBindings.Selected = False
        Me.tabpageBindings.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpageBindings.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpageBindings.Size = New System.Drawing.Size(593, 502)
        Me.tabpageBindings.TabIndex = 0
        Me.tabpageBindings.Title = "Bindings"
        Me.tabpageBindings.ToolTip = "Page"
        Me.tabpageBindings.Visible = False
        '
        'tabpageSecurity
        '
        Me.tabpageSecurity.Controls.Add(Me.usrSecurityBinder)
        Me.tabpageSecurity.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageSecurity.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageSecurity.InactiveTextColor = System.Drawing.Color.Black
        Me.tabpageSecurity.Location = New System.Drawing.Point(0, 25)
        Me.tabpageSecurity.Name = "tabpageSecurity"
        Me.tabpageSecurity.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpageSecurity.Selected = False
        Me.tabpageSecurity.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpageSecurity.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpageSecurity.Size = New System.Drawing.Size(593, 502)
        Me.tabpageSecurity.TabIndex = 3
        Me.tabpageSecurity.Title = "Security"
        Me.tabpageSecurity.ToolTip = "Page"
        Me.tabpageSecurity.Visible = False
        '
        'usrSecurityBinder
        '
        Me.usrSecurityBinder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.usrSecurityBinder.Location = New System.Drawing.Point(0, 0)
        Me.usrSecurityBinder.Name = "usrSecurityBinder"
        Me.usrSecurityBinder.Size = New System.Drawing.Size(593, 502)
        Me.usrSecurityBinder.TabIndex = 0
        '
        'tabpageProperties
        '
        Me.tabpageProperties.Controls.Add(Me.usrPropertiesBinder)
        Me.tabpageProperties.InactiveBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageProperties.InactiveTextBackColor = System.Drawing.SystemColors.ControlLight
        Me.tabpageProperties.InactiveTextColor = System.Drawing.Color.Black
        Me.tabpageProperties.Location = New System.Drawing.Point(0, 25)
        Me.tabpageProperties.Name = "tabpageProperties"
        Me.tabpageProperties.SelectBackColor = System.Drawing.Color.Empty
        Me.tabpageProperties.Selected = False
        Me.tabpageProperties.SelectTextBackColor = System.Drawing.Color.Empty
        Me.tabpageProperties.SelectTextColor = System.Drawing.Color.Empty
        Me.tabpageProperties.Size = New System.Drawing.Size(593, 502)
        Me.tabpageProperties.TabIndex = 1
        Me.tabpageProperties.Title = "Attributes"
        Me.tabpageProperties.ToolTip = "Page"
        Me.tabpageProperties.Visible = False
        '
        'usrPropertiesBinder
        '
        Me.usrPropertiesBinder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.usrPropertiesBinder.Location = New System.Drawing.Point(0, 0)
        Me.usrPropertiesBinder.Name = "usrPropertiesBinder"
        Me.usrPropertiesBinder.Size = New System.Drawing.Size(593, 502)
        Me.usrPropertiesBinder.TabIndex = 0
        '
        'pnlButtons
        '
        Me.pnlButtons.Controls.Add(Me.btnVideo)
        Me.pnlButtons.Controls.Add(Me.btnBasicAdvanced)
        Me.pnlButtons.Controls.Add(Me.btnHelp)
        Me.pnlButtons.Controls.Add(Me.btnCancel)
        Me.pnlButtons.Controls.Add(Me.btnOK)
        Me.pnlButtons.Controls.Add(Me.btnUnbindTag)
        Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pnlButtons.Location = New System.Drawing.Point(0, 550)
        Me.pnlButtons.Name = "pnlButtons"
        Me.pnlButtons.Size = New System.Drawing.Size(800, 32)
        Me.pnlButtons.TabIndex = 3
        '
        'btnVideo
        '
        Me.btnVideo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnVideo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnVideo.Location = New System.Drawing.Point(720, 8)
        Me.btnVideo.Name = "btnVideo"
        Me.btnVideo.Size = New System.Drawing.Size(75, 23)
        Me.btnVideo.TabIndex = 5
        Me.btnVideo.Text = "Video Demo"
        '
        'btnBasicAdvanced
        '
        Me.btnBasicAdvanced.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBasicAdvanced.Location = New System.Drawing.Point(5, 8)
        Me.btnBasicAdvanced.Name = "btnBasicAdvanced"
        Me.btnBasicAdvanced.Size = New System.Drawing.Size(75, 23)
        Me.btnBasicAdvanced.TabIndex = 0
        Me.btnBasicAdvanced.Text = "Hide Tree"
        '
        'btnHelp
        '
        Me.btnHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnHelp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnHelp.Location = New System.Drawing.Point(640, 8)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 23)
        Me.btnHelp.TabIndex = 4
        Me.btnHelp.Text = "Help"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(560, 8)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(480, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'btnUnbindTag
        '
        Me.btnUnbindTag.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnUnbindTag.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnUnbindTag.Location = New System.Drawing.Point(86, 8)
        Me.btnUnbindTag.Name = "btnUnbindTag"
        Me.btnUnbindTag.Size = New System.Drawing.Size(128, 23)
        Me.btnUnbindTag.TabIndex = 1
        Me.btnUnbindTag.Text = "Remove Properties"
        '
        'BindingWizard
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(800, 650)
        Me.Controls.Add(Me.pnlBinderMain)
        Me.Controls.Add(Me.splitBinderMain)
        Me.Controls.Add(Me.treeBinderMain)
        Me.Controls.Add(Me.pnlButtons)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "BindingWizard"
        Me.Padding = New System.Windows.Forms.Padding(0, 0, 0, 13)
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Properties"
        Me.pnlBinderMain.ResumeLayout(False)
        Me.pnlTagText.ResumeLayout(False)
        Me.pnlTagText.PerformLayout()
        Me.tabctrlBinderMain.ResumeLayout(False)
        Me.tabpageSecurity.ResumeLayout(False)
        Me.tabpageProperties.ResumeLayout(False)
        Me.pnlButtons.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend Function Open(ByVal layoutFilePath As String, _
                           ByVal defaultHeight As Integer, _
                           Optional ByVal startingGenTagName As String = Nothing, _
                           Optional ByVal startingMode As BindingMode = BindingMode.DefaultMode, _
                           Optional ByVal startTab As StartingTab = BindingWizard.StartingTab.ControlType, _
                           Optional ByVal expandSelectedBinderTreeNode As Boolean = False _
                           ) As DialogResult

        Dim dlgResult As DialogResult = DialogResult.Cancel
        _currentStartTab = startTab
        _defaultHeight = defaultHeight
        InitializeConversionProperties()

        ' In VB, Nothing compares equal to "", so a null path also takes the error branch and
        ' returns Cancel.
        If (layoutFilePath <> "") Then
            ' DefaultMode acts as a placeholder here and is replaced by the form's stored default
            ' before the node overload sees it.
            If startingMode = BindingMode.DefaultMode Then
                startingMode = _defaultStartingMode
            End If
            Dim newNode As DesignerTreeNode = New DesignerTreeNode("orphanNode", 0, 0, DesignerTreeNode.TreeNodeType.Aspx, DesignerTreeNode.TreeNodeStatusType.Active)
            newNode.CBFFile = layoutFilePath
            _currentTreeWidth = 0
            ' Tree after-select handling is switched off before delegating, so it is already off
            ' while the node overload initializes the tree.
            treeBinderMain.SuppressAfterSelectProcessing = True

            dlgResult = Open(newNode, startingGenTagName, startingMode, startTab, expandSelectedBinderTreeNode)
        Else
            MessageBox.Show("The selected node has no associated layout file. Please select a layout file node.", "Non-file node selected.", MessageBoxButtons.OK)
            Return DialogResult.Cancel
        End If
        ' Holds whatever the node overload returned, including its result when Initialize fails.
        Open = dlgResult
    End Function

    Private Function CopyComponentDef(ByVal origCompDef As Designer.Cdf.ComponentDefinition) As Designer.Cdf.ComponentDefinition
        If origCompDef IsNot Nothing Then
            Dim copy As New Designer.Cdf.ComponentDefinition
            ' Round-trips through XML to get a separate ComponentDefinition instance, so the
            ' wizard edits a copy rather than the state manager's CDF object.
            copy.FromStrXml(origCompDef.ToStrXml())
            Return copy
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Size is a structure passed ByVal, so the caller's value is unchanged. In Advanced mode the
    ''' tree width plus a 15-pixel margin is removed, clamped to at least 50. Other modes return the
    ''' size untouched.
    ''' </summary>
    Private Function AdjustWidthToBasic(ByVal mode As BindingMode, ByVal size As Size) As Size
        If mode = BindingMode.Advanced Then
            size.Width = size.Width - (TREE_WIDTH_SHOWING + 15)
            If size.Width < 50 Then size.Width = 50
        End If

        Return size
    End Function

    ''' <summary>
    ''' Sets the two conversion flags so that at most one of them is True.
    ''' </summary>
    Friend Function ShouldConvertToAscx()
        _convertToAscx = True
        _convertToAspx = False
    End Function

    Friend Function ShouldConvertToAspx()
        _convertToAscx = False
        _convertToAspx = True
    End Function

    ''' <summary>
    ''' Inverse of AdjustWidthToBasic. It adds the same TREE_WIDTH_SHOWING + 15 in Advanced mode,
    ''' but cannot undo the 50-pixel clamp.
    ''' </summary>
    Private Function AdjustBasicWidthToCurrent(ByVal currentMode As BindingMode, ByVal size As Size) As Size
        If currentMode = BindingMode.Advanced Then
            size.Width = size.Width + (TREE_WIDTH_SHOWING + 15)
        End If
        Return size
    End Function

    Friend Function GetLayoutHTML(ByVal layoutPath As String) As String
        ' Returns "" for a null path, a missing file or any read exception, so callers cannot tell
        ' these cases from an empty file.
        If (Not IsNothing(layoutPath)) AndAlso (System.IO.File.Exists(layoutPath)) Then
            Dim layoutHTML As String = ""
            Try
                layoutHTML = CommonUtils.ReadTextFile(layoutPath)
            Catch ex As Exception
                layoutHTML = ""
            End Try
            Return layoutHTML
        Else
            Return ""
        End If
    End Function

    Friend Function Open(ByVal selectedNode As DesignerTreeNode, Optional ByVal startingGenTagName As String = Nothing, Optional ByVal startingMode As BindingMode = BindingMode.Advanced, Optional ByVal startTab As StartingTab = BindingWizard.StartingTab.ControlType, Optional ByVal expandSelectedBinderTreeNode As Boolean = False) As DialogResult

        _currentStartTab = startTab

        If selectedNode.CBFFile Is Nothing Then
            MessageBox.Show("The selected node has no associated layout file. Please select a layout file node.", "Non-file node selected.", MessageBoxButtons.OK)
            Return DialogResult.Cancel
        End If

        ' Reset on every open. It becomes True only when a state manager exists and its CDF copy
        ' is not Nothing.
        _cbfIsVirtual = False
        InitializeConversionProperties()


        'Make a working copy of the ComponentBinding CDF if we're inside a State
        If MainForm.Instance.CurrentStateManager IsNot Nothing Then
            ComponentBinding = CopyComponentDef(MainForm.Instance.CurrentStateManager.CDF)
            If ComponentBinding IsNot Nothing Then
                _cbfIsVirtual = True
            End If
        Else
            ComponentBinding = Nothing
        End If

        btnBasicAdvanced.Visible = True
        tabctrlBinderMain.HideTabsMode = HideTabsModes.ShowAlways

        _bindingMode = startingMode

        ' When Initialize returns False the dialog is never shown and the function returns the
        ' enum default, DialogResult.None.
        If Initialize(selectedNode, startingGenTagName, startTab) Then
            ShowTree()
            btnUnbindTag.Visible = True

            ' Widens the form only when it still has the exact tree-hidden width, so a width the
            ' user resized to is kept.
            If Width = BINDER_WIDTH_TREE_HIDDEN Then Width = BINDER_WIDTH_TREE_SHOWING

            If _bindingMode = BindingMode.Advanced Then
                If expandSelectedBinderTreeNode = True AndAlso
                    Not IsNothing(treeBinderMain.SelectedNode) Then
                    treeBinderMain.SelectedNode.Expand()
                End If
            End If

            LoadInitialSettings()

            Open = ShowDialog()
        End If
    End Function

    Function GetDeviceSize() As Designer.Cdf.Constants.DeviceSizeEnum
        Dim deviceSize As Designer.Cdf.Constants.DeviceSizeEnum = PageBuilder.PageUtils.GetMasterPageDeviceSize(_fullLayoutPath, False)
        Return deviceSize

    End Function

End Class
End Namespace
