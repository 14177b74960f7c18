Imports GalvaVik.Designer
Imports GalvaVik.Designer.CommonUtils
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.Telescope
Imports GalvaVik.DesignerUI.Telescope.UIHelpers
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Web.UI
Imports Genghis.Windows.Forms
Imports System.Xml
Imports System.Xml.Xsl
Imports System.Windows.Forms.VisualStyles
Imports System.Web.UI.WebControls
Imports ComponentFactory.Krypton.Navigator


Namespace DesignerUI
''' <summary>
''' Summary of codeTelescopeUserControl.
''' </summary>
Partial Class codeTelescopeUserControl
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ContextMenuCode As ContextMenu
    Friend WithEvents ContextSubMenuCode As ContextMenu
    Friend WithEvents miEditCode As CoolMenuItem
    Friend WithEvents miInsertCode As CoolMenuItem
    Friend WithEvents miDeleteCode As CoolMenuItem
    Friend WithEvents miCommentOutCode As CoolMenuItem
    Friend WithEvents miCodeCustomization As CoolMenuItem
    Friend WithEvents miPageProperties As CoolMenuItem

    ''' <summary>
    ''' These pages are built by field initializers, so they already exist before the constructor
    ''' body and InitializeComponent run.
    ''' </summary>
    Private WithEvents codeTab As New KryptonPage
    Private WithEvents dbTab As New KryptonPage
    Private WithEvents docTab As New KryptonPage

#End Region

    ' Initlized is to single instance Main Form Initializtion
    Private _initialized As Boolean = False
    Friend WithEvents imglistTabImages As ImageList
    Dim imgList As ImageList
#Region " components Initializer "
    Friend WithEvents codeTelescopePanel As System.Windows.Forms.Panel
    Friend WithEvents bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents mainPanel As System.Windows.Forms.Panel
    Friend WithEvents middlePanel As System.Windows.Forms.Panel
    Friend WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Friend WithEvents btnAdvanced As System.Windows.Forms.Button
    Friend WithEvents btnExpand As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents btnInsertCode As System.Windows.Forms.Button
    Friend WithEvents treeViewLabelPanel As System.Windows.Forms.Panel
    Friend WithEvents tabsNavigator As ComponentFactory.Krypton.Navigator.KryptonNavigator
    Friend WithEvents tabsPanel As System.Windows.Forms.Panel
    Friend WithEvents treeViewPanel As System.Windows.Forms.Panel
    Friend WithEvents rightPanel As System.Windows.Forms.Panel
    Friend WithEvents browserControlLabelPanel As System.Windows.Forms.Panel
    Friend WithEvents browserControlPanel As System.Windows.Forms.Panel
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents AxWebBrowser1 As AxSHDocVw.AxWebBrowser
    Friend WithEvents lblTreeView As System.Windows.Forms.Label
    Friend WithEvents lblBrowserControl As System.Windows.Forms.Label
    Friend WithEvents treeViewToolTip As System.Windows.Forms.ToolTip
    Private WithEvents CustomPalette As New ComponentFactory.Krypton.Toolkit.KryptonPalette()

#End Region

#Region " Constants "
    ''' <summary>
    ''' Folder constants start and end with a backslash, so a base path, folder and file name join
    ''' by plain concatenation without extra separators.
    ''' </summary>
    Friend Const codeTelescopeHTMLfolder As String = "\DesignerUI\CodeTelescope\Html\"
    Private Const codeTelescopeImagesfolder As String = "\DesignerUI\CodeTelescope\Images\"
    Friend Const codeTelescopeXMLfolder As String = "\DesignerUI\CodeTelescope\XML\"
    Private Const codeTelescopefolder As String = "\DesignerUI\CodeTelescope\"
    Private Const codeTelescopeXMLfile As String = "OverridesEventsProperties.xml"
    Private Const codeTelescopeXMLStyleSheetFile As String = "OverridesEventsProperties.xml"
    Private Const codeTelescopeCommentTemplateFile As String = "commentTemplate.html"

    Private codeTelescopeApplicationFolder As String
    Private totalPathToXMLfile As String
    Private Const codeTelescopeHTMLfile As String = "htmlMap.xml"

#End Region

#Region "class variables"


#End Region

#Region "Form variables"
    ' This is the handle to the instance of the wizard.
    Private WithEvents _mainFormInstance As MainForm = Nothing

    ''' <summary>
    ''' Tokens in ${...} form, matched literally as whole strings.
    ''' </summary>
    Private Const parameterizedControlName As String = "${ControlName}"
    Private Const parameterizedCommentName As String = "${Comment}"
    Private Const parameterizedTitleName As String = "${Title}"

#Region "Tag names in XML Files"
    ''' <summary>
    ''' Element names that separate the VB entries from the C# entries in the XML files.
    ''' </summary>
    Private Const vbTagNameInXMLFiles As String = "vb"
    Private Const csTagNameInXMLFiles As String = "csharp"
#End Region

#Region "wizard classes"
    Private _binder As BindingWizard
    Private _telescope As Telescope
    ''' <summary>
    ''' Set to False in both constructors before any tree work starts.
    ''' </summary>
    Private _treeUpdateInProgress As Boolean
#End Region
#Region "Ui classes"
    Friend WithEvents newPictureBox As PictureBox
#End Region
#Region "Code Telescope Class Objects"
    Friend xDoc As XmlDocument
    Friend xDocStyleSheet As XmlDocument
#End Region

#Region "Variables used to represent state of the page"
    Private _isInitializedFromTrackBarInit As Boolean
    Private _isTreeNodeSelected As Boolean = False

#End Region

#End Region


