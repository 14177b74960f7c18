' Migrates the open application on a processing thread, usually in two passes. When read-only
' files may not yet be overwritten, a first test-mode run collects them, and the user is asked
' once whether to overwrite them. After a reset, a second run does the real migration. The main
' form's overwrite setting is restored on success or failure, the outcome is reported through the
' done event, and the Finally block flushes caches on every path.
Imports System.Windows.Forms

Namespace Designer
    Class MigrateThread
        Inherits BaseProcessingThread

        Friend Sub New(ByVal appPath As String)
            MyBase.New()
            _appPath = appPath
        End Sub

        Protected Overrides Sub Process()
            Dim savedSetting As Boolean = DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles
            Try
                ' ReadOnlyFiles is shared state, so it is emptied first; otherwise files left from
                ' an earlier run would trigger the prompt.
                MigrationUtils.ReadOnlyFiles.Clear()
                Dim currentMigrationObj As MigrationUtils = DesignerUI.Main.MainForm.Instance.CurrentMigrationUtils
                If IsNothing(currentMigrationObj) Then
                    Dim msg As String = "Migration has not been initialized so it will be terminated."
                    Throw New Exception(msg)
                End If
                currentMigrationObj.MessageHandler = MessageDelegate
                ' With overwriting already allowed, TestMode is False and the single call below is
                ' the real migration; otherwise that call is a trial run that fills ReadOnlyFiles.
                MigrationUtils.TestMode = Not savedSetting
                currentMigrationObj.MigrateApplication()
                If MigrationUtils.TestMode Then
                    If MigrationUtils.ReadOnlyFiles.Count > 0 Then
                        Dim result As DialogResult = _
                                    MessageBox.Show("During migration, GalvaVik Designer will override files including the read-only.  Click 'OK' to proceed.", _
                                                    "Migration", _
                                                    MessageBoxButtons.OKCancel)
                        If result = DialogResult.OK Then
                            DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles = True
                        Else
                            Dim ex As New Exception("Migration is cancelled by user")
                            ' Cancel reports failure, and Exit Sub skips the second pass; the
                            ' setting needs no restore here because it was only changed on OK.
                            RaiseDoneEvent(New BaseProcessingThreadEventArgs(False, ex))
                            Exit Sub
                        End If
                    End If
                    MigrationUtils.TestMode = False
                    MigrationUtils.ReadOnlyFiles.Clear()

                    currentMigrationObj.Reset()
                    currentMigrationObj.MigrateApplication()
                End If
                ' Restoring the saved value means the True set after the prompt lasts only for
                ' this run.
                DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles = savedSetting
                RaiseDoneEvent(New BaseProcessingThreadEventArgs(True, Nothing))
            Catch ex As Exception
                DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles = savedSetting
                RaiseDoneEvent(New BaseProcessingThreadEventArgs(False, ex))
            Finally
                ' Runs after success, failure and cancellation alike.
                CacheUtils.Flush()
                DesignerUI.CodeManager.FlushAll()
                GC.Collect()
            End Try
        End Sub

        Private _appPath As String

    End Class
End Namespace
