' Lets the user choose a backup folder in a wizard step, then copies the application directory
' into a subfolder of that folder named after the application. OnShowStep proposes a default path
' from session state, and the checkbox and browse button edit it. ValidateStep checks the path,
' creates or clears the target, and calls PerformBackup. _ShouldBackup gates the work: it is
' cleared before the backup and set back to True on any failure, so the step is cancelled and a
' later Next tries again. Once validation succeeds, ValidatedOnce makes later showings disable the
' inputs.
Imports GalvaVik.Designer
Imports System.IO
Imports BaseClasses.Utils

Namespace DesignerUI
	Friend Class MWBackupStep
		Inherits TSWizards.BaseStep

		Private _appPath As String = Nothing
		Private _appName As String = Nothing
		''' <summary>
		''' Snapshot of the checkbox taken during validation; it reads True until validation has
		''' run.
		''' </summary>
		Private _doBackup As Boolean = True
		''' <summary>
		''' True until a validation completes; while False, ValidateStep passes straight through and
		''' the checkbox handler always shows the plain continue message.
		''' </summary>
		Private _ShouldBackup As Boolean = True
		''' <summary>
		''' First holds the folder typed or picked by the user, then the application-named subfolder
		''' inside it that PerformBackup copies into.
		''' </summary>
		Private _backupDirectory As String
		Private _VisitedOnce As Boolean
		Private _ValidatedOnce As Boolean = False

		Friend ReadOnly Property DoBackup() As Boolean
			Get
				Return _doBackup
			End Get
		End Property

		Protected Friend Property ShouldBackup() As Boolean
			Get
				Return _ShouldBackup
			End Get
			Set(ByVal value As Boolean)
				_ShouldBackup = value
			End Set
		End Property

		Friend ReadOnly Property BackupDirectory() As String
			Get
				Return _backupDirectory
			End Get
		End Property

		Friend Property VisitedOnce() As Boolean
			Get
				Return _VisitedOnce
			End Get
			Set(ByVal Value As Boolean)
				_VisitedOnce = Value
			End Set
		End Property

		Friend Property ValidatedOnce() As Boolean
			Get
				Return _ValidatedOnce
			End Get
			Set(ByVal value As Boolean)
				_ValidatedOnce = value
			End Set
		End Property

		Friend Sub New()
			InitializeComponent()
		End Sub

		''' <summary>
		''' Also called with Nothing by the browse and validate handlers when the step has not been
		''' initialized, so that _appPath and _appName are loaded before use.
		''' </summary>
		Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
			cbxCreateBackup.Focus()
			cbxCreateBackup.Select()
			' A failed validation resets ValidatedOnce, so returning to the step proposes a fresh
			' default path and keeps the inputs editable.
			If Not ValidatedOnce Then
				InitializeDefaultBackupDir()
			Else
				cbxCreateBackup.Enabled = False
				btnBrowse.Enabled = False
				tbxBackupDirectory.Enabled = False
			End If
			VisitedOnce = True
			IsInitialized = True
			MyBase.OnShowStep(e)
		End Sub

		Private Sub SetAppPath()
			' Session state is read only while either value is missing or empty; after that the
			' cached values are reused.
			If _appPath Is Nothing OrElse _appPath = "" OrElse _appName Is Nothing OrElse _appName = "" Then
				_appPath = SessionState.Item("AppDirectory")
				_appName = SessionState.Item("AppShortName")
			End If
		End Sub

		''' <summary>
		''' Example: with _appPath "C:\Apps\Shop" it tries "C:\Apps\Shop Backup", then "C:\Apps\Shop
		''' Backup2", "Backup3" and so on, stopping at the first path that does not exist; the path
		''' is written into the text box.
		''' </summary>
		Private Function InitializeDefaultBackupDir() As String
			Dim iChoice As Integer = 1
			SetAppPath()
			Dim defaultBackupDir As String = _appPath & " Backup"
			While System.IO.Directory.Exists(defaultBackupDir)
				iChoice += 1
				defaultBackupDir = _appPath & " Backup" & iChoice.ToString
			End While

			tbxBackupDirectory.Text = defaultBackupDir
		End Function

		Private Sub cbxCreateBackup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbxCreateBackup.CheckedChanged
			If cbxCreateBackup.Checked Then
				tbxBackupDirectory.Enabled = True
				btnBrowse.Enabled = True
				' Checking the box recomputes the default and overwrites any path the user had
				' typed.
				InitializeDefaultBackupDir()
				lblNextMessage.Text = "Press Next to create a backup copy of your application."
			Else
				tbxBackupDirectory.Text = ""
				tbxBackupDirectory.Enabled = False
				btnBrowse.Enabled = False
				lblNextMessage.Text = "Press Next to continue."
			End If
			If Not _ShouldBackup Then
				lblNextMessage.Text = "Press Next to continue."
			End If
		End Sub

		''' <summary>
		''' Reopens the dialog until the user cancels, which yields Nothing and ends the loop, or
		''' picks a folder that passes validation; each rejected pick shows a message first.
		''' </summary>
		Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
			Dim selectionValid As Boolean = False
			Dim selectedDir As String = Nothing
			If Not IsInitialized Then
				OnShowStep(Nothing)
			End If
			While Not selectionValid
				selectedDir = GetBackupDirectory()

				If Not IsNothing(selectedDir) Then
					selectionValid = ValidateBackupDirectory(selectedDir)
				Else
					selectionValid = True
				End If

				If selectionValid AndAlso Not IsNothing(selectedDir) Then
					tbxBackupDirectory.Text = selectedDir
				End If
			End While
		End Sub

		Private Function GetBackupDirectory() As String
			' The dialog starts in the parent of the application folder; a cancelled dialog falls
			' through and returns Nothing.
			Dim serverLocation As String = System.IO.Directory.GetParent(_appPath).FullName
			Dim fbd As System.Windows.Forms.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
			fbd.RootFolder = System.Environment.SpecialFolder.MyComputer
			fbd.ShowNewFolderButton = False
			fbd.SelectedPath = serverLocation
			fbd.Description = "Select a folder under which you would like your application to be backed up."
			Try
				If fbd.ShowDialog = DialogResult.OK Then
					Dim pos As Integer
					Dim folderName As String = fbd.SelectedPath
					' Stores the parent of the chosen folder as the default directory, e.g.
					' "D:\Backups\Shop" stores "D:\Backups"; a path with no backslash, or one only
					' at index 0, is left unsaved.
					pos = folderName.LastIndexOf("\")
					If (pos) >= 1 Then
						folderName = folderName.Substring(0, pos)
						DesignerSettings.Current.Defaultdirectory = folderName
					End If
					Return fbd.SelectedPath
				End If
			Catch ex As Exception
				Dim msg As String = "The following error occurred when trying to bring up the folder selection dialog: " & _
					ex.Message
				MessageBox.Show(msg, "Error selecting folder", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' All comparisons ignore case; the first failing rule shows its message and returns False.
		''' </summary>
		Private Function ValidateBackupDirectory(ByVal backupDir As String) As Boolean
			If backupDir = "" Then
                MessageBox.Show("Please select a backup folder.", "Select Folder", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            If String.Equals(backupDir, _appPath, StringComparison.OrdinalIgnoreCase) Then
                MessageBox.Show("Please select a backup folder that is different from your application folder.", "Select Folder", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            ' The trailing backslash rejects "C:\Apps\Shop\Old" but still allows a sibling such as
            ' "C:\Apps\Shop2".
            If backupDir.StartsWith(_appPath & "\", StringComparison.OrdinalIgnoreCase) Then
                MessageBox.Show("Please select a backup folder that is not below your application folder.", "Select Folder", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            ' Rejects the application's own parent: with _appPath "C:\Apps\Shop" and _appName
            ' "Shop", choosing "C:\Apps" gives "C:\Apps\Shop", so the backup would land on the
            ' application itself.
            If String.Equals(System.IO.Path.Combine(backupDir, _appName), _appPath, StringComparison.OrdinalIgnoreCase) Then
                MessageBox.Show("Your application already exists under " & backupDir & " . Please select another folder.", "Select Folder", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Return True
		End Function

		Private Sub MWBackupStep_ValidateStep(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.ValidateStep
			Dim bRet As Boolean = True
			If Not IsInitialized Then
				OnShowStep(Nothing)
			End If
			ValidatedOnce = True

			' The backup already succeeded, so moving past the step again does not repeat it.
			If Not _ShouldBackup Then
				Exit Sub
			End If

			' Cleared up front; every failure path below sets it back to True so the next Next
			' retries.
			_ShouldBackup = False
			_doBackup = cbxCreateBackup.Checked

			If _doBackup Then
				' Failures after the folder check set bRet instead of returning, so every later check
				' still runs and may show its own message before the step is cancelled.
				If Not ValidateBackupDirectory(tbxBackupDirectory.Text) Then
					e.Cancel = True
					_ShouldBackup = True
					ValidatedOnce = False
					Exit Sub
				End If

				_backupDirectory = tbxBackupDirectory.Text

				Try
					If Not Directory.Exists(_backupDirectory) Then
						System.IO.Directory.CreateDirectory(_backupDirectory)
					End If
				Catch ex As Exception
					Dim errMsg As String = "Unable to create folder " & tbxBackupDirectory.Text & ". " & ex.Message & vbCrLf & vbCrLf & "Please select another backup folder."
					MessageBox.Show(errMsg, "Folder Creation Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
					bRet = False
				End Try

                ' The copy goes into a subfolder named after the application, not directly into
                ' the chosen folder.
                Dim backupDirWithAppName As String = System.IO.Path.Combine(_backupDirectory, _appName)

                If Directory.Exists(backupDirWithAppName) Then
                    Dim errMsg1 As String = "A subfolder named " & _appName & " already exists under " & _backupDirectory & ". Do you want to overwrite it?"
                    ' Yes deletes the existing subfolder so the copy starts empty; No cancels the
                    ' step so another folder can be chosen.
                    If MessageBox.Show(errMsg1, "Folder Exists", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = DialogResult.Yes Then
                        Try
                            Directory.Delete(backupDirWithAppName, True)
                        Catch ex As Exception
                            Dim errMsg2 As String = "Unable to delete folder " & backupDirWithAppName & ". " & ex.Message & vbCrLf & vbCrLf & "Please select another backup folder."
                            MessageBox.Show(errMsg2, "Folder Deletion Failed", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            bRet = False
                        End Try
                    Else
                        bRet = False

                    End If
                End If

                ' Assigned even after a failure; the next validation reads the text box again
                ' anyway.
                _backupDirectory = backupDirWithAppName
			End If

			If Not bRet Then
				e.Cancel = True
				_ShouldBackup = True
				ValidatedOnce = False
				Exit Sub
			End If

			If _doBackup Then
				PerformBackup()
				' PerformBackup reports failure only by setting _ShouldBackup back to True.
				If _ShouldBackup Then
					e.Cancel = True
					ValidatedOnce = False
					Exit Sub
				End If
			End If
			' Shown only once the backup finished or was switched off.
			pCompletedCheck.Visible = True
			lblCompleted.Visible = True
			lblNextMessage.Text = "Press Next to continue."
		End Sub

		''' <summary>
		''' Copies the application folder into _backupDirectory, showing an error and setting
		''' _ShouldBackup to True when the writability check returns warnings or an exception
		''' escapes.
		''' </summary>
		Private Sub PerformBackup()
			Wizard.Cursor = Cursors.WaitCursor
			Try
				Dim appNameString As String = AppInfoSettings.Current.GetOptionString("Name", Nothing, "", GalvaVik.Designer.Cdf.Constants.DeviceSizeEnum.Large)
				If Not IsNothing(_backupDirectory) Then
                    ' Any returned warning aborts before copying, leaving the destination empty.
                    Dim warnings As List(Of String) = PageBuilder.PageUtils.IsDirectoryWritable(_backupDirectory, True, False, True, "save", False)
                    If warnings Is Nothing OrElse warnings.Count = 0 Then
                        FileUtils.CopyDirectory(_appPath, _backupDirectory, False, False, Nothing)
                    Else
                        WizardUtils.ShowError(Wizard, "Backup Failed", "Failed to backup directory " & _backupDirectory)
                        _ShouldBackup = True
                        Return
                    End If
                    ' rename the backed-up file
                    Dim backup_file As String = Path.Combine(_backupDirectory, "appinfo.xml")
                    ' Moves appinfo.xml.back to appinfo.xml inside the backup; exceptions from
                    ' this step are swallowed so it never fails the backup.
                    Dim backup_file_orig As String = backup_file & ".back"
                    Try
                        PageBuilder.PageUtils.MoveFileConditionally(backup_file_orig, backup_file, False, True)
                    Catch ex As System.Exception
                    End Try
                End If
            Catch ex As System.Exception
					WizardUtils.ShowError(Wizard, "Backup Failed", "Failed to backup directory (" & _backupDirectory & vbCrLf & vbCrLf & "Exception: " & ex.Message & vbCrLf & vbCrLf & "Please fix the errors and retry backup.")
					_ShouldBackup = True
			Finally
                ' Runs on every exit, including the early Return after the writability check.
                Wizard.Cursor = Cursors.Default
            End Try
		End Sub
	End Class
End Namespace
