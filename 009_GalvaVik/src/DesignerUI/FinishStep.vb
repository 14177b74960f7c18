Imports System.IO
Imports System.Management
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Logging

Namespace DesignerUI
''' <summary>
''' The application step of the Application Wizard (Step6): name, namespace, folder and virtual
''' directory of the application, the folder pages are created in, and whether it serves a RESTful
''' API. A new application gets a free name, and its namespace, virtual directory and folder follow
''' the name; an application being edited shows its own values with name, namespace and folder
''' greyed out. The type step (Step5) decides the application and SharePoint type, and sets the
''' flags that make this step load its fields again. FinishProcessor validates the values.
''' </summary>
Partial Friend Class FinishStep
    Inherits BaseAppWizardStep

    ''' <summary>Loads name, namespace and folder from the application being edited on the next show.</summary>
    Friend _shouldGreyOutSomeFields As Boolean
    ''' <summary>False until the fields are loaded; cleared to load them again on the next show.</summary>
    Friend _UIFieldsInitialized As Boolean

    Friend Property UseRestfulAPI() As Boolean
    ''' <summary>Set when the type step changed the REST choice, which then wins over the application's.</summary>
    Friend Property TypeForceChange() As Boolean
    ''' <summary>Set when the type step changed the SharePoint version of the application being edited.</summary>
    Friend Property AppTypeForceChange() As Boolean

    Friend Sub New(ByVal isEditMode As Boolean)
        MyBase.New()
        InitializeComponent()
        Me.IsEditMode = isEditMode
        _shouldGreyOutSomeFields = isEditMode
    End Sub

    Friend ReadOnly Property AppName() As String
        Get
            Return txtAppName.Text.Trim()
        End Get
    End Property

    Friend ReadOnly Property DirectoryName() As String
        Get
            Return txtAppDirectory.Text.Trim()
        End Get
    End Property

    ''' <summary>The code language the application is created or changed to.</summary>
    Friend ReadOnly Property AppCodeLang() As CodeLanguage
        Get
            Return DesignerSettings.Current.CodeLanguage
        End Get
    End Property

    Private ReadOnly Property SharePointChosen() As Boolean
        Get
            Dim typeStep As ApplicationType = CType(Wizard, AppWizard).Step5
            Return typeStep.IsBuilt AndAlso (typeStep.MSsharept07.Checked OrElse typeStep.MSsharept10.Checked)
        End Get
    End Property

    ''' <summary>
    ''' SharePoint when the type step checks a SharePoint version; else the type of the application
    ''' being edited, or the designer's default type for a new one.
    ''' </summary>
    Friend ReadOnly Property ApplicationTypeName() As String
        Get
            Dim appType As SharedUtils.ApplicationProjectType = DesignerSettings.Current.ApplicationType
            If IsEditMode Then appType = AppInfoSettings.Current.GetAppType()
            If SharePointChosen Then
                appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
            ElseIf Not IsEditMode AndAlso appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
                appType = SharedUtils.ApplicationProjectType.WebSite
            End If
            Return SharedUtils.GetAppTypeString(appType)
        End Get
    End Property

    ''' <summary>The SharePoint version of a SharePoint application, "" for any other type.</summary>
    Friend ReadOnly Property SharePointTypeName() As String
        Get
            If ApplicationTypeName <> SharedUtils.GetAppTypeString(SharedUtils.ApplicationProjectType.WebApplicationForSharePoint) Then Return ""
            If SharePointChosen AndAlso CType(Wizard, AppWizard).Step5.MSsharept10.Checked Then
                Return SharedUtils.GetSPTypeString(SharedUtils.SharePointType.SP2010)
            ElseIf SharePointChosen OrElse Not IsEditMode Then
                Return SharedUtils.GetSPTypeString(SharedUtils.SharePointType.SP2007)
            End If
            Return SharedUtils.GetSPTypeString(AppInfoSettings.Current.GetSPType())
        End Get
    End Property

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        If Not IsNothing(e) Then
            Tracking.SaveTrack(Name, TrackItem.UserAction.Start, "")
        End If
        MyBase.OnShowStep(e)
        If Not _UIFieldsInitialized OrElse ForceInitialize Then InitializeUIFields()
        ForceInitialize = False
        IsVisibleOnce = True
        Wizard.NextEnabled = True
        If txtAppName.Enabled Then txtAppName.Focus()
    End Sub

    Private Sub InitializeUIFields()
        If IsEditMode AndAlso _shouldGreyOutSomeFields Then
            Dim aiSettings As AppInfoSettings = CType(Wizard, AppWizard).AISettings
            If aiSettings Is Nothing Then aiSettings = AppInfoSettings.Current
            txtAppName.Text = aiSettings.GetOptionString("Name", Nothing)
            txtAppNamespace.Text = aiSettings.GetOptionString("Namespace", Nothing)
            txtAppDirectory.Text = SharedUtils.GetApplicationDirectory()
            txtAppVirtualDirectory.Text = aiSettings.GetOptionString("VirtualDirectory", Nothing)
            If Not TypeForceChange Then UseRestfulAPI = ApplicationFunctions.GetRestfulEnabled()
            cmbCreatePagesIn.Items.Clear()
            PopulatePageLocationList()
            _shouldGreyOutSomeFields = False
        ElseIf Not IsEditMode AndAlso txtAppName.Text = "" Then
            txtAppName.Text = GetFreeAppName()
        End If
        txtAppName.Enabled = Not IsEditMode
        txtAppNamespace.Enabled = Not IsEditMode
        txtAppDirectory.Enabled = Not IsEditMode
        btnBrowse.Enabled = Not IsEditMode
        cbxRESTful.Checked = UseRestfulAPI
        TypeForceChange = False
        AppTypeForceChange = False
        _UIFieldsInitialized = True
    End Sub

    ''' <summary>MyApp1, MyApp2, ... : the first name with no folder of that name in the applications folder.</summary>
    Private Function GetFreeAppName() As String
        Dim i As Integer = 1
        While Directory.Exists(Path.Combine(ApplicationsFolder(), "MyApp" & i))
            i += 1
        End While
        Return "MyApp" & i
    End Function

    ''' <summary>The folder a new application is created in: the folder above the one shown, else My Documents.</summary>
    Private Function ApplicationsFolder() As String
        Dim parent As String = Nothing
        If txtAppDirectory.Text.Trim() <> "" Then parent = Path.GetDirectoryName(txtAppDirectory.Text.Trim())
        If String.IsNullOrEmpty(parent) Then parent = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Return parent
    End Function

    ''' <summary>For a new application the namespace, virtual directory and folder follow the name.</summary>
    Private Sub txtAppName_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAppName.TextChanged
        If IsEditMode Then Return
        txtAppNamespace.Text = AppName
        txtAppVirtualDirectory.Text = AppName
        txtAppDirectory.Text = Path.Combine(ApplicationsFolder(), AppName)
        ShouldValidate = True
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse.Click
        Using dlg As New FolderBrowserDialog()
            dlg.SelectedPath = ApplicationsFolder()
            If dlg.ShowDialog(Me) = DialogResult.OK Then txtAppDirectory.Text = Path.Combine(dlg.SelectedPath, AppName)
        End Using
    End Sub

    Private Sub cbxRESTful_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbxRESTful.CheckedChanged
        UseRestfulAPI = cbxRESTful.Checked
    End Sub

    ''' <summary>
    ''' Lists the application folder and those of its folders the build reads pages from and
    ''' ASP.NET serves them from (no App_ folder) as the places new pages can go, the
    ''' application folder first and chosen.
    ''' </summary>
    Friend Sub PopulatePageLocationList()
        Dim appDir As String = SharedUtils.GetApplicationDirectory()
        If String.IsNullOrEmpty(appDir) OrElse Not Directory.Exists(appDir) Then Return
        cmbCreatePagesIn.Items.Add(Path.GetFileName(appDir.TrimEnd("\"c, "/"c)))
        For Each folder As String In Directory.GetDirectories(appDir)
            Dim name As String = Path.GetFileName(folder)
            If Not ApplicationFunctions.IsReservedApplicationFolder(name, False) AndAlso CommonUtils.IsValidPageDirectory(name) AndAlso Not name.StartsWith("App_", StringComparison.OrdinalIgnoreCase) Then cmbCreatePagesIn.Items.Add(name)
        Next
        cmbCreatePagesIn.SelectedIndex = 0
    End Sub

End Class
End Namespace