#Region "Class Properties"
    Private _cbf As ComponentDefinition
#End Region

    Friend currentlyInLayerOne As Boolean
    Friend currentlyInLayerTwo As Boolean
    Friend currentlyInLayerThree As Boolean
    Friend currentlyInLayerFour As Boolean
    Friend currentlyInLayerFive As Boolean
    Private _isDoubleClicked As Boolean

#Region "Public Methods"
    Private _selectedTier As String
    Private _schemaManager As SchemaManager
    Private _stopAtNTier As Boolean = False
    Private _editedFilePath As String = ""

    ''' <summary>
    ''' Stays Nothing until assigned, so its Tick handler cannot fire before then.
    ''' </summary>
    Private WithEvents _timer As Windows.Forms.Timer = Nothing
    Private _currentMousePosition As Point

#End Region


    Friend Sub New()
        _mainFormInstance = MainForm.Instance
        imgList = New ImageList
        ' Order fixes the indexes: logo is 0, wizard image is 1, tab icon is 2. Inserting an image
        ' earlier shifts every later index.
        imgList.Images.Add(MainForm.LoadImageResource("GalvaVikLogo.gif"))
        imgList.Images.Add(MainForm.LoadImageResource("application_wizard.gif"))
        imgList.Images.Add(MainForm.LoadImageResource("CodeTelescopeTabIcon.gif"))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Instantiate the telescope.
        _telescope = New Telescope

        ' Add any initialization after the InitializeComponent() call.
        'initialize the persistent settings for Telescope.
        TelescopeSettings.IsTreeExpanded = True


        'initialize new vars
        _treeUpdateInProgress = False

        codeTelescopeApplicationFolder = SharedUtils.GetDesignerPath("", "")
        Telescope.Settings.ApplicationName = ApplicationFunctions.GetApplicationName()

        ' Must follow InitializeComponent, which creates TreeView1. The tree takes its images from
        ' Lense.ImgList, not from imgList.
        TreeView1.ImageList = Lense.ImgList
        TreeView1.ImageIndex = -1
        TreeView1.SelectedImageIndex = -1

        ' Initialized is to single instance Main Form Initializtion
        _initialized = False

        ' Telescope is contained in a NTierUserControl , Once Default.aspx is shown
        ' event is fired to update control
        _stopAtNTier = False



    End Sub

    ''' <summary>
    ''' Performs the same steps in the same order as the parameterless constructor; a change to one
    ''' must be repeated in the other.
    ''' </summary>
    Friend Sub New(ByVal isTrue As Boolean)
        _mainFormInstance = MainForm.Instance
        imgList = New ImageList
        imgList.Images.Add(MainForm.LoadImageResource("GalvaVikLogo.gif"))
        imgList.Images.Add(MainForm.LoadImageResource("application_wizard.gif"))
        imgList.Images.Add(MainForm.LoadImageResource("CodeTelescopeTabIcon.gif"))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Instantiate the telescope.
        _telescope = New Telescope

        ' Add any initialization after the InitializeComponent() call.
        'initialize the persistent settings for Telescope.
        TelescopeSettings.IsTreeExpanded = True


        'initialize new vars
        _treeUpdateInProgress = False

        codeTelescopeApplicationFolder = SharedUtils.GetDesignerPath("", "")
        Telescope.Settings.ApplicationName = ApplicationFunctions.GetApplicationName()

        TreeView1.ImageList = Lense.ImgList
        TreeView1.ImageIndex = -1
        TreeView1.SelectedImageIndex = -1

        ' Initialized is to single instance Main Form Initializtion
        _initialized = False

        ' Telescope is contained in a NTierUserControl , Once Default.aspx is shown
        ' event is fired to update control
        _stopAtNTier = False

    End Sub


    ''' <summary>
    ''' Blocking variant for a caller that waits on the event. Set runs after the handler returns,
    ''' and the handler catches exceptions from the refresh, so a failed refresh still releases the
    ''' waiting thread.
    ''' </summary>
    Friend Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs, ByRef done As System.Threading.AutoResetEvent)
        HandleEntityChange(sender, e)
        done.Set()

    End Sub


    Protected Sub HandleEntityChange(ByVal sender As Object, ByVal e As EntityChangeEventArgs)
        Try
            ' Only a change of type All triggers a refresh; every other change type is ignored
            ' here.
            If e.Type = EntityChangeEventArgs.EntityType.All Then
                ' Held True for the whole refresh and reset in Finally; anything reading
                ' StopAtNTier during RefreshCodeTelescope sees True.
                StopAtNTier = True
                ' We will come back to this point only after the entity change has been accomplished
                ' so if any event handler blindly assumes that the change has already been reflected
                ' in the compoenent definition, it'll be a false assumption.  The scenario of interest
                ' is in code telescope, when it updates the mini-telescope based on changes in the 
                ' higher layer.  However, assumptions reflecting upon mini changes in higher layers
                ' can be safely validated on the atomic nodes.  When we enter the if, all this change
                ' has all been done and reflected without care for synchronization overhead 
                RefreshCodeTelescope()

            End If


        Catch ex As Exception
            ' Type and Action are logged as their integer values, so the log shows numbers, not
            ' enum names.
            Dim detailedMessage As String = "type:" & CInt(e.Type) & " Action: " & CInt(e.Action) & " Name:" & e.Name
            LogEvent("Error while handling refresh event", detailedMessage, "EntityChangeEventHandler.RaiseEntityChangeEvent", ex, EventLogEntryType.Error)
        Finally
            ' Runs even when the refresh throws, so StopAtNTier never stays True after a failed
            ' refresh.
            StopAtNTier = False

        End Try
    End Sub

End Class
End Namespace
