Option Infer Off
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Windows.Forms

Imports TSWizards

Namespace DesignerUI
''' <summary>
''' Last wizard step. It fixes a deployment folder that does not exist yet, saves it, and sets the
''' step text and help topic from the wizard's deployment type.
''' </summary>
Public Class DeploymentFinishStep
    Inherits TSWizards.BaseStep

#Region "Private Data Members"
    Private _CurrFolderPath As String = ""
#End Region

#Region "Constructor"
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region "Properties"
    ReadOnly Property InfoText() As String
        Get
            Dim s As String = "Deployment folder: " & vbNewLine
            s &= "    " + CurrFolderPath
            Return s
        End Get
    End Property

    Property CurrFolderPath() As String
        Get
            ' An empty field falls back to GetDefault, which is never empty, so the getter never
            ' returns "".
            If _CurrFolderPath = "" Then
                Return GetDefault()
            End If
            Return _CurrFolderPath
        End Get
        Set(ByVal value As String)
            _CurrFolderPath = value
        End Set
    End Property

    ReadOnly Property [IsLicenced]() As Boolean
        Get
            If Not Designer.LicenseFeatures.IsFeatureEnabled(Designer.LicenseFeatures.Features.DeploymentInstaller) Then
                Return False
            End If
            Return True
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Order matters here. The unique path must be set before SaveSettings, because SaveSettings
    ''' stores whatever CurrFolderPath holds.
    ''' </summary>
    Friend Sub OnShowFinishStep(ByVal sender As Object, ByVal e As TSWizards.ShowStepEventArgs)
        ' Set the final folder path
        CurrFolderPath = UniqueFolderPath()
        ' save the folder path
        SaveSettings()
        ' This replaces the designer text with the wizard's own summary for the chosen deployment.
        lbFinish.Text = DeploymentWizardDialog.Instance.CurrentWizard.GetFinishStepInfo

        ' There is no Case Else, so a deployment type not listed here leaves StepDescription as it
        ' was.
        Select Case DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType
            Case Designer.DeploymentTypes.CreateDeploymentFolder
                StepDescription = "Click Finish to create deployment folder"
            Case Designer.DeploymentTypes.MSIInstaller
                StepDescription = "Click Finish to create the MSI deployment installer"
            Case Designer.DeploymentTypes.PublishToLocalServer
                StepDescription = "Click Finish to publish your application to the network server"
            Case Designer.DeploymentTypes.SharePointInstaller
                StepDescription = "Click Finish to create a SharePoint Solution Package (.WSP)"
            Case Designer.DeploymentTypes.PublishToCloud
                StepDescription = "Click Finish to publish your application to the cloud"
            Case Designer.DeploymentTypes.CreateAndroidApplication
                StepDescription = "Click Finish to create Android application"
            Case Designer.DeploymentTypes.CreateiOSApplication
                StepDescription = "Click Finish to create iOS application"
        End Select
    End Sub

    ''' <summary>
    ''' This always starts from GetDefault, meaning the application directory plus "_Deploy", and
    ''' not from the stored setting. Each existing folder bumps a numeric suffix after "_Deploy".
    ''' Example: App_Deploy exists, so try App_Deploy1; that exists too, so try App_Deploy2.
    ''' </summary>
    Public Function UniqueFolderPath() As String
        ' Get the default folder path (to check if it has already been created) 
        Dim folderPath As String = GetDefault()
        Dim isUnique As Boolean = False
        Dim folderNum As Integer
        Try
            While Not isUnique
                Dim folder As New System.IO.DirectoryInfo(folderPath)
                ' If folder already exists then add a suffix to make it unique
                If folder.Exists Then
                    ' First find the position where deploy text is added - for automatic deploy folder name
                    Dim pos As Integer = folderPath.LastIndexOf("_Deploy")
                    ' If the item after _Deploy is not a number then this is the first duplicate name
                    If (folderPath.Substring(pos + 7).Trim() = "") Then
                        ' Start with folderNum = 1 for the first duplicate name
                        folderPath = folderPath + "1"
                    Else
                        ' Increment folderNum if its one of the duplicate names already generated
                        folderNum = Convert.ToInt32(folderPath.Substring(pos + 7))
                        ' The offset 7 is the length of "_Deploy". This keeps the text up to and
                        ' including it and drops the old number.
                        folderPath = folderPath.Substring(0, pos + 7)
                        folderNum = folderNum + 1
                        folderPath = folderPath + folderNum.ToString()
                    End If
                Else
                    ' folder name is unique. So don't check again
                    isUnique = True
                End If
            End While
        Catch ex As Exception
            ' If the exception has be raised for any reason, continue with the default 
        End Try
        ' If anything throws, for example a suffix that is not a number, the path built so far is
        ' returned without further checks.
        Return folderPath
    End Function

    ''' <summary>
    ''' This always yields the application directory with "_Deploy" appended.
    ''' </summary>
    Private Function GetDefault() As String
        Dim deployFolder As String = ""
        If deployFolder.Trim() = "" Then
            deployFolder = Designer.SharedUtils.GetApplicationDirectory() + "_Deploy"
        End If
        Return deployFolder
    End Function

    Friend Sub SaveSettings()
        ' check if it is a existing folder
        ' If so try adding some suffix and make the folder path unique
        Dim folder As New System.IO.DirectoryInfo(CurrFolderPath)
        ' This rechecks existence at save time. If the folder appeared after the path was chosen,
        ' a fresh unique name is picked and the user is told.
        If folder.Exists Then
            Dim oldDeployFolder As String = CurrFolderPath
            CurrFolderPath = UniqueFolderPath()
            MessageBox.Show("Folder " + oldDeployFolder + " already exists. The new deployment folder will be " + CurrFolderPath + ".", _
                                        "Application Deployment Wizard", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        ' Save the settings
        Designer.AppInfoSettings.Current.SetOptionValue("DefaultDeploymentFolder", CurrFolderPath)
    End Sub

    ' Display help specific to this step when clicked
    Private Sub lbHelpLink_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lbHelpLink.LinkClicked
        ' The deployment type is read at click time, so the topic follows the wizard's current
        ' choice.
        Dim deploymentType As Designer.DeploymentTypes = DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType
        Dim topicId As String = ""
        Select Case deploymentType
            Case Designer.DeploymentTypes.CreateDeploymentFolder
                topicId = "DeployPublishing"
            Case Designer.DeploymentTypes.MSIInstaller
                topicId = "DeployMsi"
            Case Designer.DeploymentTypes.PublishToLocalServer
                topicId = "DeployNetwork"
            Case Designer.DeploymentTypes.SharePointInstaller
                topicId = "DeploySharepoint"
            Case Designer.DeploymentTypes.PublishToCloud
                topicId = "DeployCloud"
            Case Designer.DeploymentTypes.CreateAndroidApplication
                topicId = "DeployAndroid"
            Case Designer.DeploymentTypes.CreateiOSApplication
                topicId = "DeployiOS"
        End Select
        ' For a type not listed above, topicId is still "" when it is passed on.
        HelpMenuHandler.ShowHelp(Me, topicId)
    End Sub

End Class
End Namespace
