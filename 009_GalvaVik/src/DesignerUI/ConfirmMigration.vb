' Asks the user to confirm upgrading an application folder to the current designer format, and
' optionally where to back it up first. The constructor builds the messages from the application's
' stored version, resizes the form, and proposes a backup path that does not exist yet. The
' checkbox and browse button can then change that path, and ValidateBackupDirectory checks every
' path the user picks. On OK the choice is checked again, the parent folder is created, and an
' existing copy is deleted if the user agrees. The caller reads DoBackup and BackupDirectory after
' the dialog closes.
Namespace DesignerUI
Friend Class ConfirmMigration
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Full path of the application folder being migrated; every backup path is compared against
    ''' it.
    ''' </summary>
    Private _appPath As String
    Private _appName As String
    ''' <summary>
    ''' Starts True, so the checkbox is ticked when the dialog opens; btnOK_Click overwrites it with
    ''' the checkbox state.
    ''' </summary>
    Private _doBackup As Boolean = True
    ''' <summary>
    ''' After a successful OK this holds the chosen folder with the application name appended, not
    ''' the folder the user typed.
    ''' </summary>
    Private _backupDirectory As String

    Friend ReadOnly Property DoBackup() As Boolean
        Get
            Return (Me._doBackup)
        End Get
    End Property

    Friend ReadOnly Property BackupDirectory() As String
        Get
            Return (Me._backupDirectory)
        End Get
    End Property

    Friend Sub New(ByVal appPath As String)
        MyBase.New()


        'This call is required by the Windows Form Designer.
        Me._appPath = appPath
        ' Keeps the text after the last backslash, e.g. C:\Apps\Store gives Store; with no
        ' backslash, -1 + 1 = 0 keeps the whole string.
        Me._appName = appPath.Substring(appPath.LastIndexOf("\") + 1)
        InitializeComponent()

        Dim msg1 As String = "The application in folder " + appPath + " was last updated with a previous version of GalvaVik Designer.  " _
            + "Opening this application will update it for use with GalvaVik Designer version " + GalvaVik.Designer.SharedUtils.GetVersionMajorMinorBuild() + ".  " _
            + "Once the application is updated, you will no longer be able to open it with older versions of GalvaVik Designer."

        ' The version the application folder was last saved with, compared below to decide whether
        ' the structural-change warning applies.
        Dim currentVersion As Version = GalvaVik.Designer.AppInfoSettings.Current.GetVersionAsVersion()
        Dim version220 As New Version(2, 1, 0)
        Dim msg2 As String
        ' Only applications older than 2.1.0 get the list of folder moves and renames; newer ones
        ' leave msg2 unset.
        If currentVersion < version220 Then
            msg2 = "Updating will cause several significant changes to your application including:" + vbCrLf + vbCrLf _
                + "  - Moving all files in the Source folder up one level in the file system and removing the Source folder" + vbCrLf _
                + "  - Combining files from the OtherPages and OtherComponents folders into a Shared folder" + vbCrLf _
                + "  - Renaming of several files to conform to the latest naming conventions" + vbCrLf _
                + "  - Migration to updated page style and regeneration of pages built with Application Builder"
        End If

        Me.lblMsg1.Text = msg1
        Me.lblMsg2.Text = msg2
        Me.cbxCreateBackup.Checked = Me._doBackup

        ' If there is no message for Me.lblMsg2, move the backup panel up over that label
        ' and shrink the form accordingly.
        If (msg2 Is Nothing OrElse msg2.Trim = "") Then
            Me.pnlBackup.Location = Me.lblMsg2.Location
            ' Removes the empty label's height from the form, then adds back 24 pixels.
            Me.Size = New System.Drawing.Size(Me.Size.Width, Me.Size.Height - Me.lblMsg2.Size.Height + 24)
        End If
        ' Lets the form see F1 in KeyDown even when a child control has focus.
        Me.KeyPreview = True
        InitializeDefaultBackupDir()
    End Sub

    ''' <summary>
    ''' Picks the first name that does not exist on disk, e.g. C:\Apps\Store Backup, then Store
    ''' Backup2, Store Backup3; the counter starts at 2 because the first candidate has no number.
    ''' </summary>
    Private Function InitializeDefaultBackupDir() As String
        Dim minusExt As Integer = 1
        Dim backupAppPath As String = Me._appPath + " Backup"
        While System.IO.Directory.Exists(backupAppPath)
            minusExt += 1
            backupAppPath = Me._appPath + " Backup" + minusExt.ToString
        End While
        Me.tbxBackupDirectory.Text = backupAppPath
    End Function

    Private Sub cbxCreateBackup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCreateBackup.CheckedChanged
        If (Me.cbxCreateBackup.Checked) Then
            Me.tbxBackupDirectory.Enabled = True
            Me.btnBrowse.Enabled = True
            ' Re-ticking the box recomputes the default instead of restoring the text that was
            ' cleared when it was unticked.
            InitializeDefaultBackupDir()
        Else
            Me.tbxBackupDirectory.Text = ""
            Me.tbxBackupDirectory.Enabled = False
            Me.btnBrowse.Enabled = False
        End If
    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        HelpMenuHandler.ShowHelp(Me, "ConfirmMigration")
    End Sub

    ''' <summary>
    ''' Reopens the folder picker until the user picks a folder that passes validation or cancels; a
    ''' Nothing result from cancel counts as done and leaves the text box unchanged.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim validBackupDir As Boolean = False
        Dim backupDir As String = Nothing
        Do Until validBackupDir
            backupDir = GetBackupDirectory()
            If Not IsNothing(backupDir) Then
                validBackupDir = ValidateBackupDirectory(backupDir)
            Else
                validBackupDir = True
            End If
            If (validBackupDir AndAlso Not IsNothing(backupDir)) Then
                Me.tbxBackupDirectory.Text = backupDir
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Returns the picked path on OK, and Nothing on cancel or when the dialog throws.
    ''' </summary>
    Private Function GetBackupDirectory() As String
        Dim parentAppPath As String = System.IO.Directory.GetParent(Me._appPath).FullName

        Dim folderBrowserDialog As New FolderBrowserDialog
        folderBrowserDialog.RootFolder = Environment.SpecialFolder.MyComputer
        folderBrowserDialog.ShowNewFolderButton = False
        ' Opens the picker at the folder that contains the application, which is where the default
        ' backup path also lives.
        folderBrowserDialog.SelectedPath = parentAppPath
        folderBrowserDialog.Description = "Select a folder under which you would like your application to be backed up."
        Try
            If (folderBrowserDialog.ShowDialog = System.Windows.Forms.DialogResult.OK) Then
                ' Set the default directory to the parent of the selected folder
                Dim tmpStr As String = folderBrowserDialog.SelectedPath
                Dim lastIndexBackslash As Integer = tmpStr.LastIndexOf("\")
                ' Stores the parent of the picked folder as the designer's default directory, e.g.
                ' C:\Backups\Apps saves C:\Backups.
                If lastIndexBackslash >= 1 Then
                    tmpStr = tmpStr.Substring(0, lastIndexBackslash)
                    GalvaVik.Designer.DesignerSettings.Current.Defaultdirectory = tmpStr
                End If

                Return (folderBrowserDialog.SelectedPath)
            End If
        Catch ex As Exception
            MessageBox.Show("The following error occurred when trying to bring up the folder selection dialog: " + ex.Message, "Error selecting folder", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return (Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Shows a warning and returns False for the first rule the path breaks; comparisons ignore
    ''' case, as Windows paths do.
    ''' </summary>
    Private Function ValidateBackupDirectory(ByVal backupDir As String) As Boolean
        If (backupDir = "") Then
            MessageBox.Show("Please select a backup folder.", "Select Folder", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return (False)
        End If
        If (String.Equals(backupDir, Me._appPath, StringComparison.OrdinalIgnoreCase)) Then
            MessageBox.Show("Please select a backup folder that is different from your application folder.", "Select Folder", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return (False)
        End If
        ' The trailing backslash keeps a sibling such as C:\Apps\Store2 from counting as being
        ' inside C:\Apps\Store.
        If (backupDir.StartsWith(Me._appPath + "\", StringComparison.OrdinalIgnoreCase)) Then
            MessageBox.Show("Please select a backup folder that is not below your application folder.", "Select Folder", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return (False)
        End If
        ' Catches picking the application's own parent: with C:\Apps\Store, choosing C:\Apps would
        ' make the backup target the application folder itself.
        If (String.Equals(System.IO.Path.Combine(backupDir, Me._appName), Me._appPath, StringComparison.OrdinalIgnoreCase)) Then
            MessageBox.Show("Your application already exists under " + backupDir + " . Please select another folder.", "Select Folder", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
            Return (False)
        End If
        Return (True)
    End Function

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me._doBackup = Me.cbxCreateBackup.Checked
        If (Me._doBackup) Then
            ' Validates again because the text box can be edited by hand, not only through the
            ' picker.
            If Not ValidateBackupDirectory(Me.tbxBackupDirectory.Text) Then
                ' Setting DialogResult to None keeps the form open so the user can correct the
                ' folder.
                Me.DialogResult = System.Windows.Forms.DialogResult.None
                Exit Sub
            End If

            Me._backupDirectory = Me.tbxBackupDirectory.Text

            Try
                If Not System.IO.Directory.Exists(Me._backupDirectory) Then
                    System.IO.Directory.CreateDirectory(Me._backupDirectory)
                End If
            Catch ex As Exception
                Dim msg As String
                msg = "Unable to create folder " + Me.tbxBackupDirectory.Text + ". " + ex.Message + vbCrLf + vbCrLf + "Please select another backup folder."
                MessageBox.Show(msg, "Folder Creation Failed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                Me.DialogResult = System.Windows.Forms.DialogResult.None
            End Try

            ' The copy goes into a subfolder named after the application, e.g. C:\Backups plus
            ' Store gives C:\Backups\Store.
            Dim fullBackupDirectory As String = System.IO.Path.Combine(Me._backupDirectory, Me._appName)

            If System.IO.Directory.Exists(fullBackupDirectory) Then
                Dim confirmBackupDirectoryMsg As String

                confirmBackupDirectoryMsg = "A subfolder named " + Me._appName + " already exists under " + Me._backupDirectory + ". Do you want to overwrite it?"

                If MessageBox.Show(confirmBackupDirectoryMsg, "Folder Exists", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning) = System.Windows.Forms.DialogResult.Yes Then
                    Try
                        ' Deletes recursively, removing everything in the old backup subfolder.
                        System.IO.Directory.Delete(fullBackupDirectory, True)
                    Catch ex As Exception
                        Dim msg As String
                        msg = "Unable to delete folder " + fullBackupDirectory + ". " + ex.Message + vbCrLf + vbCrLf + "Please select another backup folder."
                        MessageBox.Show(msg, "Folder Deletion Failed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)
                        Me.DialogResult = System.Windows.Forms.DialogResult.None
                    End Try
                Else
                    ' Answering No keeps the dialog open instead of overwriting the existing
                    ' backup.
                    Me.DialogResult = System.Windows.Forms.DialogResult.None
                End If
            End If

            Me._backupDirectory = fullBackupDirectory

        End If
    End Sub

    ''' <summary>
    ''' Treats plain F1 like a click on the Help button, so both paths open the same help topic.
    ''' </summary>
    Private Sub Dialog_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyData = System.Windows.Forms.Keys.F1 AndAlso Not e.Shift AndAlso Not e.Control AndAlso Not e.Alt Then
            Me.btnHelp.PerformClick()
        End If
    End Sub

End Class
End Namespace
