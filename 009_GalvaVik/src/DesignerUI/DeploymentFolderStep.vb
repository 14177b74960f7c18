' A wizard step where the user picks the deployment folder. The text box is seeded on
' InitializeStep from the saved "DefaultDeploymentFolder" option, or else from the application
' directory plus "_Deploy". When the step is validated, Valid runs its checks in a fixed order:
' required, empty if it exists, not the application folder or inside it, accepted by FileUtils,
' and rooted. Any failure sets ErrorMsg, cancels the step and shows the message. Only a path that
' passes every check is written back to the option.
Option Infer Off
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Windows.Forms

Imports TSWizards


Namespace DesignerUI
Public Class DeploymentFolderStep
    Inherits TSWizards.BaseStep

#Region "Constructor"
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Before InitializeStep has filled txtFolder, the default is computed directly; after that,
    ''' the user's edited text is returned.
    ''' </summary>
    ReadOnly Property FolderPath() As String
        Get
            If Not Me.IsInitialized Then
                Return GetDefault()
            End If
            Return Me.txtFolder.Text
        End Get
    End Property

    ReadOnly Property Title() As String
        Get
            Return "Deployment Folder"
        End Get
    End Property

    ReadOnly Property [InfoText]() As String
        Get
            Dim s As String = "Deployment folder: " & vbNewLine
            s &= "    " + Me.FolderPath
            Return s
        End Get
    End Property

    ReadOnly Property [IsLicenced]() As Boolean
        Get
            If Not Designer.LicenseFeatures.IsFeatureEnabled(Designer.LicenseFeatures.Features.DeploymentInstaller) Then
                Return False
            End If
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Set by Valid and its helpers to the reason for the latest failure, and read by ValidateStep
    ''' for the message box.
    ''' </summary>
    Private _errorMsg As String
    ReadOnly Property ErrorMsg() As String
        Get
            Return _errorMsg
        End Get
    End Property
