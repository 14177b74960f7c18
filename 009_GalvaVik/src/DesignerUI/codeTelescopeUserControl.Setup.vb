' Lays out the Code Telescope control and ties it to the main form. The designer routine nests a
' left tab navigator with three pages, with the tree view inside the documentation page, then a
' splitter and a right panel holding an embedded web browser, and styles the tabs through a custom
' palette. When the main form reports a finished build that asked for a telescope rebuild, the
' control reinitializes, flags a partial refresh and brings its tab forward. Shared helpers pull a
' method name out of a signature string or out of the first signature in a telescope XML file. A
' visibility test combines the current tree selection, the layer and a file check, and disposal
' unhooks the entity change delegates registered under this type's name.
Imports System.IO
Imports GalvaVik.DesignerUI.TelescopeShared
Imports GalvaVik.DesignerUI.Main
Imports System.Data.SqlClient
Imports System.Drawing.Drawing2D
Imports Khendys.Controls
Imports System.Xml
Imports System.Data.Odbc

Namespace DesignerUI

    Partial Friend Class codeTelescopeUserControl
        Inherits System.Windows.Forms.UserControl

#Region "Member Variables"

#End Region

#Region " Windows Form Designer generated code "

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(codeTelescopeUserControl))
            Me.codeTelescopePanel = New System.Windows.Forms.Panel
            Me.mainPanel = New System.Windows.Forms.Panel
            Me.rightPanel = New System.Windows.Forms.Panel
            Me.browserControlPanel = New System.Windows.Forms.Panel
            Me.AxWebBrowser1 = New AxSHDocVw.AxWebBrowser
            Me.browserControlLabelPanel = New System.Windows.Forms.Panel
            Me.lblBrowserControl = New System.Windows.Forms.Label
            Me.Splitter1 = New System.Windows.Forms.Splitter
            Me.middlePanel = New System.Windows.Forms.Panel
            Me.treeViewPanel = New System.Windows.Forms.Panel
            Me.TreeView1 = New System.Windows.Forms.TreeView
            Me.tabsNavigator = New ComponentFactory.Krypton.Navigator.KryptonNavigator
            Me.tabsPanel = New System.Windows.Forms.Panel
            Me.treeViewLabelPanel = New System.Windows.Forms.Panel
            Me.lblTreeView = New System.Windows.Forms.Label
            Me.bottomPanel = New System.Windows.Forms.Panel
            Me.btnInsertCode = New System.Windows.Forms.Button
            Me.btnHelp = New System.Windows.Forms.Button
            Me.btnAdvanced = New System.Windows.Forms.Button
            Me.btnExpand = New System.Windows.Forms.Button
            Me.TrackBar1 = New System.Windows.Forms.TrackBar
            Me.treeViewToolTip = New System.Windows.Forms.ToolTip(Me.components)
            Me.codeTelescopePanel.SuspendLayout()
            Me.mainPanel.SuspendLayout()
            Me.rightPanel.SuspendLayout()
            Me.browserControlPanel.SuspendLayout()
            CType(Me.AxWebBrowser1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.browserControlLabelPanel.SuspendLayout()
            Me.middlePanel.SuspendLayout()
            Me.tabsPanel.SuspendLayout()
            Me.treeViewPanel.SuspendLayout()
            Me.treeViewLabelPanel.SuspendLayout()
            Me.bottomPanel.SuspendLayout()
            CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'codeTelescopePanel
            '
            Me.codeTelescopePanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.codeTelescopePanel.Location = New System.Drawing.Point(0, 0)
            Me.codeTelescopePanel.Name = "codeTelescopePanel"
            Me.codeTelescopePanel.Size = New System.Drawing.Size(896, 366)
            Me.codeTelescopePanel.TabIndex = 0
            '
            'mainPanel
            '
            Me.mainPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.mainPanel.Location = New System.Drawing.Point(0, 0)
            Me.mainPanel.Name = "mainPanel"
            Me.mainPanel.Size = New System.Drawing.Size(896, 326)
            Me.mainPanel.TabIndex = 2
            '
            'rightPanel
            '
            Me.rightPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.rightPanel.Location = New System.Drawing.Point(315, 0)
            Me.rightPanel.Name = "rightPanel"
            Me.rightPanel.Size = New System.Drawing.Size(581, 326)
            Me.rightPanel.Padding = New System.Windows.Forms.Padding(5, 0, 0, 0)
            Me.rightPanel.TabIndex = 4
            '
            'browserControlPanel
            '
            Me.browserControlPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.browserControlPanel.Location = New System.Drawing.Point(0, 24)
            Me.browserControlPanel.Name = "browserControlPanel"
            Me.browserControlPanel.Size = New System.Drawing.Size(581, 302)
            Me.browserControlPanel.TabIndex = 1
            '
            'AxWebBrowser1
            '
            Me.AxWebBrowser1.ContainingControl = Me
            Me.AxWebBrowser1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.AxWebBrowser1.Enabled = True

            Me.AxWebBrowser1.Location = New System.Drawing.Point(0, 0)
            Me.AxWebBrowser1.OcxState = CType(resources.GetObject("AxWebBrowser1.OcxState"), System.Windows.Forms.AxHost.State)
            Me.AxWebBrowser1.Size = New System.Drawing.Size(581, 302)
            Me.AxWebBrowser1.TabIndex = 0

            '
            'browserControlLabelPanel
            '
            Me.browserControlLabelPanel.Dock = System.Windows.Forms.DockStyle.Top
            Me.browserControlLabelPanel.Location = New System.Drawing.Point(0, 0)
            Me.browserControlLabelPanel.Name = "browserControlLabelPanel"
            Me.browserControlLabelPanel.Size = New System.Drawing.Size(581, 24)
            Me.browserControlLabelPanel.TabIndex = 0
            '
            'lblBrowserControl
            '
            Me.lblBrowserControl.BackColor = System.Drawing.SystemColors.ActiveCaption
            Me.lblBrowserControl.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblBrowserControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblBrowserControl.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
            Me.lblBrowserControl.Location = New System.Drawing.Point(0, 0)
            Me.lblBrowserControl.Name = "lblBrowserControl"
            Me.lblBrowserControl.Size = New System.Drawing.Size(581, 24)
            Me.lblBrowserControl.TabIndex = 0
            Me.lblBrowserControl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'Splitter1
            '
            Me.Splitter1.Location = New System.Drawing.Point(312, 0)
            Me.Splitter1.Name = "Splitter1"
            Me.Splitter1.Size = New System.Drawing.Size(2, 326)
            Me.Splitter1.TabIndex = 3
            Me.Splitter1.TabStop = False
            '
            'middlePanel
            '
            Me.middlePanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.middlePanel.Location = New System.Drawing.Point(0, 0)
            Me.middlePanel.Name = "middlePanel"
            Me.middlePanel.Size = New System.Drawing.Size(312, 326)
            Me.middlePanel.TabIndex = 2
            '
            'treeViewPanel
            '
            Me.treeViewPanel.Dock = System.Windows.Forms.DockStyle.Fill
            Me.treeViewPanel.Location = New System.Drawing.Point(0, 0)
            Me.treeViewPanel.Name = "treeViewPanel"
            Me.treeViewPanel.Size = New System.Drawing.Size(312, 302)
            Me.treeViewPanel.TabIndex = 1
            '
            'TreeView1
            '
            Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.TreeView1.HideSelection = False
            Me.TreeView1.ImageIndex = -1
            Me.TreeView1.Location = New System.Drawing.Point(0, 0)
            Me.TreeView1.Name = "TreeView1"
            Me.TreeView1.SelectedImageIndex = -1
            Me.TreeView1.Size = New System.Drawing.Size(312, 302)
            Me.TreeView1.TabIndex = 0

            Me.TreeView1.BorderStyle = System.Windows.Forms.BorderStyle.None

            '
            'treeViewLabelPanel
            '
            Me.treeViewLabelPanel.Dock = System.Windows.Forms.DockStyle.Top
            Me.treeViewLabelPanel.Location = New System.Drawing.Point(0, 0)
            Me.treeViewLabelPanel.Name = "treeViewLabelPanel"
            Me.treeViewLabelPanel.Size = New System.Drawing.Size(312, 24)
            Me.treeViewLabelPanel.TabIndex = 0
            '
            'lblTreeView
            '
            Me.lblTreeView.BackColor = System.Drawing.SystemColors.ActiveCaption
            Me.lblTreeView.Dock = System.Windows.Forms.DockStyle.Fill
            Me.lblTreeView.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblTreeView.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
            Me.lblTreeView.Location = New System.Drawing.Point(0, 0)
            Me.lblTreeView.Name = "lblTreeView"
            Me.lblTreeView.Size = New System.Drawing.Size(312, 24)
            Me.lblTreeView.TabIndex = 0
            Me.lblTreeView.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'bottomPanel
            '
            Me.bottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.bottomPanel.Location = New System.Drawing.Point(0, 326)
            Me.bottomPanel.Name = "bottomPanel"
            Me.bottomPanel.Size = New System.Drawing.Size(896, 40)
            Me.bottomPanel.TabIndex = 1
            '
            'btnInsertCode
            '
            Me.btnInsertCode.Image = CType(resources.GetObject("btnInsertCode.Image"), System.Drawing.Image)
            Me.btnInsertCode.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnInsertCode.Location = New System.Drawing.Point(0, 8)
            Me.btnInsertCode.Name = "btnInsertCode"
            Me.btnInsertCode.Size = New System.Drawing.Size(88, 23)
            Me.btnInsertCode.TabIndex = 17
            Me.btnInsertCode.Text = "Insert Code"
            Me.btnInsertCode.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'btnHelp
            '
            Me.btnHelp.Location = New System.Drawing.Point(424, 8)
            Me.btnHelp.Name = "btnHelp"
            Me.btnHelp.TabIndex = 16
            Me.btnHelp.Text = "Help"
            Me.btnHelp.Visible = False
            '
            'btnAdvanced
            '
            Me.btnAdvanced.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnAdvanced.Location = New System.Drawing.Point(528, 8)
            Me.btnAdvanced.Name = "btnAdvanced"
            Me.btnAdvanced.Size = New System.Drawing.Size(112, 23)
            Me.btnAdvanced.TabIndex = 13
            Me.btnAdvanced.Text = "Show Advanced"
            Me.btnAdvanced.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Me.btnAdvanced.Visible = False
            '
            'btnExpand
            '
            Me.btnExpand.Image = CType(resources.GetObject("btnExpand.Image"), System.Drawing.Image)
            Me.btnExpand.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnExpand.Location = New System.Drawing.Point(96, 8)
            Me.btnExpand.Name = "btnExpand"
            Me.btnExpand.Size = New System.Drawing.Size(96, 23)
            Me.btnExpand.TabIndex = 12
            Me.btnExpand.Text = "Collapse Tree"
            Me.btnExpand.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'TrackBar1
            '
            Me.TrackBar1.Location = New System.Drawing.Point(8, 8)
            Me.TrackBar1.Name = "TrackBar1"
            Me.TrackBar1.Orientation = System.Windows.Forms.Orientation.Vertical
            Me.TrackBar1.Size = New System.Drawing.Size(50, 32)
            Me.TrackBar1.TabIndex = 0
            Me.TrackBar1.Visible = False
            '
            'treeViewToolTip
            '
            Me.treeViewToolTip.AutoPopDelay = 5000
            Me.treeViewToolTip.InitialDelay = 500
            Me.treeViewToolTip.ReshowDelay = 100
            '
            'codeTab
            '
            Me.codeTab.Text = "Pages"
            '
            'dbTab
            '
            Me.dbTab.Text = "Databases"
            '
            'docTab
            '
            Me.docTab.Text = "Documentation"
            '
            'tabsPanel
            '
            Me.tabsPanel.Dock = System.Windows.Forms.DockStyle.Left
            Me.tabsPanel.Location = New System.Drawing.Point(0, 0)
            Me.tabsPanel.Size = New System.Drawing.Size(312, 326)
            Me.tabsPanel.Margin = New System.Windows.Forms.Padding(0)
            Me.tabsPanel.Name = "tabsPanel"
            Me.tabsPanel.TabIndex = 5
            '
            'tabsNavigator
            '
            Me.tabsNavigator.Dock = System.Windows.Forms.DockStyle.Fill
            Me.tabsNavigator.Location = New System.Drawing.Point(0, 0)
            Me.tabsNavigator.Margin = New System.Windows.Forms.Padding(0)
            Me.tabsNavigator.NavigatorMode = ComponentFactory.Krypton.Navigator.NavigatorMode.BarTabGroup
            Me.tabsNavigator.AllowPageDrag = False
            Me.tabsNavigator.AllowTabFocus = False
            Me.tabsNavigator.PaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Custom
            Me.CustomPalette.AllowFormChrome = ComponentFactory.Krypton.Toolkit.InheritBool.False
            Me.CustomPalette.BasePaletteMode = ComponentFactory.Krypton.Toolkit.PaletteMode.Global
            Me.CustomPalette.TabStyles.TabCommon.StateNormal.Back.Color1 = System.Drawing.Color.Khaki
            Me.CustomPalette.TabStyles.TabCommon.StateNormal.Back.Color2 = System.Drawing.Color.Khaki
            Me.tabsNavigator.Palette = Me.CustomPalette

            Me.tabsNavigator.StateNormal.Tab.Content.ShortText.Font = New Font(Me.Font.FontFamily, Me.Font.Size + 1, FontStyle.Regular)
            Me.tabsNavigator.StateSelected.Tab.Content.ShortText.Font = New Font(Me.Font.FontFamily, Me.Font.Size + 1, FontStyle.Bold)
            Me.tabsNavigator.StateTracking.Tab.Content.ShortText.Font = New Font(Me.Font.FontFamily, Me.Font.Size + 1, FontStyle.Regular)

            Me.tabsNavigator.Bar.BarOrientation = ComponentFactory.Krypton.Toolkit.VisualOrientation.Right
            Me.tabsNavigator.Bar.ItemOrientation = ComponentFactory.Krypton.Toolkit.ButtonOrientation.FixedRight
            Me.tabsNavigator.Bar.ItemSizing = ComponentFactory.Krypton.Navigator.BarItemSizing.SameHeight
            Me.tabsNavigator.Bar.TabStyle = ComponentFactory.Krypton.Toolkit.TabStyle.HighProfile
            Me.tabsNavigator.Bar.TabBorderStyle = ComponentFactory.Krypton.Toolkit.TabBorderStyle.RoundedOutsizeMedium


            Me.tabsNavigator.Button.CloseButtonAction = ComponentFactory.Krypton.Navigator.CloseButtonAction.None
            Me.tabsNavigator.Button.CloseButtonDisplay = ComponentFactory.Krypton.Navigator.ButtonDisplay.Hide
            Me.tabsNavigator.Button.ContextButtonDisplay = ComponentFactory.Krypton.Navigator.ButtonDisplay.Hide
            Me.tabsNavigator.Button.ContextButtonAction = ComponentFactory.Krypton.Navigator.ContextButtonAction.None
            Me.tabsNavigator.Button.ButtonDisplayLogic = ComponentFactory.Krypton.Navigator.ButtonDisplayLogic.Context
            Me.tabsNavigator.Button.NextButtonAction = ComponentFactory.Krypton.Navigator.DirectionButtonAction.MoveBar
            Me.tabsNavigator.Button.PreviousButtonAction = ComponentFactory.Krypton.Navigator.DirectionButtonAction.MoveBar

            '
            'codeTelescopeUserControl
            '
            Me.Controls.Add(Me.codeTelescopePanel)
            Me.codeTelescopePanel.Controls.Add(Me.mainPanel)
            Me.mainPanel.Controls.Add(Me.rightPanel)
            Me.mainPanel.Controls.Add(Me.Splitter1)
            Me.mainPanel.Controls.Add(Me.tabsPanel)
            Me.tabsPanel.Controls.Add(Me.tabsNavigator)
            Me.treeViewLabelPanel.Controls.Add(Me.lblTreeView)
            Me.tabsNavigator.Pages.Add(Me.codeTab)
            Me.tabsNavigator.Pages.Add(Me.dbTab)
            Me.tabsNavigator.Pages.Add(Me.docTab)
            Me.docTab.Controls.Add(Me.middlePanel)
            Me.middlePanel.Controls.Add(Me.treeViewPanel)
            Me.treeViewPanel.Controls.Add(Me.TreeView1)
            Me.rightPanel.Controls.Add(Me.browserControlPanel)
            Me.browserControlPanel.Controls.Add(Me.AxWebBrowser1)
            Me.bottomPanel.Controls.Add(Me.btnInsertCode)
            Me.bottomPanel.Controls.Add(Me.btnHelp)
            Me.bottomPanel.Controls.Add(Me.btnAdvanced)
            Me.bottomPanel.Controls.Add(Me.btnExpand)
            Me.bottomPanel.Controls.Add(Me.TrackBar1)
            Me.Name = "codeTelescopeUserControl"
            Me.Size = New System.Drawing.Size(596, 366)
            Me.codeTelescopePanel.ResumeLayout(False)
            Me.mainPanel.ResumeLayout(False)
            Me.rightPanel.ResumeLayout(False)
            Me.browserControlPanel.ResumeLayout(False)
            CType(Me.AxWebBrowser1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.browserControlLabelPanel.ResumeLayout(False)
            Me.middlePanel.ResumeLayout(False)
            Me.treeViewPanel.ResumeLayout(False)
            Me.treeViewLabelPanel.ResumeLayout(False)
            Me.tabsPanel.ResumeLayout()

            Me.bottomPanel.ResumeLayout(False)
            CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

#End Region

#Region "Event Handlers to update the Telescope when related events occur"

        ''' <summary>
        ''' Runs on every build the main form reports but acts only when a telescope rebuild was
        ''' requested. The flag is cleared before Initialize, so a later build does not rebuild
        ''' again unless it is asked for anew. PartialRefreshRequired is set only after Initialize
        ''' has run.
        ''' </summary>
        Private Sub OnBuildComplete(ByVal sender As Object, ByVal args As BuildCompleteEventArgs) Handles _mainFormInstance.BuildComplete
            If Not MainForm.Instance.AutoBuildTelescopeRequested Then
                Return
            End If

            ' The main form instance is kept in a local for the focus and tab steps below.
            Dim currentMainForm As MainForm = MainForm.Instance
            MainForm.Instance.AutoBuildTelescopeRequested = False
            Initialize()
            Me.Telescope.Settings.PartialRefreshRequired = True

            'Make sure that we are not trying to set the focus to a control that has
            'just been disposed. This is possible if while loading the Code Telescope
            'we are transforming the Definitions.
            If currentMainForm.objMainTabControl.tabctrlTabs.SelectedTab IsNot Nothing Then
                If currentMainForm.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus IsNot Nothing Then
                    ' Only a StartFocus that is already disposed is cleared; a live one is left in
                    ' place.
                    If currentMainForm.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus.IsDisposed Then
                        currentMainForm.objMainTabControl.tabctrlTabs.SelectedTab.StartFocus = Nothing
                    End If
                End If
            End If

            ' When the telescope tab is already selected, it is reselected and then refreshed
            ' explicitly; otherwise only the selection changes and no refresh is called here. An
            ' exception from either path is shown in a message box and does not end the method, so
            ' the build-failed warning below can still appear.
            Try
                If currentMainForm.objMainTabControl.tabctrlTabs.SelectedTab Is currentMainForm.objMainTabControl.tabPageCodeTelescope Then
                    currentMainForm.objMainTabControl.tabctrlTabs.SelectedTab = currentMainForm.objMainTabControl.tabPageCodeTelescope
                    RefreshCodeTelescope()
                Else
                    currentMainForm.objMainTabControl.tabctrlTabs.SelectedTab = currentMainForm.objMainTabControl.tabPageCodeTelescope
                End If
            Catch ex As Exception
                MessageBox.Show("The Code Telescope could not be refreshed: " & ex.Message, "Code Telescope", MessageBoxButtons.OK)
            End Try

            ' Shown whenever the build itself failed, after the refresh attempt and whether or not
            ' that attempt succeeded.
            If Not args.BuildWasSuccessful Then
                MessageBox.Show("The application build did not complete successfully, so the Code Telescope may not permit all operations on the selected code file.", "Build Failed", MessageBoxButtons.OK)
            End If

        End Sub

        '''<summary>
        '''Expose the Binder (binding data) so it can be used in the top level Code Telescope dialog
        ''' </summary>
        Friend Property Binder() As BindingWizard
            Get
                Return _binder
            End Get

            Set(ByVal Value As BindingWizard)
                ' No check is made, so Nothing is accepted and stored as is.
                _binder = Value
            End Set
        End Property
#End Region

#Region "Expose Methods/Properties that are NOT Present in the Base Class "
        '''<summary>
        '''Expose the Telescope so other sub-modules contained within MainForm can interact with it 
        ''' </summary>
        Friend ReadOnly Property Telescope() As Telescope
            Get
                Return _telescope
            End Get

        End Property

#End Region

        ''' <summary>
        ''' Managed cleanup runs only when disposing is True. In that case the delegates registered
        ''' under the full runtime type name are removed before the component container is disposed.
        ''' The base Dispose is called in both cases.
        ''' </summary>
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                Dim element As String
                element = Me.GetType.ToString
                'Untrap all the node definition Event Handlers
                EntityChangeEventHandler.RemoveEntityChangeEventDelegate(element)
                If (Not (components) Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub PopulateWebBrowser(ByVal fileFullPath As String)
            ' The path is passed through unchanged, so it must be something the browser control
            ' can navigate to, such as a full local file path.
            AxWebBrowser1.Navigate(fileFullPath)
        End Sub

        Private Sub setHeading(ByVal heading As String)
        End Sub

        ''' <summary>
        ''' Set the maximum limit for the Trackbar, based on the number of items collapsed
        ''' in the tree
        ''' </summary>
        ''' <param name="val">The new value that the max limit for the Trackbar is going to be
        ''' set to.
        ''' </param>
        Private Sub SetMaxLimitForTrackBar(ByVal val As Integer)

            ' The track bar is created hidden, so changing its range here has no visible effect
            ' while it stays hidden.
            Me.TrackBar1.Maximum = val

        End Sub

        Friend Property IsInitializedFromTrackBarInit() As Boolean
            Get
                Return _isInitializedFromTrackBarInit
            End Get
            Set(ByVal Value As Boolean)
                _isInitializedFromTrackBarInit = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the text between the last space before the first '(' and that '('. Spaces after
        ''' the '(' are ignored by the i &lt; val test. Example: for "Public Function GetTotal(x As
        ''' Integer)" the '(' is at 24 and the last earlier space is at 15, so Substring(16, 8)
        ''' gives "GetTotal". With no space before the '(', index stays -1 and the whole prefix is
        ''' returned, so "Foo(x)" gives "Foo". A space right before the '(' gives an empty string.
        ''' So do Nothing, a missing '(' and a leading '('.
        ''' </summary>
        Friend Shared Function GetMethodName(ByVal method As String, ByVal filePath As String) As String
            Dim methodName As String
            methodName = ""
            If Not IsNothing(method) Then
                Dim i As Integer
                Dim filter As String
                Dim temp As String
                Dim val As Integer

                val = 0
                i = 0
                filter = "("
                val = method.IndexOf(filter)
                If val > 0 Then
                    Dim index As Integer 'index of the method Name
                    Dim count As Integer
                    count = 0
                    index = -1

                    ' i tracks the position of each character, because the loop variable itself is
                    ' never read.
                    For Each item As Char In method
                        temp = method.Substring(i, 1)
                        If temp.Equals(" ") Then
                            If i < val And i > index Then
                                index = i
                            End If
                        End If
                        i = i + 1
                    Next

                    methodName = method.Substring(index + 1, val - index - 1)
                End If
            End If
            Return methodName
        End Function

        ''' <summary>
        ''' Loads the file as XML with no resolver, so external resources it references are not
        ''' fetched. It then parses the first Signature's UniqueIdentifier by the same rules as the
        ''' overload above. Load errors, such as a missing file or malformed XML, are not caught
        ''' here and reach the caller. A file without that element path returns an empty string.
        ''' </summary>
        Friend Shared Function GetMethodName(ByVal filePath As String) As String

            Dim methodName As String
            Dim htmlDoc As XmlDocument
            Dim node As XmlNode
            Dim xPath As String
            Dim method As String

            htmlDoc = New XmlDocument
            htmlDoc.XmlResolver = Nothing
            htmlDoc.Load(filePath)

            methodName = ""
            If Not IsNothing(filePath) Then
                'if not nothing get the Method Name
                xPath = "/CodeTelescope/vb/Signatures/Signature/UniqueIdentifier"
                ' SelectSingleNode returns only the first match, so any later signatures in the
                ' file are ignored.
                node = htmlDoc.SelectSingleNode(xPath)

                'obtain the Method Name from the first function signature
                If Not IsNothing(node) Then
                    method = node.InnerText
                    If Not IsNothing(method) Then
                        Dim i As Integer
                        Dim filter As String
                        Dim temp As String
                        Dim val As Integer

                        val = 0
                        i = 0
                        filter = "("
                        val = method.IndexOf(filter)
                        If val > 0 Then
                            Dim index As Integer 'index of the method Name
                            Dim count As Integer
                            count = 0
                            index = -1

                            For Each item As Char In method
                                temp = method.Substring(i, 1)
                                If temp.Equals(" ") Then
                                    If i < val And i > index Then
                                        index = i
                                    End If
                                End If
                                i = i + 1
                            Next

                            methodName = method.Substring(index + 1, val - index - 1)
                        End If
                    End If
                End If
            End If
            Return methodName
        End Function

        Private Function ShouldPagePropertiesBeVisible(ByVal CBFPath As String) As Boolean

            Dim isPropOrFunction As Boolean = False
            Dim propsVisible As Boolean = False


            ' Despite its name, isPropOrFunction is True only when the selection is not
            ' CommonlyCalledFunctions and its enum name, upper-cased with the invariant culture,
            ' contains neither PROPERTY nor FUNCTIONS. Or is not short-circuiting, so all three
            ' tests are evaluated every time.
            isPropOrFunction = Not (Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.CommonlyCalledFunctions Or _
                                Me.Telescope.Settings.TreeSelectionType.ToString.ToUpper(Globalization.CultureInfo.InvariantCulture).IndexOf("PROPERTY") >= 0 Or _
                                Me.Telescope.Settings.TreeSelectionType.ToString.ToUpper(Globalization.CultureInfo.InvariantCulture).IndexOf("FUNCTIONS") >= 0)

            ' Also requires the presentation layer, a non-empty path to an existing file and one
            ' of the listed node types. AndAlso short-circuits, so File.Exists runs only on the
            ' presentation layer with a non-empty path. A Nothing path compares equal to an empty
            ' string in Visual Basic and yields False. Example: a Button selection on the
            ' presentation layer with an existing file gives True, while the same selection on any
            ' other layer gives False.
            propsVisible = isPropOrFunction AndAlso _
                  (Me.Telescope.Settings.Layer = TelescopeShared.TelescopeLevels.Layers_PresentationLayer AndAlso _
                      (CBFPath <> "") AndAlso _
                      File.Exists(CBFPath) AndAlso _
                      (Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Page OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Button OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.FieldValue OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.FieldFilter OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.CategoryFilter OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.RangeFilter OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.SearchFilter OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Image OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Labels OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.FieldValueLiteral OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Literals OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.FieldSort OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Record OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Table OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Html OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.RadioButton OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Pagination OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Text OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Header OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Footer OrElse _
                                                            Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Menu _
                    )
                  )

            Return propsVisible
        End Function


    End Class

End Namespace
