' Handles the binding wizard's OK, Unbind and Cancel buttons. OK runs in stages under one lock. It
' saves the open tab's pane with retries, then applies the queued file deletions and project-file
' removals and additions, and saves the solution's projects. Next it writes the component binding
' to the virtual store or to disk with retries, raises change events and refreshes the explorer
' tree. Unbind removes a tag's compositor and marks the binding dirty. Cancel saves only window
' and tab state and may raise a deferred table refresh.
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.DesignerUI.TableProperties
Imports System.Drawing
Imports System.IO

Namespace DesignerUI


    Partial Friend Class BindingWizard
        Inherits System.Windows.Forms.Form

#Region " Private Global Members "

#End Region

#Region " Event Handlers "
        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
            ' Starting at Retry makes the loop run at least once. It ends on a successful save
            ' (OK) or a tab with no recognised pane (Exit While). Cancel in the error box leaves
            ' the whole handler.
            Dim dlgResult As DialogResult = System.Windows.Forms.DialogResult.Retry
            Dim tp As Crownwood.DotNetMagic.Controls.TabPage
            tp = tabctrlBinderMain.SelectedTab

            ' Locking the BuildMenuHandler Type object serialises this save with any other code
            ' that locks the same object. Exit Sub inside the block still releases the lock.
            SyncLock (GetType(GalvaVik.DesignerUI.BuildMenuHandler))
                ' Used only in the log text. If the exception comes before a branch sets it, it is
                ' Nothing and joins as an empty string.
                Dim tabName As String
                While dlgResult = System.Windows.Forms.DialogResult.Retry
                    Try
                        ' save changes to current tab name
                        If tp.Controls.Count > 0 Then
                            ' TagBinderBase is tested first, so a control that matches both types
                            ' takes this branch, which passes GetDeviceSize().
                            If TypeOf tp.Controls(0) Is TagBinderBase Then
                                tabName = "TagBinderBase"
                                CType(tp.Controls(0), TagBinderBase).SaveBindings(GetDeviceSize())
                                dlgResult = System.Windows.Forms.DialogResult.OK
                            ElseIf TypeOf tp.Controls(0) Is BaseBinderPane Then
                                tabName = "BaseBinderPane"
                                CType(tp.Controls(0), BaseBinderPane).SaveBindings()
                                dlgResult = System.Windows.Forms.DialogResult.OK
                            Else
                                ' A different control type saves nothing, and the file work below
                                ' still runs.
                                Exit While
                            End If
                        Else
                            ' Only got here because user clicked Binder tree node
                            Exit While
                        End If
                    Catch ex As Exception
                        CommonUtils.LogEvent("Error saving property changes.", _
                                             "SaveBindings() failed when called from " & tabName & ".", _
                                             "BindingWizard.btnOK_Click()", ex, EventLogEntryType.Error)

                        ' Retry repeats SaveBindings on the same tab. Cancel exits before any
                        ' queued file or project change is applied.
                        dlgResult = MessageBox.Show( _
                            "An error occurred while saving property changes, and details have been saved to the Application event log. " & _
                            " Please contact GalvaVik Technical Support if the problem persists.", _
                            "Error Saving Properties", MessageBoxButtons.RetryCancel)
                        If dlgResult = System.Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        End If
                    End Try
                End While

                ' Only web site and web application project types open the solution. For other
                ' types sfile stays Nothing, the project loops below do nothing, and the refresh
                ' flag is still set.
                Dim appType As SharedUtils.ApplicationProjectType
                appType = AppInfoSettings.Current.GetAppType()
                Dim sfile As VS2005SolutionFile = Nothing

                If appType = SharedUtils.ApplicationProjectType.WebSite OrElse _
                   appType = SharedUtils.ApplicationProjectType.WebApplicationForDotNet Then
                    sfile = VS2005SolutionFile.Instance("")
                End If

                ' Delete all files scheduled to be deleted
                If FilesToDeleteOnExit.Count > 0 Then
                    Dim sFileName As String
                    ' Missing files are skipped. Each file that is deleted also has its buffer
                    ' cleared in the state manager so no stale copy stays cached.
                    For Each sFileName In FilesToDeleteOnExit
                        Dim fInfo As FileInfo = New FileInfo(sFileName)
                        If fInfo.Exists() Then
                            fInfo.Delete()
                            MainForm.Instance.CurrentStateManager.ClearBuffer(sFileName)
                        End If
                    Next
                    AppExplorerTreeNeedsRefresh = True
                End If

                ' Remove these files from their VS2005 projects too
                If FilesToDeleteFromProjFileOnExit.Count > 0 Then
                    Dim sFileName As String
                    For Each sFileName In FilesToDeleteFromProjFileOnExit
                        If Not (sfile Is Nothing) Then
                            ' Find which project this file was in
                            Dim proj As VS2005ProjectFile
                            ' A file that no project contains gives Nothing and is skipped.
                            proj = sfile.GetProjectContaining(sFileName)
                            ' Since some files are no longer added to project, check for NULL
                            If Not IsNothing(proj) Then
                                proj.RemoveFileReference(sFileName, False)
                            End If
                        End If
                    Next
                    AppExplorerTreeNeedsRefresh = True
                End If

                ' Add specified files to VS2005 projects
                If FilesToAddToProjFileOnExit.Count > 0 Then
                    Dim newFileName As String
                    For Each newFileName In FilesToAddToProjFileOnExit
                        Dim fInfo As FileInfo = New FileInfo(newFileName)
                        If Not (sfile Is Nothing) Then
                            ' Make sure project doesn't already own this file
                            Dim proj As VS2005ProjectFile
                            ' A file is added only when no project already holds it, so it never
                            ' gets a second reference. SelectProjectForFile picks the target
                            ' project.
                            proj = sfile.GetProjectContaining(newFileName)
                            If IsNothing(proj) Then
                                sfile.SelectProjectForFile(newFileName).AddFileReference(newFileName, Nothing)
                            End If
                        End If
                    Next
                    AppExplorerTreeNeedsRefresh = True
                End If

                ' Save changes to project files (if any)
                If Not IsNothing(sfile) Then
                    ' All removals and additions are saved together here, after both loops have
                    ' finished.
                    sfile.SaveAllProjectsChanged(Nothing)
                End If


                ' Reset to Retry so the second loop, which stores the component binding, also runs
                ' at least once.
                dlgResult = System.Windows.Forms.DialogResult.Retry
                While dlgResult = System.Windows.Forms.DialogResult.Retry
                    Try
                        ' In virtual mode the binding goes to the state manager and is stored from
                        ' there. A False result closes the dialog as Cancel, and the file
                        ' deletions done above stay done.
                        If CbfIsVirtual Then
                            ' Store CDF in virtual file system
                            MainForm.Instance.CurrentStateManager.CDF = ComponentBinding
                            If Not MainForm.Instance.CurrentStateManager.StoreStateToFiles(True, "") Then
                                DialogResult = System.Windows.Forms.DialogResult.Cancel
                                Exit Sub
                            End If
                        Else
                            ' Verify if write access before attempting file-write
                            If Not PageUtils.AreFileAndStringIdentical(_cbfPath, ComponentBinding.ToStrXml()) Then
                            If PageUtils.IsWriteAllowed(_cbfPath, _
                            False, True, "saved", False) Then

                                ' Write *only* if there are changes
                                ComponentBinding.PrintToFile(_cbfPath)
                            Else
                                ' A refused write ends here. The dialog
                                ' closes as Cancel and skips the dirty reset, the explorer refresh
                                ' and the change event below.
                                DialogResult = System.Windows.Forms.DialogResult.Cancel
                                Exit Sub
                            End If
                            End If

                            ' Need to update the cached CDF as well
                            MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(False, True)
                        End If


                        ' Dirty is cleared only after the store succeeds. An exception before this
                        ' line leaves the binding marked dirty.
                        _cbfIsDirty = False
                        dlgResult = System.Windows.Forms.DialogResult.OK

                        usrSecurityBinder.UpdateDesignerSettings()

                        ' For non-virtual states, page bindings are announced as changed for
                        ' FullLayoutPath. The changed layout file is announced as Deleted and then
                        ' Added. The flag and file name are cleared in both modes so the events
                        ' are not raised again.
                        If RaiseComponentChangedEvent Then
                            If Not CbfIsVirtual Then
                                ' No need to manipulate the entire project status for virtual states
                                TableProperties.TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.PageBindings, EntityChangeEventArgs.EntityAction.Changed, Me.FullLayoutPath, True)

                                TableProperties.TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityAction.Deleted, Me.ChangedComponentLayoutFileName, True)
                                TableProperties.TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.PageLayout, EntityChangeEventArgs.EntityAction.Added, Me.ChangedComponentLayoutFileName, True)
                            End If

                            RaiseComponentChangedEvent = False
                            ChangedComponentLayoutFileName = ""
                        End If
                        SaveLastTabAndMode()
                    Catch ex As Exception
                        ' Any exception in the block lands here, including those from the event
                        ' raising or SaveLastTabAndMode. Retry repeats the whole store. Cancel
                        ' ends the loop, but the tree refresh and the CBF-changed event below
                        ' still run.
                        dlgResult = MessageBox.Show( _
                            "An error occurred while trying to save """ & _
                            _cbfPath & """:" & Microsoft.VisualBasic.vbCrLf & _
                            ex.Message & _
                            Microsoft.VisualBasic.vbCrLf & "Please make sure you have the proper privileges to " & _
                            "update this file and that its Read-only flag is not set.", _
                            "Error saving changed properties", MessageBoxButtons.RetryCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    End Try
                End While

                If AppExplorerTreeNeedsRefresh Then
                    ' The selection is cleared and set back to the same node, and the root is
                    ' refreshed with this text. The text is then emptied so a later refresh does
                    ' not reuse it.
                    If PresentationLayerNodeTextToSelect <> "" Then
                        ' Get currently selected tree node
                        Dim node As TreeNode = MainForm.Instance.objTreeView.SelectedNode
                        MainForm.Instance.objTreeView.SelectedNode = Nothing
                        ' Set it back to its old value
                        MainForm.Instance.objTreeView.SelectedNode = node

                        MainForm.Instance.objTreeView.RefreshRoot(PresentationLayerNodeTextToSelect, True)
                        PresentationLayerNodeTextToSelect = ""
                    Else
                        MainForm.Instance.objTreeView.RefreshRoot("", True)
                    End If
                End If

                ' Runs after both loops whether the binding store succeeded or was cancelled from
                ' the error box.
                RememberPositionAndSize()

                MainForm.Instance().RaiseCBFHasChangedEvent()
            End SyncLock
        End Sub

        Private Sub btnUnbindTag_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnUnbindTag.Click
            Dim selectedNode As BinderTreeNode
            selectedNode = treeBinderMain.SelectedNode
            If Not selectedNode Is Nothing Then
                ' The root is recognised by matching Text, so any node with the same text as the
                ' root is refused too.
                If selectedNode.Text = _selfNode.Text Then
                    MessageBox.Show("Properties cannot be removed from the root node.", _
                      "Cannot remove root node properties")
                Else
                    If MessageBox.Show("Remove all properties for the '" & selectedNode.Text & _
                      "' tag?", "Remove " & selectedNode.Text & " Properties", _
                      MessageBoxButtons.YesNo, _
                      MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then
                        ' Removal and the unbound notification happen only when a compositor
                        ' exists for the tag. The node is still bolded and the selection returned
                        ' to the root either way.
                        If ComponentBinding.IsCompositorExisting(selectedNode.Text) Then
                            ComponentBinding.RemoveCompositor(selectedNode.Text, False)
                            Dim binderArgs As BinderTreeNodeArgs
                            binderArgs = New BinderTreeNodeArgs(selectedNode)
                            OnNodeUnBound(Me, binderArgs)
                            ' Marks the binding as changed so the OK path has something to store.
                            _cbfIsDirty = True
                        End If
                        selectedNode.Bold()
                        treeBinderMain.SelectedNode = _selfNode
                    End If
                End If
            Else
                MessageBox.Show("Please select a node to unbind.")
            End If
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnCancel.Click
            ' Cancel stores nothing from the panes. Earlier changes to ComponentBinding are left
            ' in memory as they are.
            Dim tp As Crownwood.DotNetMagic.Controls.TabPage = Me.tabctrlBinderMain.SelectedTab

            RememberPositionAndSize()
            SaveLastTabAndMode()
            ' Deferred refresh is sent as a table Changed event with no path, for non-virtual
            ' states only. The flag is cleared in both modes.
            If RaiseDeferredRefreshEvent Then
                If Not CbfIsVirtual Then
                    TableProperties.TabUtils.RaiseEntityChangeEvent(EntityChangeEventArgs.EntityType.Table, EntityChangeEventArgs.EntityAction.Changed, Nothing, False)
                End If
                RaiseDeferredRefreshEvent = False
            End If
        End Sub
#End Region

#Region " Windows Form Designer generated code "

        ' required by Windows Form Designer

#End Region

    End Class
End Namespace