#End Region

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

        ' If a start path does not exist, it is trimmed back to its last backslash, so
        ' "C:\a\missing" would become "C:\a"; a path with no backslash is kept unchanged.
        Dim initPath As String = "."
        Dim browseTitle As String = "Please choose deployment folder."

        folderBrowserDialog.ShowNewFolderButton = True

        If Not Directory.Exists(initPath) Then
            Dim i As Integer = initPath.LastIndexOf("\", StringComparison.InvariantCulture)
            If (i >= 0) Then initPath = initPath.Substring(0, i)
        End If

        folderBrowserDialog.SelectedPath = initPath
        folderBrowserDialog.Description = browseTitle

        ' Only an OK result replaces the text, so cancelling the dialog leaves the typed path as
        ' it was.
        If folderBrowserDialog.ShowDialog() = DialogResult.OK Then
            txtFolder.Text = folderBrowserDialog.SelectedPath
        End If
    End Sub

    Private Function GetDefault() As String

        ' A missing or blank saved value falls back to the application directory plus "_Deploy",
        ' so an application in C:\Apps\Shop yields C:\Apps\Shop_Deploy.
        Dim value As Object = Designer.AppInfoSettings.Current.GetOptionValue("DefaultDeploymentFolder")

        Dim deployFolder As String = ""
        If Not IsNothing(value) Then
            deployFolder = CType(value, String)
        End If

        If deployFolder.Trim() = "" Then
            deployFolder = Designer.SharedUtils.GetApplicationDirectory() + "_Deploy"
        End If

        Return deployFolder
    End Function

    Private Sub DeploymentFolderStep_InitializeStep(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.InitializeStep

        Me.txtFolder.Text = GetDefault()
        ' From here on, FolderPath reads the text box instead of recomputing the default.
        Me.IsInitialized = True
        txtFolder.Focus()

    End Sub

    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)
        ' Only Android deployment gets its own prompt; every other deployment type shares the
        ' generic description.
        Dim deploymentType As Designer.DeploymentTypes = DeploymentWizardDialog.Instance.CurrentWizard.DeploymentType
        Select Case deploymentType
            Case Designer.DeploymentTypes.CreateAndroidApplication
                lbDescription.Text = "Select a folder to generate Android application :"
            Case Else
                lbDescription.Text = "A deployment project folder will be created with the application DLLs and only the necessary ASPX, ASCX, binary, image and other content files. This deployment project folder can be copied manually, published to the network server or to the cloud. The deployment project folder will also be used to create the MSI installer or the SharePoint Solution Package (.WSP)."
        End Select
        txtFolder.Focus()
    End Sub

    Private Sub DeploymentFolderStep_ValidateStep(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.ValidateStep
        If Not Valid() Then
            ' Cancelling keeps the wizard on this step, and settings are saved only in the Else
            ' branch, so a rejected path is never stored.
            e.Cancel = True
            MessageBox.Show(Me.ErrorMsg, Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            SaveSettings()
        End If
    End Sub

    Friend Sub SaveSettings()
        Designer.AppInfoSettings.Current.SetOptionValue("DefaultDeploymentFolder", Me.FolderPath)
    End Sub

    Public Function Valid() As Boolean

        Dim selectedFolderPath As String = Me.FolderPath
        ' An upper-cased, slash-normalized copy is used for the comparisons, so "c:/app" and
        ' "C:\APP" match; the existence check still uses the original text.
        Dim selectedFolderPathUC As String = BaseClasses.Utils.StringUtils.InvariantUCase(selectedFolderPath).Replace("/", "\")

        If selectedFolderPath Is Nothing OrElse selectedFolderPath = "" Then
            _errorMsg = "The deployment folder is required."
            Me.txtFolder.Focus()
            Return False
        End If

        Try
            Dim folder As New System.IO.DirectoryInfo(selectedFolderPath)

            ' If folder already exists and is not empty give a warning and continue
            If folder.Exists Then
                ' A missing folder or an existing empty one passes; any file or subfolder rejects
                ' the path.
                If folder.GetFiles().Length > 0 OrElse folder.GetDirectories().Length > 0 Then
                    _errorMsg = "Please specify an empty folder for deployment."
                    Me.txtFolder.Focus()
                    Return False
                End If
            End If

            ' The remaining checks run in this order and stop at the first failure, whose message
            ' stays in _errorMsg.
            If Not Me.PathIsNotApplicationPath(selectedFolderPathUC) Then
                Return False
            End If

            If Not Me.IsItAValidPath(selectedFolderPathUC) Then
                Return False
            End If

            If Not Me.IsItAFullPath(selectedFolderPathUC) Then
                Return False
            End If

        Catch ex As Exception
            ' Reached when probing the directory throws, for example on illegal path characters;
            ' the message quotes the normalized path.
            _errorMsg = selectedFolderPathUC + " is not a valid folder for deployment."
            _errorMsg &= " Please specify a valid folder on this machine for deployment."
            Return False
        End Try

        Return True
    End Function

    Private Function IsItAFullPath(ByVal selectedFolderPath As String) As Boolean

        Try
            ' We need to ensure that the folder is a fully qualified path; ie; does
            ' it start with a string that ends with a colon.  In .NET, this is 
            ' referred to as the "volumn label":
            ' if YES, then we're gravy
            ' if NO, then we need to error out and complain
            Dim volumnLabel As String = Directory.GetDirectoryRoot(selectedFolderPath)
            ' GetDirectoryRoot gives the root, such as "C:\". A relative input like "out" resolves
            ' against the current directory, so its root is not a prefix of the input and the path
            ' is rejected.
            If volumnLabel IsNot Nothing AndAlso volumnLabel <> "" AndAlso selectedFolderPath.StartsWith(volumnLabel, System.StringComparison.OrdinalIgnoreCase) Then
                ' OK
            Else
                _errorMsg = "Please enter a fully qualified deployment folder path."
                ' On rejection, the text box is rewritten with the parent of the application
                ' directory as a prefix. With the application in C:\Apps\Shop and input "out", the
                ' box becomes "C:\Apps\out", so the next attempt can pass, even though this one
                ' still fails.
                volumnLabel = Directory.GetParent(Designer.SharedUtils.GetApplicationDirectory()).FullName
                Me.txtFolder.Text = volumnLabel + "\" + Me.FolderPath
                Me.txtFolder.Focus()
                Return False
            End If

            Return True

        Catch ex As Exception
            ' An exception here returns False without touching _errorMsg, which keeps whatever it
            ' held before.
            Return False
        End Try

    End Function

    Private Function IsItAValidPath(ByVal selectedFolderPath As String) As Boolean
        ' A wait cursor is shown during the path check, and Finally restores the previous cursor
        ' whether or not the check throws.
        Dim oldCursor As Cursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            ' Only an exception counts as failure, since the return value is not examined; the
            ' exception's message becomes the error text.
            BaseClasses.Utils.FileUtils.IsDirectoryPathValid(selectedFolderPath)
        Catch ex As Exception
            _errorMsg = ex.Message
            Me.txtFolder.Focus()
            Return False
        Finally
            System.Windows.Forms.Cursor.Current = oldCursor
        End Try
        Return True

    End Function

    Private Function PathIsNotApplicationPath(ByVal selectedFolderPath As String) As Boolean
        ' Normalized the same way as the selected path, so the comparison below is plain string
        ' equality.
        Dim appPath As String = BaseClasses.Utils.StringUtils.InvariantUCase(Designer.SharedUtils.GetApplicationDirectory()).Replace("/", "\")
        If selectedFolderPath = appPath Then
            _errorMsg = "The deployment folder cannot be the same as the application folder."
            Me.txtFolder.Focus()
            Return False
        End If
        ' Appending "\" still allows siblings such as "C:\APP_DEPLOY" while rejecting subfolders
        ' such as "C:\APP\SUB".
        If selectedFolderPath.StartsWith(appPath & "\") Then
            _errorMsg = "The deployment folder cannot be inside as the application folder."
            Me.txtFolder.Focus()
            Return False
        End If
        Return True
    End Function

End Class
End Namespace
