' Wizard step where the user picks the application type from a checkbox tree: Web, Mobile and
' RESTful API at the top level, plus a parent MSsharept node with two version children. OnShowStep
' calls InitRadioButtons, which builds the tree through BuildTree and ClearTree and then checks
' and greys nodes from the wizard's stored settings, the Step1 theme and the framework version.
' ApplicationTypeList_BeforeCheck vets each user toggle: it keeps the REST node and the MSsharept
' branch mutually exclusive, mirrors the REST choice onto Step6's cbxRESTful box and UseRestfulAPI
' flag, and sets the framework version or the Step1 theme. All of these share the _isAtInit flag,
' which makes BeforeCheck ignore check changes made by code while it is set; a grey ForeColor
' marks a node as locked. On validation the step re-checks the REST prerequisites, and
' SaveSettings stores the Mobile choice.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports BaseClasses
Imports System.Reflection
Imports System.IO
Imports System.Windows.Forms

Namespace DesignerUI
Friend Class ApplicationType
    Inherits BaseAppWizardStep

    ''' <summary>
    ''' Shared fields, so one value is seen by every instance of this step.
    ''' </summary>
    Public Shared secType As String = "None"
    Public Shared roleType As String = "None"
    ''' <summary>
    ''' Re-entrancy guard: while True, ApplicationTypeList_BeforeCheck returns at once, so Checked
    ''' changes made by code here are not vetted again as if the user had made them.
    ''' </summary>
    Private _isAtInit As Boolean = False
    ''' <summary>
    ''' Resource names passed to MainForm.LoadImageResource by LoadImage; all three SharePoint-named
    ''' constants hold the same resource.
    ''' </summary>
    Const ImageWebApp = "ApplicationWizard.ApplicationTypeWebApplication.jpg"
    Const ImageMobile = "ApplicationWizard.ApplicationTypeMobile.jpg"
    Const ImageRESTful = "ApplicationWizard.ApplicationTypeRESTfulAPI.jpg"
    Const ImageSharept = "ApplicationWizard.ApplicationTypeMicrosoftSharePoint.jpg"
    Const ImageSharept10 = "ApplicationWizard.ApplicationTypeMicrosoftSharePoint.jpg"
    Const ImageSharept07 = "ApplicationWizard.ApplicationTypeMicrosoftSharePoint.jpg"
    ''' <summary>
    ''' Hides the base member of the same name; False until InitRadioButtons first runs, after which
    ''' the tree is rebuilt only in edit mode.
    ''' </summary>
    Shadows isInitialized As Boolean
    Public IsBuilt As Boolean = False
    ''' <summary>
    ''' Cleared at the end of InitRadioButtons, so it only forces one rebuild unless a caller passes
    ''' EditMode again.
    ''' </summary>
    Dim AppWizEditMode As Boolean
    ''' <summary>
    ''' Keeps the constructor's edit-mode value for the life of the step; BeforeCheck reads it to
    ''' decide whether Step6 must be pushed to revalidate.
    ''' </summary>
    Dim AppWizEditModeCheck As Boolean
    ''' <summary>
    ''' Set by BeforeCheck whenever a REST or SharePoint choice actually changes; nothing in this
    ''' class resets it.
    ''' </summary>
    Public ChangesMade As Boolean = False
    ''' <summary>
    ''' Raised by the AfterCheck handler when the Web or Mobile node changes.
    ''' </summary>
    Public shouldRefresh As Boolean = False
    Private _originalAuth As String = ""
    Private _originalRole As String = ""
    Private _originalTestMode As Boolean = False
    Friend WithEvents Webapp As TreeNode
    Friend WithEvents Restapi As TreeNode
    Friend WithEvents MSsharept As TreeNode
    Friend WithEvents MobApp As TreeNode
    Friend WithEvents MSsharept10 As TreeNode
    Friend WithEvents MSsharept07 As TreeNode
    ''' <summary>
    ''' Set once VerifyTrust succeeds, so ValidateForRestful does not ask for trust again on later
    ''' validations.
    ''' </summary>
    Public fullTrustAcceptedForRestful As Boolean = False

    ''' <summary>
    ''' These texts are both the node labels and the keys that BeforeCheck, AfterCheck and LoadImage
    ''' compare against, so changing a label changes which branch a node takes.
    ''' </summary>
    Friend Const WebApplication As String = "Web"
    Const Mobile As String = "Mobile"
    Const RESTfulAPI As String = "RESTful API"
    Const MSSharepnt As String = "Microsoft Sharepoint"
    Const MSSharepnt2010 As String = "SharePoint 2010"
    Const MSSharepnt2007 As String = "SharePoint 2007"

    Friend Sub New(ByVal isEditMode As Boolean)
        MyBase.New()
        ' Guard is up during InitializeComponent so that any check events raised while the
        ' designer code sets up the tree are ignored.
        _isAtInit = True
        InitializeComponent()
        Me.AppWizEditMode = isEditMode
        Me.AppWizEditModeCheck = isEditMode
        ' Forces the first OnShowStep to build and populate the tree.
        isInitialized = False
        _isAtInit = False
    End Sub

    ''' <summary>
    ''' Runs each time the step is shown; InitRadioButtons rebuilds only on first show or in edit
    ''' mode, otherwise the user's earlier checks are kept.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        InitRadioButtons()
        ApplicationTypeList.Select()
        ApplicationTypeList.Focus()
        Me.ActiveControl = ApplicationTypeList
        ' FinishEnabled is changed only when the call comes with event args, not when the method
        ' is called directly with Nothing.
        If Not (e Is Nothing) Then
            Wizard.FinishEnabled = False
        End If
    End Sub



    ''' <summary>
    ''' Recreates all six nodes and rebinds the WithEvents node fields to them, so any earlier node
    ''' references go stale after a rebuild.
    ''' </summary>
    Private Sub BuildTree()
        Dim didSetAtInit As Boolean = False

        ' Raises the guard only if no caller already has it up, and lowers it only in that case,
        ' so a nested call never clears a caller's guard.
        If Not _isAtInit Then
            _isAtInit = True
            didSetAtInit = True
        End If

        If ApplicationTypeList Is Nothing Then
            ApplicationTypeList = New TreeView()
        End If

        ' Nodes are cleared before adding, so repeated calls in edit mode never duplicate entries.
        ApplicationTypeList.Nodes.Clear()
        ApplicationTypeList.CheckBoxes = True
        Webapp = ApplicationTypeList.Nodes.Add(WebApplication)
        MobApp = ApplicationTypeList.Nodes.Add(Mobile)
        Restapi = ApplicationTypeList.Nodes.Add(RESTfulAPI)
        MSsharept = ApplicationTypeList.Nodes.Add(MSSharepnt)
        MSsharept07 = MSsharept.Nodes.Add(MSSharepnt2007)
        MSsharept10 = MSsharept.Nodes.Add(MSSharepnt2010)

        ' SaveSettings relies on this flag to know that MobApp exists.
        IsBuilt = True

        ClearTree()

        ' Expanded once here and never collapsed, because BeforeCollapse cancels every collapse.
        ApplicationTypeList.ExpandAll()

        If didSetAtInit Then
            _isAtInit = False
        End If

    End Sub


    ''' <summary>
    ''' Unchecks every node under the guard; it dereferences the node fields, so BuildTree must have
    ''' run first.
    ''' </summary>
    Private Sub ClearTree()
        Dim didSetAtInit As Boolean = False
        If Not _isAtInit Then
            _isAtInit = True
            didSetAtInit = True
        End If

        Webapp.Checked = False
        Restapi.Checked = False
        MobApp.Checked = False
        MSsharept.Checked = False
        MSsharept10.Checked = False
        MSsharept07.Checked = False

        If didSetAtInit Then
            _isAtInit = False
        End If

    End Sub

    ''' <summary>
    ''' Passing EditMode True forces the next rebuild even after the first show; passing False
    ''' leaves the stored mode alone.
    ''' </summary>
    Friend Sub InitRadioButtons(Optional ByVal EditMode As Boolean = False)
        If EditMode Then
            AppWizEditMode = EditMode
        End If
        Dim AppWiz As AppWizard = DirectCast(Wizard, AppWizard)
        ' Skips the whole rebuild once initialized unless edit mode is set, then always marks the
        ' step initialized and clears edit mode.
        If Not isInitialized OrElse AppWizEditMode Then
            Call BuildTree()
            Dim TreeNodeNameStart As String = ""
            ' Mobile is taken as chosen when either the StartMobile.aspx page exists under the
            ' application's Menu Panels folder or the stored GenerateMobApplication option is
            ' True; Mobile always comes with Web checked.
            If System.IO.File.Exists(SharedUtils.GetApplicationDirectory() + "\" + "Menu Panels\" + "StartMobile.aspx") OrElse AppWiz.AISettings.GetOptionBoolean("GenerateMobApplication", Nothing, False) Then   'Changed so that the Build Wizard does not need to be run first
                TreeNodeNameStart = Mobile
                Webapp.Checked = True
                MobApp.Checked = True
            End If

            ' In edit mode an app that already has REST enabled shows the REST node checked and
            ' greys the whole MSsharept branch, which BeforeCheck then refuses to check.
            If AppWizEditMode Then
                If ApplicationFunctions.GetRestfulEnabled Then
                    ' The application's own choice is shown, not checked as by the user (which would move it to .NET 4.5).
                    _isAtInit = True
                    Restapi.Checked = True
                    _isAtInit = False
                    ' The application step's box follows the node, as when the user checks it.
                    AppWiz.Step6.cbxRESTful.Enabled = True
                    AppWiz.Step6.cbxRESTful.Checked = True
                    ''greyout the other options 
                    MSsharept.ForeColor = Color.Gray
                    MSsharept10.ForeColor = Color.Gray
                    MSsharept07.ForeColor = Color.Gray
                End If
            End If

            ' Greys or checks nodes from the stored app type; for example, a stored SharePoint app
            ' of SP2010 type checks MSsharept10 and greys REST, the parent and both children, so
            ' none of them can be toggled.
            Select Case AppWiz.AISettings.GetAppType()
                Case SharedUtils.ApplicationProjectType.WebSite
                    'shared db app is really is an app type of web
                    If AppWizEditMode Then
                        If SharedUtils.IsModernFamily(AppWiz.Step1.SelectedTheme) OrElse _
                                    SharedUtils.IsModernGrid(AppWiz.Step1.SelectedTheme) OrElse _
                                    DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_0 OrElse _
                                    DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5 Then
                            'cannot change apptype with layout changes
                            MSsharept.ForeColor = Color.Gray
                            MSsharept10.ForeColor = Color.Gray
                            MSsharept07.ForeColor = Color.Gray
                        End If
                        ' Outside the SharePoint case, MSsharept07 is greyed unless the current
                        ' stored settings say SharePoint app of SP2013 type.
                        If AppInfoSettings.Current.GetAppType() <> SharedUtils.ApplicationProjectType.WebApplicationForSharePoint OrElse
                            AppWiz.AISettings.GetSPType <> SharedUtils.SharePointType.SP2013 Then
                            MSsharept07.ForeColor = Color.Gray
                        End If
                    End If

                Case SharedUtils.ApplicationProjectType.WebApplicationForSharePoint
                    Select Case AppWiz.AISettings.GetSPType()
                        Case SharedUtils.SharePointType.SP2013
                            ' Unlike the Restapi line above, these checks run with the guard down,
                            ' so they pass through ApplicationTypeList_BeforeCheck like a user
                            ' click.
                            MSsharept07.Checked = True
                            Restapi.ForeColor = Color.Gray
                            MSsharept.ForeColor = Color.Gray
                        Case SharedUtils.SharePointType.SP2010
                            MSsharept10.Checked = True
                            Restapi.ForeColor = Color.Gray
                            MSsharept10.ForeColor = Color.Gray
                            MSsharept07.ForeColor = Color.Gray
                            MSsharept.ForeColor = Color.Gray

                    End Select
            End Select
            ' An empty start name means Mobile was not detected, so Web is the default; at least
            ' one of Web and Mobile ends up checked.
            If TreeNodeNameStart = "" Then Webapp.Checked = True

            ' An empty name makes LoadImage show the Web image.
            Call LoadImage(TreeNodeNameStart)

        End If
        AppWizEditMode = False
        isInitialized = True

    End Sub

    ''' <summary>
    ''' Cancelling every collapse keeps all nodes, including the two version children, visible at
    ''' all times.
    ''' </summary>
    Private Sub ApplicationTypeList_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles ApplicationTypeList.BeforeCollapse
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Handles the step's ValidateStep event when the wizard validates this step.
    ''' </summary>
    Private Sub ApplicationTypeStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep


        Dim AW As AppWizard = DirectCast(Wizard, AppWizard)
        ' Only a REST choice on Step6 needs extra checks; on failure the step is marked invalid,
        ' the move is cancelled and the wizard is taken back to this step.
        If Not IsNothing(AW) AndAlso AW.Step6.UseRestfulAPI AndAlso Not ValidateForRestful(AW) Then
            Me.IsValidated = False
            e.Cancel = True
            AW.Enabled = True
            If AW.CurrentStep IsNot Me Then
                AW.JumpToStep(Me)
            End If
        End If

        ' Runs whether or not validation passed, so the Mobile choice is stored either way.
        Call SaveSettings()

    End Sub


    ''' <summary>
    ''' Returns True only if full trust has been accepted (or is not needed) and the SQL CE 4.0
    ''' driver is installed.
    ''' </summary>
    Private Function ValidateForRestful(ByVal appWiz As AppWizard) As Boolean


        ' Trust is asked for when not yet accepted and either a new app is being created, or REST
        ' is chosen on Step6 while the app's settings do not have REST enabled.
        If (Not fullTrustAcceptedForRestful AndAlso appWiz.CreatingNewApp) OrElse _
                (Not fullTrustAcceptedForRestful AndAlso Not BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled AndAlso appWiz.Step6.UseRestfulAPI) Then
            If Not appWiz.Step2.userDatabaseServerSelection1.VerifyTrust(appWiz.Step6.UseRestfulAPI) Then
                Return False
            End If
            ' Caches acceptance so the trust prompt is not shown again for this step instance.
            fullTrustAcceptedForRestful = True
        End If

        'they have chosen restful api and agreed to fulltrust
        Dim sqlce40 = GalvaVik.Designer.CommonUtils.IsSqlCe40Installed()
        ' Without the driver a message is shown and False is returned, which cancels the step in
        ' ValidateStep.
        If (Not sqlce40) Then
            Dim msgSQLCEMissing = New HttpLinkMessage _
                        (MessageBoxButtons.OK, "Microsoft SQL CE 4.0 driver is missing", _
                         "Microsoft SQL CE Version 4.0 is not installed on your system.  Please download and install the SQL CE 4.0 driver, and restart Corvale Studio.", _
                         "Version 4.0 driver", "http://www.microsoft.com/download/en/details.aspx?id=17876", Nothing, Nothing)
            If (Not (msgSQLCEMissing) Is Nothing) Then
                msgSQLCEMissing.ShowDialog()
            End If

            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Runs after any check change, including ones made by code, and moves the selection; changing
    ''' the selection fires BeforeSelect, which loads the matching image.
    ''' </summary>
    Private Sub ApplicationTypeListAfterCheck_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles ApplicationTypeList.AfterCheck
        ' For the parent node the selection goes to the first version child that is not greyed,
        ' MSsharept07 before MSsharept10; if both are grey the selection stays put.
        If e.Node.Text = MSSharepnt Then
            If MSsharept07.ForeColor <> Color.Gray Then
                ApplicationTypeList.SelectedNode = MSsharept07
            ElseIf MSsharept10.ForeColor <> Color.Gray Then
                ApplicationTypeList.SelectedNode = MSsharept10
            End If
        Else
            ApplicationTypeList.SelectedNode = e.Node
        End If
        If e.Node.Text = WebApplication OrElse e.Node.Text = Mobile Then
            shouldRefresh = True
        End If

    End Sub


    Private Sub ApplicationTypeList_NodeMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs) Handles ApplicationTypeList.NodeMouseClick

    End Sub

    ''' <summary>
    ''' Swaps the picture to match the node about to be selected.
    ''' </summary>
    Private Sub ApplicationTypeList_BeforeSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles ApplicationTypeList.BeforeSelect
        Call LoadImage(e.Node.Text)
    End Sub


    ''' <summary>
    ''' Decides every user check change; e.Node.Checked still holds the old state here, so True
    ''' means the node is being unchecked and False means it is being checked.
    ''' </summary>
    Private Sub ApplicationTypeList_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles ApplicationTypeList.BeforeCheck
        Dim clink As TreeNode
        Dim pclink As TreeNode

        ' Changes made by code under the guard are let through untouched.
        If _isAtInit Then
            Return
        End If


        Dim AppWiz As AppWizard = DirectCast(Wizard, AppWizard)

        ' The guard stays up for the rest of the handler so the Checked changes it makes on other
        ' nodes do not re-enter it; Finally lowers it on every Return.
        _isAtInit = True
        Try

            If e.Node.Checked Then
                ' Unchecking is allowed for Web only while Mobile is checked, and for Mobile only
                ' while Web is checked, so one of the two stays checked; these returns skip
                ' LoadImage.
                If e.Node.Text = WebApplication Then
                    If Not MobApp.Checked Then
                        e.Cancel = True
                    End If
                    Return
                ElseIf e.Node.Text = Mobile Then
                    If Not Webapp.Checked Then
                        e.Cancel = True
                    End If
                    Return
                ElseIf e.Node.Text = RESTfulAPI Then
                    ' Unchecking REST also clears both SharePoint versions and turns off and
                    ' disables the REST checkbox on Step6.
                    MSsharept07.Checked = False
                    MSsharept10.Checked = False
                    If AppWiz.Step6.cbxRESTful.Checked Then
                        AppWiz.Step6.cbxRESTful.Enabled = False
                        AppWiz.Step6.cbxRESTful.Checked = False
                        AppWiz.Step6.UseRestfulAPI = False
                        AppWiz.Step6.TypeForceChange = True
                        ' In edit mode Step6 is told to revalidate and rebuild its fields, and the
                        ' framework version is reset to the one stored in the app's settings.
                        If AppWizEditModeCheck Then
                            'in edit mode and restful yes was selected in storedb page
                            'get back in sync...turn off restful 
                            AppWiz.Step6.ShouldValidate = True
                            AppWiz.Step6._shouldGreyOutSomeFields = True
                            AppWiz.Step6._UIFieldsInitialized = False
                            DesignerSettings.Current.FrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
                        End If
                    End If
                    ChangesMade = True
                    Return
                ElseIf e.Node.Text = MSSharepnt Then 'microssoft sharept

                    ' A grey parent cannot be unchecked; otherwise unchecking it also unchecks
                    ' both version children.
                    If MSsharept.ForeColor <> Color.Gray Then
                        ''i just made microsoft sharepoint PARENT node gray so user cant check parent any more
                        MSsharept07.Checked = False
                        MSsharept10.Checked = False
                        ChangesMade = True
                    Else
                        e.Cancel = True
                    End If
                    Return

                ElseIf e.Node.Text = MSSharepnt2007 Then  'sp07
                    ' For a stored SP2013 SharePoint app, a version child can be unchecked only
                    ' while the other one is checked, so one version always stays chosen; a grey
                    ' child cannot be unchecked.
                    If AppWiz.AISettings.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint AndAlso _
                            AppWiz.AISettings.GetSPType() = SharedUtils.SharePointType.SP2013 AndAlso _
                            Not MSsharept10.Checked Then
                        e.Cancel = True
                    ElseIf e.Node.ForeColor = Color.Gray Then '2007 is greyed out
                        e.Cancel = True
                    Else
                        ChangesMade = True
                        MSsharept.Checked = False
                    End If
                    Return
                ElseIf e.Node.Text = MSSharepnt2010 Then


                    If AppWiz.AISettings.GetAppType() = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint AndAlso _
                            AppWiz.AISettings.GetSPType() = SharedUtils.SharePointType.SP2013 AndAlso _
                            Not MSsharept07.Checked Then
                        e.Cancel = True
                    ElseIf e.Node.ForeColor = Color.Gray Then 'sp10 is greyed out
                        e.Cancel = True
                    Else
                        ChangesMade = True
                        MSsharept.Checked = False
                    End If
                    Return
                End If
            ElseIf Not e.Node.Checked Then
                ' Checking REST: a grey REST node is refused, any checked MSsharept branch is
                ' cleared, and Step6's REST box is turned on.
                If e.Node.Text = RESTfulAPI Then
                    If e.Node.ForeColor = Color.Gray Then
                        e.Cancel = True
                        Return
                    Else
                        If MSsharept.Checked Then
                            MSsharept.Checked = False
                            MSsharept10.Checked = False
                            MSsharept07.Checked = False
                        End If
                        If Not AppWiz.Step6.cbxRESTful.Checked Then
                            'click on the restxml it was not selected
                            AppWiz.Step6.cbxRESTful.Enabled = True
                            AppWiz.Step6.cbxRESTful.Checked = True
                            ' If the box did not stay checked after being set, the REST check is
                            ' cancelled and Step6 is left as it is.
                            If Not AppWiz.Step6.cbxRESTful.Checked Then
                                e.Cancel = True
                                Return
                            Else
                                AppWiz.Step6.UseRestfulAPI = True
                                AppWiz.Step6.TypeForceChange = True
                                If AppWizEditModeCheck Then
                                    'in edit mode and restful no was selected in storedb page
                                    AppWiz.Step6.ShouldValidate = True
                                    AppWiz.Step6._shouldGreyOutSomeFields = True
                                    AppWiz.Step6._UIFieldsInitialized = False
                                End If
                            End If
                        End If
                    End If
                    ChangesMade = True
                    ' Every accepted REST check sets the framework version to 4.5.
                    DesignerSettings.Current.FrameworkVersion = DesignerSettings.WhichFrameworkVersion.v4_5
                ElseIf e.Node.Text = WebApplication Then
                    'can not uncheck

                ElseIf e.Node.Text = Mobile Then
                    'can not uncheck

                ElseIf e.Node.Text = MSSharepnt2010 Then

                    ' Checking MSsharept10 unchecks REST and MSsharept07, turns off Step6's REST
                    ' box, and in edit mode pushes Step6 to rebuild its SharePoint fields.
                    If e.Node.ForeColor = Color.Gray Then
                        e.Cancel = True
                        Return
                    Else
                        If Restapi.Checked Then
                            Restapi.Checked = False
                        End If

                        If MSsharept07.Checked Then
                            MSsharept07.Checked = False
                        End If

                        If AppWiz.Step6.cbxRESTful.Checked Then
                            'unclick on restful when version is set to 2010
                            AppWiz.Step6.cbxRESTful.Enabled = False
                            AppWiz.Step6.cbxRESTful.Checked = False
                            AppWiz.Step6.UseRestfulAPI = False
                            AppWiz.Step6.TypeForceChange = True
                            If AppWizEditModeCheck Then
                                'in edit mode and restful no was selected in storedb page
                                AppWiz.Step6.ShouldValidate = True
                                AppWiz.Step6._shouldGreyOutSomeFields = True
                                AppWiz.Step6._UIFieldsInitialized = False
                            End If
                        End If

                        ChangesMade = True
                        If AppWizEditModeCheck Then
                            'in edit mode and sp2010 was selected...   force a change in sharepoint type info
                            AppWiz.Step6.ShouldValidate = True
                            AppWiz.Step6.AppTypeForceChange = True
                            AppWiz.Step6._UIFieldsInitialized = False
                        End If
                        ' Each SharePoint version sets its own theme on Step1: "Inherited2010"
                        ' here, "Inherited" for 2007.
                        AppWiz.Step1.SelectedTheme = "Inherited2010"

                    End If

                ElseIf e.Node.Text = MSSharepnt2007 Then  'sp07
                    ' Same steps as the MSsharept10 branch with the roles of the two version
                    ' children swapped.
                    If e.Node.ForeColor = Color.Gray Then 'sp07 is greyed out
                        e.Cancel = True
                        Return
                    Else

                        If Restapi.Checked Then
                            Restapi.Checked = False
                        End If

                        If MSsharept10.Checked Then
                            MSsharept10.Checked = False
                        End If

                        If AppWiz.Step6.cbxRESTful.Checked Then
                            AppWiz.Step6.cbxRESTful.Enabled = False
                            AppWiz.Step6.cbxRESTful.Checked = False
                            AppWiz.Step6.UseRestfulAPI = False
                            AppWiz.Step6.TypeForceChange = True
                            If AppWizEditModeCheck Then
                                'in edit mode and restful no was selected in storedb page
                                AppWiz.Step6.ShouldValidate = True
                                AppWiz.Step6._shouldGreyOutSomeFields = True
                                AppWiz.Step6._UIFieldsInitialized = False
                            End If
                        End If

                        ChangesMade = True
                        If AppWizEditModeCheck Then
                            'in edit mode and sp2007 was selected...   force a change in sharepoint type info
                            AppWiz.Step6.ShouldValidate = True
                            AppWiz.Step6.AppTypeForceChange = True
                            AppWiz.Step6._UIFieldsInitialized = False
                        End If
                        AppWiz.Step1.SelectedTheme = "Inherited"
                    End If
                ElseIf e.Node.Text = MSSharepnt Then
                    ' Checking the parent when no child is checked also checks one child,
                    ' MSsharept07 first and MSsharept10 if 07 is grey; a grey parent is refused.
                    If Not MSsharept10.Checked And Not MSsharept07.Checked Then 'neither node is checked...
                        If e.Node.ForeColor = Color.Gray Then
                            e.Cancel = True
                            Return
                        Else

                            If Restapi.Checked Then
                                Restapi.Checked = False
                            End If
                            MSsharept.Checked = True
                            If MSsharept07.ForeColor <> Color.Gray Then
                                MSsharept07.Checked = True
                            ElseIf MSsharept10.ForeColor <> Color.Gray Then
                                MSsharept10.Checked = True
                            End If
                            If AppWiz.Step6.cbxRESTful.Checked Then
                                AppWiz.Step6.cbxRESTful.Enabled = False
                                AppWiz.Step6.cbxRESTful.Checked = False
                                AppWiz.Step6.UseRestfulAPI = False
                                AppWiz.Step6.TypeForceChange = True
                                If AppWizEditModeCheck Then
                                    'in edit mode and restful no was selected in storedb page
                                    AppWiz.Step6.ShouldValidate = True
                                    AppWiz.Step6._shouldGreyOutSomeFields = True
                                    AppWiz.Step6._UIFieldsInitialized = False
                                End If
                            End If

                            ChangesMade = True
                        End If
                    End If
                End If

                ' Only leaf nodes are rechecked by code; for a root-level leaf such as Web or
                ' REST, Parent is Nothing and only the node itself is checked.
                If e.Node.Nodes Is Nothing OrElse e.Node.Nodes.Count = 0 Then
                    clink = e.Node
                    pclink = e.Node.Parent
                End If

                ' The user's own toggle is cancelled and replaced by setting the parent and then
                ' the node checked under the guard, so a version child always brings its parent
                ' with it.
                e.Cancel = True
                If pclink IsNot Nothing Then
                    pclink.Checked = True
                End If

                If clink IsNot Nothing Then
                    clink.Checked = True
                End If
            End If

            ' Reached only on the checking path, and on the uncheck branches that have no Return.
            Call LoadImage(e.Node.Text)

        Catch ex As Exception
            _isAtInit = False
        Finally
            _isAtInit = False
        End Try

    End Sub

    ''' <summary>
    ''' Maps a node text to its picture; an empty or unknown text falls back to the Web image.
    ''' </summary>
    Private Sub LoadImage(ByVal TreeNodeName As String)
        If TreeNodeName <> "" Then
            Select Case TreeNodeName
                Case WebApplication
                    pbxApplicationType.Image = MainForm.LoadImageResource(ImageWebApp)
                Case Mobile
                    pbxApplicationType.Image = MainForm.LoadImageResource(ImageMobile)
                Case RESTfulAPI
                    pbxApplicationType.Image = MainForm.LoadImageResource(ImageRESTful)
                Case MSSharepnt
                    pbxApplicationType.Image = MainForm.LoadImageResource(ImageSharept)
                Case MSSharepnt2010
                    pbxApplicationType.Image = MainForm.LoadImageResource(ImageSharept)
                Case MSSharepnt2007
                    pbxApplicationType.Image = MainForm.LoadImageResource(ImageSharept)
                Case Else
                    pbxApplicationType.Image = MainForm.LoadImageResource(ImageWebApp)
            End Select
        Else
            pbxApplicationType.Image = MainForm.LoadImageResource(ImageWebApp)
        End If

    End Sub

    ''' <summary>Keeps the Mobile choice in the wizard's application settings, where InitRadioButtons reads it back.</summary>
    Friend Sub SaveSettings()
        Dim AppWiz As AppWizard = DirectCast(Wizard, AppWizard)
        ' Skips saving until BuildTree has created MobApp and the wizard has settings to write to.
        If Not IsBuilt OrElse AppWiz.AISettings Is Nothing Then Return
        AppWiz.AISettings.SetOptionValue("GenerateMobApplication", MobApp.Checked.ToString())
    End Sub
End Class
End Namespace
