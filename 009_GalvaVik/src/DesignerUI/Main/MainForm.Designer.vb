Imports ActiproSoftware.Shared.UI
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.Designer
Imports GalvaVik.Tools
Imports DeployLX.Licensing.v5
Imports System.Threading
Imports System.Management
Imports System
Imports DevComponents.DotNetBar

Namespace DesignerUI.Main

Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Friend Sub New(ByVal args() As String)
        MyBase.New()

        _instance = Me
        _currentStateManager = New StateManager
        _MainEntityChangeHandler = New EntityChangeEventHandler

        Try
            objPagePropertiesTabControl = New PagePropertiesPage(Me)
            objPagePropertiesSourcePage = Nothing
        Catch objException1 As Exception
            Throw New System.Exception("Unable to instantiate PagePropertiesPage.", objException1)
        End Try

        _MainBuildProgressEventHandler = New BuildProgressEventHandler
        _richTextMutex = New Mutex
        _lockDesignerUI = AddressOf HandleLockDesignerUI
        _unLockDesignerUI = AddressOf HandleUnLockDesignerUI
        _refreshTree = AddressOf HandleRefreshTree
        _runApplication = AddressOf HandleRunApplication
        _subscriptionRenewalSub = AddressOf HandleSubscriptionRenewal
        _runCurrentPage = AddressOf HandleRunCurrentPage
        _buildApplication = AddressOf HandleBuildApplication
        _addStatusMessage = AddressOf HandleAddStatusMessage
        _statusMessageShow = AddressOf HandleStatusMessageShow
        _ProcessingDone = AddressOf HandleProcessingDone
        _CloseStatusDialog = AddressOf RaiseCloseStatusDialogEventHandle
        _RaiseBuildCompleteEvent = AddressOf RaiseBuildCompleteEventHandle
        _RaiseBuildStartEvent = AddressOf RaiseBuildStartEventHandle
        _EndOpenApplication = AddressOf FileMenuHandler.EndOpenApplication

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim strDesignerName As String
        If GalvaVik.Designer.AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_5 Then
            Me.DotNetProjectResolver = New ActiproSoftware.SyntaxEditor.AdvanceDotNetProjectResolver(Me, Me.objMainStatusBar, _
                CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v4_5, False), True)
        ElseIf GalvaVik.Designer.AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v4_0 Then
            Me.DotNetProjectResolver = New ActiproSoftware.SyntaxEditor.AdvanceDotNetProjectResolver(Me, Me.objMainStatusBar, _
                CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v4_0, False), True)
        ElseIf GalvaVik.Designer.AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v3_5 Then
            Me.DotNetProjectResolver = New ActiproSoftware.SyntaxEditor.AdvanceDotNetProjectResolver(Me, Me.objMainStatusBar, _
                 CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v3_5, False), True)
        Else
            Me.DotNetProjectResolver = New ActiproSoftware.SyntaxEditor.AdvanceDotNetProjectResolver(Me, Me.objMainStatusBar, _
                CommonUtils.GetFrameworkDirectory(DesignerSettings.WhichFrameworkVersion.v2_0, False), True)
        End If
        strDesignerName = SharedUtils.GetCodePath()

        Dim strVersion As String = SharedUtils.GetVersion().ToString()

        'Load images (must be before InitializeMainToolBar and others),
        'initialize the toolbar, menus, tab control and output area
        LoadImages()
        InitializeMainToolBar()
        InitializeMainMenu()
        InitializeMainTabControl()
        InitializeOutputArea()

        InitializeDockingManager()

        CurrentSourcePanelHeight = -1

        AddHandler MainEntityChangeHandler.EntityChangeEvent, AddressOf HandleEntityChange
        EntityChangeEventHandler.AddEntityChangeEventDelegate(Me.GetType.ToString, AddressOf Me.HandleEntityChange)

        'Set KeyPreview true, so the Form can trap keys that would not normally propagate to the form.
        Me.KeyPreview = True

        StartInternetConnectionCheckingThread()
        LoadPageXSLCompilerThread()
        LoadMenuXSLCompilerThread()
        LoadASPXSLCompilerThread()

        'create new hashtable to cache the selected values in the ConfigWizard
        ConfigWizardPreviouslySelectedValues = New Hashtable()

        ''Set intitial number of attempts to connect to the server
        _connectionAttempCounter = CInt(0)

        Me.StartPosition = FormStartPosition.CenterScreen
        ' Restore window location
        Dim x As Short
        Dim y As Short

        Dim WindowX As String
        Dim WindowY As String

        If (DesignerSettings.Current.WindowLocationX <> "" AndAlso _
               DesignerSettings.Current.WindowLocationY <> "") Then
            WindowX = DesignerSettings.Current.WindowLocationX
            x = 0
            If (WindowX <> "") Then
                x = Convert.ToInt16(WindowX)
            End If
            WindowY = DesignerSettings.Current.WindowLocationY
            y = 0
            If (WindowY <> "") Then
                y = Convert.ToInt16(WindowY)
            End If
            Me.Location = New Point(x, y)
        End If

        ' Restore window width and height
        If (DesignerSettings.Current.WindowWidth <> "" AndAlso _
              DesignerSettings.Current.WindowHeight <> "") Then
            Me.Width = Convert.ToInt16(DesignerSettings.Current.WindowWidth)
            Me.Height = Convert.ToInt16(DesignerSettings.Current.WindowHeight)
        Else
            Me.Size = New Size(1024, 768)
        End If

    End Sub

    Friend Sub InitializeWebBrowserControl()
        Try
            If objWebBrowserControl Is Nothing OrElse objWebBrowserControl.WebBrowser Is Nothing Then
                objWebBrowserControl = New WebBrowserControl
            End If
        Catch objException1 As Exception
            Throw New System.Exception("Unable to instantiate WebBrowserControl.", objException1)
        End Try

        Me.Controls.Add(objWebBrowserControl)
        objWebBrowserControl.Size = New Size(0, 0)
        objWebBrowserControl.Visible = True
    End Sub

    Friend Property ConfigWizardPreviouslySelectedValues() As Hashtable
        Get
            Return _configWizardPreviousSelectedValues
        End Get
        Set(ByVal value As Hashtable)
            _configWizardPreviousSelectedValues = value
        End Set
    End Property

    ''Start a separate thread that sleeps until first opportunity after designer opens to check internet availability in the background.
    ''Will avoid disruption in the middle of activities of the designer like adding a page because of timeout lag
    Private Sub StartInternetConnectionCheckingThread()
        _isInternetAvailable = False
        Dim theThread As New System.Threading.ThreadStart(AddressOf CheckForInternetAvailability)
        Dim t As New BaseClasses.Utils.ThreadWithTimeout()
        t.Run(theThread, 20, ThreadPriority.Lowest)
    End Sub

    Private Sub LoadPageXSLCompilerThread()
        Dim threadPageXSLCompile As New System.Threading.ThreadStart(AddressOf Me.PageXSLCompileTransfrom)
        Dim t As New BaseClasses.Utils.ThreadWithTimeout()
        t.Run(threadPageXSLCompile, 200, ThreadPriority.Normal)
    End Sub

    Private Sub LoadMenuXSLCompilerThread()
        Dim threadMenuXSLCompile As New System.Threading.ThreadStart(AddressOf Me.MenuXSLCompileTransform)
        Dim t As New BaseClasses.Utils.ThreadWithTimeout()
        t.Run(threadMenuXSLCompile, 200, ThreadPriority.Normal)
    End Sub

    Private Sub LoadASPXSLCompilerThread()
        Dim threadASPXSLCompile As New System.Threading.ThreadStart(AddressOf Me.ASPXSLCompileTransfrom)
        Dim t As New BaseClasses.Utils.ThreadWithTimeout()
        t.Run(threadASPXSLCompile, 200, ThreadPriority.Normal)
    End Sub

    Private Sub AddKeyTrustedSites(ByVal KeyPath As String, ByVal Key As String, ByVal Value As Integer)
        Try
            Dim strKeyPath As String = "Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\" + KeyPath
            Dim objRegistryKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strKeyPath, True)

            If IsNothing(objRegistryKey) Then
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey(strKeyPath).Close()
                objRegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(strKeyPath, True)
            End If


            If Not IsNothing(objRegistryKey) Then
                Try
                    objRegistryKey.SetValue(Key, Value)
                Finally
                    objRegistryKey.Close()
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub PreLoadUiControls()

    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        PagePropertiesSourcePage.DisposeCodeBehindSyntaxEditor()
        PageBuilderPanel.DisposeHTMLSyntaxEditor()
        Instance.DotNetProjectResolver.Dispose()
        If disposing Then
            EntityChangeEventHandler.RemoveEntityChangeEventDelegate(Me.GetType.ToString)
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents objMainToolbar As System.Windows.Forms.ToolStrip
    Friend WithEvents objMainToolbarPanel As System.Windows.Forms.Panel
    Friend WithEvents objMainStatusBar As System.Windows.Forms.StatusBar
    Friend WithEvents objMainPanel As System.Windows.Forms.Panel
    Friend WithEvents objMainToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnGo As Genghis.Windows.Forms.ThemedButton
    Friend WithEvents lblSearch As System.Windows.Forms.Label
    Friend WithEvents tbxSearchString As System.Windows.Forms.TextBox
    Friend WithEvents ContextMenuNew As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ContextMenuRun As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents imglistTabImages As System.Windows.Forms.ImageList

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.objMainToolbar = New System.Windows.Forms.ToolStrip
        Me.objMainToolbarPanel = New System.Windows.Forms.Panel
        Me.btnGo = New Genghis.Windows.Forms.ThemedButton
        Me.tbxSearchString = New System.Windows.Forms.TextBox
        Me.lblSearch = New System.Windows.Forms.Label
        Me.objMainStatusBar = New System.Windows.Forms.StatusBar
        Me.objMainPanel = New System.Windows.Forms.Panel
        Me.objMainToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ContextMenuNew = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ContextMenuRun = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.imglistTabImages = New System.Windows.Forms.ImageList(Me.components)
        Me.objMainToolbarPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'objMainToolBar
        '
        Me.objMainToolbar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objMainToolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.objMainToolbar.Location = New System.Drawing.Point(0, 0)
        Me.objMainToolbar.Name = "objMainToolbar"
        Me.objMainToolbar.Height = 44
        Me.objMainToolbar.TabIndex = 0
        '
        'objMainToolBarPanel
        '
        Me.objMainToolbarPanel.Controls.Add(Me.objMainToolbar)
        Me.objMainToolbarPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.objMainToolbarPanel.Location = New System.Drawing.Point(0, 0)
        Me.objMainToolbarPanel.Name = "objMainToolbarPanel"
        Me.objMainToolbarPanel.Height = 44
        Me.objMainToolbarPanel.TabIndex = 0
        '
        'btnGo
        '
        Me.btnGo.Image = CType(resources.GetObject("btnGo.Image"), System.Drawing.Image)
        Me.btnGo.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnGo.Location = New System.Drawing.Point(284, 2)
        Me.btnGo.Name = "btnGo"
        Me.btnGo.Size = New System.Drawing.Size(40, 23)
        Me.btnGo.TabIndex = 4
        Me.btnGo.Text = "Go"
        Me.btnGo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tbxSearchString
        '
        Me.tbxSearchString.Location = New System.Drawing.Point(144, 3)
        Me.tbxSearchString.Name = "tbxSearchString"
        Me.tbxSearchString.Size = New System.Drawing.Size(136, 20)
        Me.tbxSearchString.TabIndex = 3
        '
        'lblSearch
        '
        Me.lblSearch.Location = New System.Drawing.Point(8, 2)
        Me.lblSearch.Name = "lblSearch"
        Me.lblSearch.Size = New System.Drawing.Size(128, 23)
        Me.lblSearch.TabIndex = 0
        Me.lblSearch.Text = "&Knowledge Base"
        Me.lblSearch.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'objMainStatusBar
        '
        Me.objMainStatusBar.Location = New System.Drawing.Point(0, 544)
        Me.objMainStatusBar.Name = "objMainStatusBar"
        Me.objMainStatusBar.Size = New System.Drawing.Size(792, 22)
        Me.objMainStatusBar.TabIndex = 1
        '
        'objMainPanel
        '
        Me.objMainPanel.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.objMainPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.objMainPanel.Location = New System.Drawing.Point(0, 44)
        Me.objMainPanel.Name = "objMainPanel"
        Me.objMainPanel.Size = New System.Drawing.Size(792, 496)
        Me.objMainPanel.TabIndex = 0
        '
        'ContextMenuNew
        '
        Me.ContextMenuNew.Name = "ContextMenuNew"
        Me.ContextMenuNew.Size = New System.Drawing.Size(61, 4)
        '
        'ContextMenuRun
        '
        Me.ContextMenuRun.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.ContextMenuRun.Name = "ContextMenuRun"
        Me.ContextMenuRun.Size = New System.Drawing.Size(2, 4)
        '
        'imglistTabImages
        '
        Me.imglistTabImages.ImageStream = CType(resources.GetObject("imglistTabImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imglistTabImages.TransparentColor = System.Drawing.Color.Transparent
        Me.imglistTabImages.Images.SetKeyName(0, "")
        Me.imglistTabImages.Images.SetKeyName(1, "")
        Me.imglistTabImages.Images.SetKeyName(2, "")
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.Controls.Add(Me.objMainPanel)
        Me.Controls.Add(Me.objMainToolbarPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GalvaVik Designer"
        Me.objMainToolbarPanel.ResumeLayout(False)
        Me.objMainToolbarPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

#End Region

    Friend Event CloseStatusDialog As CloseStatusDialogEventHandler
    Friend ReadOnly Property RaiseCloseStatusDialogEvent() As CloseStatusDialogDelegate
        Get
            Return _CloseStatusDialog
        End Get
    End Property
    Friend ReadOnly Property RaiseBuildCompleteEvent() As RaiseBuildCompleteEventDelegate
        Get
            Return _RaiseBuildCompleteEvent
        End Get
    End Property
    Friend ReadOnly Property RaiseBuildStartEvent() As RaiseBuildStartEventDelegate
        Get
            Return _RaiseBuildStartEvent
        End Get
    End Property

    Friend Sub RaiseCloseStatusDialogEventHandle()
        If BuildProgressEventHandler.BuildDialogIsOpen Then
            RaiseEvent CloseStatusDialog()
        End If
    End Sub

    Friend Sub RaiseBuildCompleteEventHandle(ByVal sender As Object, ByVal args As BuildCompleteEventArgs)
        BuildProgressEventHandler.BuildInProgress = False
        If Not Exiting Then
            BuildMenuHandler.StopBuild = False
            If args.BuildWasSuccessful Then
                If BuildMenuHandler._buildCurrentPage = False Then
                    'should only restart the time when doing a full build it was white before
                    AppInfoSettings.Current.SetOptionValue("RegenerateFilesOlderThan", Date.Now.ToBinary, Nothing, GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
                End If
                'reset paths
                DeploymentTools.MyFilesBuilt.Clear()
            End If

            RaiseEvent BuildComplete(sender, args)
            If SetOverwriteROFilesToFalsePending Then
                CanOverwriteReadOnlyFiles = False
                SetOverwriteROFilesToFalsePending = False
            End If
            Instance.UpdateToolBarBuildCount(ActivationClient.BuildNum)
        End If
    End Sub

    Friend Sub RaiseBuildStartEventHandle()
        BuildProgressEventHandler.BuildInProgress = True
        RaiseEvent BuildStart()
    End Sub

End Class

End Namespace
