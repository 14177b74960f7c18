Imports System.ComponentModel
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.Constants
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer
Imports BaseClasses.Utils
Imports System.Management

Namespace DesignerUI

''' <summary>
''' Panel for choosing the component type of a definition, showing the generated file paths and
''' handling files generated under the old type.
''' </summary>
Friend Class SelfBinder
    ''' <summary>
    ''' The type read when the panel was built; this class never reassigns it, and it is the
    ''' reference for type-switch warnings and for cancelling a switch.
    ''' </summary>
    Dim _oldType As String

    Const FILE_EXTENSION_VB As String = ".vb"
    Const FILE_EXTENSION_CS As String = ".cs"

    Private Const LBLHEIGHT As Integer = 16
    Private Const LBLWIDTH As Integer = 469

    Friend Sub New()
        InitializeComponent()
    End Sub

    Friend Sub New(ByVal node As BinderTreeNode, ByVal cbf As Cdf.ComponentDefinition)

        MyBase.New(node, cbf, "")
        InitializeComponent()

        ' This must be set before PopulateTypeList, whose handler call then finds the loaded type
        ' equal to _oldType and shows no warning while the panel opens.
        _oldType = ComponentDef.GetSelfAttribute("Type", Nothing)
        _currentType = _oldType
        UpdateLayout()


        EnsureLayoutAndGenerateDirPropertyIsAccurate(Me.ComponentDef)
        Dim displayLayout As String
        Dim [nameSpace] As String
        Dim genDir As String
        PopulateTypeList()
        displayLayout = SharedUtils.GetApplicationDirectory
        genDir = cbf.GetSelfAttribute("GenerateDirectory", Nothing)
        ' IndexOf returns -1 when the name has no dot and Substring then throws
        ' ArgumentOutOfRangeException; "Abc.Def" gives "Abc".
        [nameSpace] = CurrentCompositorName.Substring(0, CurrentCompositorName.IndexOf("."))
        ' Shows the application directory, the generate directory and the namespace with ".xml",
        ' joined by backslashes.
        Me.lblCBFPath.Text = displayLayout & _
                             "\" & genDir & "\" & [nameSpace] & ".xml"

        SetGennedFileLabels()

    End Sub

    Private Sub UpdateLayout()
        ' Figure out if we need to hide some widgets.
        '
        ' If this is the master CBF, hide the groupbox for 'component definition',
        ' and associated widgets.
        If Me.ComponentDef.IsSelfAttributeExisting("Type") AndAlso _
           Me.ComponentDef.GetSelfAttribute("Type", Nothing) = "Master" Then

            ' A Master definition has no selectable type, so the type widgets are hidden and the
            ' file info moves up to take their place.
            gbxCompDef.Visible = False
            pnlComponentType.Visible = False
            ttpType.Visible = False
            ' Move pnlFileInfo to the top, since nothing is above it
            pnlFileInfo.Location = New System.Drawing.Point(8, 29)
        ElseIf Me.ComponentDef.IsSelfAttributeExisting("MasterLayout") Then
            ' Here pnlFileInfo keeps whatever location it already has.
            gbxCompDef.Visible = True
            pnlComponentType.Visible = True
            ttpType.Visible = True
        Else
            gbxCompDef.Visible = True
            pnlComponentType.Visible = True
            ttpType.Visible = True
            ' Make sure the pnlFileInfo control is correctly located
            pnlFileInfo.Location = New System.Drawing.Point(8, 158)
        End If
    End Sub

    ' Handlers for event bindings. These must do two things:
    ' 1) modify the given treeNode's componentBindingObj to reflect
    '    the user's choices, and
    ' 2) modify the baseColumn of this treeNode to record any saving
    '    necessary in the db.
    ' Note that handlers for cell-specific events need to be further
    ' wary of component type and binding source changes, because the
    ' AppExp's treeview for cell binders is based on those.

    Friend Overloads Overrides Sub SaveBindings(ByVal deviceSize As DeviceSizeEnum)
        ' Writes only when a type is selected, the definition already has a Type attribute and the
        ' selection differs from it; a definition without Type never gets one here.
        If Not _currentType Is Nothing AndAlso _
           Me.ComponentDef.IsSelfAttributeExisting("Type") AndAlso _
           _currentType <> Me.ComponentDef.GetSelfAttribute("Type", Nothing) Then

            ' Self binding configured to change type
            ComponentDef.CreateOrUpdateSelfAttribute("Type", _currentType)
            BindingWizard.Instance.CbfIsDirty = True
        End If
    End Sub

    ''' <summary>
    ''' Writes and marks the file dirty only when the value differs.
    ''' </summary>
    Private Sub UpdateSelfAttribute(ByVal attrName As String, ByVal attrVal As String)
        ' Use this only when attrName is getting a new value.
        If ComponentDef.GetSelfAttribute(attrName, Nothing) <> attrVal Then
            ComponentDef.CreateOrUpdateSelfAttribute(attrName, attrVal)
            BindingWizard.Instance.CbfIsDirty = True
        End If
    End Sub

    Private Sub PopulateTypeList()
        ' Types with no handler here, such as Master or Nothing, leave every radio button
        ' unchecked and skip ClearFileList.
        Dim typeString As String = ComponentDef.GetSelfAttribute("Type", Nothing)

        ' Figure out what type this is, and select it
        ' by calling the appropriate handler.

        If typeString = "Button" Then
            Me.rbtnButtonPanel_Click(Me, Nothing)
        ElseIf typeString = "Footer" Then
            Me.rbtnFooterPanel_Click(Me, Nothing)
        ElseIf typeString = "Header" Then
            Me.rbtnHeaderPanel_Click(Me, Nothing)
        ElseIf typeString = "Menu" Then
            Me.rbtnMenuPanel_Click(Me, Nothing)
        ElseIf typeString = "Page" Then
            Me.rbtnPage_Click(Me, Nothing)
        ElseIf typeString = "Pagination" Then
            Me.rbtnPaginationPanel_Click(Me, Nothing)
        ElseIf typeString = "DatePagination" Then
            Me.rbtnDatePaginationPanel_Click(Me, Nothing)
        ElseIf typeString = "UserControl" Then
            Me.rbtnUserControl_Click(Me, Nothing)
        End If
    End Sub

    Private Sub SetGennedFileLabels()
        '' Get the current values of compdef
        Dim appPath As String
        Dim gennedNamespace As String
        Dim gennedAspxAscxExtension As String
        Dim gennedMasterExtension As String
        Dim typeString As String

        appPath = SharedUtils.GetApplicationPath(ComponentDef.GetSelfAttribute("GenerateDirectory", Nothing), String.Empty, _
                                                 String.Empty) & "\"

        '' Compute the genned aspx/ascx file name
        gennedNamespace = CurrentCompositorName.Substring(0, CurrentCompositorName.IndexOf("."))
        typeString = _currentType
        Select Case typeString
            Case "Page"
                gennedAspxAscxExtension = ".aspx"
            Case "Master"
                gennedAspxAscxExtension = ".master"
            Case Else
                gennedAspxAscxExtension = ".ascx"
        End Select

        ''check if the label for the code behind for a lost genned file needs to be changed
        Select Case _oldType
            Case "Page"
                gennedMasterExtension = ".aspx"
            Case "Master"
                gennedMasterExtension = ".master"
            Case Else
                gennedMasterExtension = ".ascx"
        End Select

        ' With no type selected, the extension follows the type the definition was loaded with.
        If _currentType Is Nothing Then
            gennedAspxAscxExtension = gennedMasterExtension
        End If

        ' The markup file name comes from the compositor name before its first dot, while the
        ' code-behind paths below use the Name attribute.
        lblGenFilePath.Text = appPath & gennedNamespace & gennedAspxAscxExtension

        '' Safe file path
        If Not String.Equals(_currentType, "Master") Then
            ' With a code language other than VB or C#, both labels keep their previous text.
            If ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.VB Then
                lblSafePath.Text = appPath + ComponentDef.GetSelfAttribute("Name", Nothing) + gennedAspxAscxExtension + FILE_EXTENSION_VB
                lblGenPath.Text = ApplicationFunctions.GetClassFilePath(lblSafePath.Text)
            ElseIf ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.CSharp Then
                lblSafePath.Text = appPath + ComponentDef.GetSelfAttribute("Name", Nothing) + gennedAspxAscxExtension + FILE_EXTENSION_CS
                lblGenPath.Text = ApplicationFunctions.GetClassFilePath(lblSafePath.Text)
            End If
        Else
            lblSafePath.Text = ""
            lblGenPath.Text = ""
        End If
        '' Generated label needs to change appearance depending on label size.
        If lblGenFilePath.PreferredWidth > (lblGenFilePath.Width - 20) Then
            ' With 20 pixels of slack, a path that would not fit gets a second 16-pixel line.
            lblGenFilePath.Height = 32
        Else
            lblGenFilePath.Height = 16
        End If
        ' Stacks the labels with 3-pixel gaps, e.g. lblGenFilePath at Y 60 with height 32 puts
        ' lblSafePath at 95, and a 16-high lblSafePath then puts lblGenPath at 114.
        lblSafePath.Location = New System.Drawing.Point(lblSafePath.Location.X, lblGenFilePath.Location.Y + lblGenFilePath.Height + 3)

        If lblSafePath.PreferredWidth > (lblSafePath.Width - 20) Then
            lblSafePath.Height = 32
        Else
            lblSafePath.Height = 16
        End If

        lblGenPath.Location = New System.Drawing.Point(lblGenPath.Location.X, lblSafePath.Location.Y + lblSafePath.Height + 3)


        Binder.ChangedComponentLayoutFileName = Binder.FullLayoutPath
    End Sub

    ' Set Self-level properties and change widget contents.
    Private Sub SetNewSelfType(ByVal newType As String)

        Dim tempList As System.Collections.IList
        Dim cdefTemp As ComponentAttributeGroup
        Dim WS As ComponentDefinition

        ' Update database tables:

        ' First update type in compdef
        If Me.ComponentDef.IsSelfAttributeExisting("Type") Then
            Me.ComponentDef.CreateOrUpdateSelfAttribute("Type", newType)
        End If

        ' No special fields to update:
        ' Self-datasource: IGNORE widgets
        ' Self-bound label basecolumns: binding source not applicable, ignore
        ' derived layout and compdef:  done as special case


        ' now update fields which are different from what was in the binder
        cdefTemp = New Cdf.ComponentAttributeGroup(WS)
        ' pull this out before it is wiped out by the new schema
        tempList = ComponentDef.GetEventBindingsForSelf()

        cdefTemp.CreateOrUpdateAttribute("Name", ComponentDef.GetSelfAttribute("Name", Nothing))
        cdefTemp.CreateOrUpdateAttribute("DisplayName", ComponentDef.GetSelfAttribute("DisplayName", Nothing))
        cdefTemp.CreateOrUpdateAttribute("Layout", ComponentDef.GetSelfAttribute("Layout", Nothing))
        cdefTemp.CreateOrUpdateAttribute("GenerateDirectory", ComponentDef.GetSelfAttribute("GenerateDirectory", Nothing))
        cdefTemp.CreateOrUpdateAttribute("DeviceSize", ComponentDef.GetSelfAttribute("DeviceSize", Nothing))
        cdefTemp.CreateOrUpdateAttribute("Type", newType)
        cdefTemp.CreateOrUpdateAttribute("Description", ComponentDef.GetSelfAttribute("Description", Nothing))
        ' self attribute "shortdescription" is deprecated, does not have to be preserved

        ' first update the default values for self
        ComponentDef.RenewSelf(cdefTemp)

        ' The bindings read before RenewSelf are put back only after it, so the renewed self keeps
        ' them.
        ComponentDef.setEventBindingsInSelf(tempList)

        BindingWizard.Instance.CbfIsDirty = True
    End Sub


    ' Warns about previously generated files when the component type changes
    ' and records the files to add to, remove from or delete from the project.
    Private Function DisplayTypeSwitchWarning()
        Dim message As String = ""
        Dim msg As DialogResult

        Dim typeString As String
        Dim aspxAscxExt As String
        Dim codeBehindExt As String

        ' Assume that the type has already been changed. Used to show warning.
        typeString = ComponentDef.GetSelfAttribute("Type", Nothing)
        If Not typeString = "Page" Then
            typeString = typeString & " panel"
        End If
        ' "Page" is the only value left without the " panel" suffix, so this test still holds
        ' after the line above.
        aspxAscxExt = IIf(typeString = "Page", ".aspx", ".ascx")
        codeBehindExt = ""

        ' codeBehindExt records the direction of the switch: ".aspx" when moving to Page, ".ascx"
        ' when moving away from Page. Between two control types it stays empty, so nothing is
        ' added to the project file and no node text is selected.
        If _currentType = "Page" Then
            Binder.ShouldConvertToAspx()
            codeBehindExt = ".aspx"
        End If
        If _currentType <> "Page" Then
            ' _oldType is compared case-insensitively here, while _currentType only holds the
            ' literals set by the click handlers.
            If BaseClasses.Utils.StringUtils.InvariantUCase(_oldType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Page")) Then
                Binder.ShouldConvertToAscx()
                codeBehindExt = ".ascx"
            End If
        End If

        Dim projAppPath As String = SharedUtils.GetApplicationPath(String.Empty, String.Empty, String.Empty) + "\" + ComponentDef.GetSelfAttribute("GenerateDirectory", Nothing)
        Dim compName As String = ComponentDef.GetSelfAttribute("Name", Nothing) + aspxAscxExt
        Dim xmlname As String = ComponentDef.GetSelfAttribute("Name", Nothing) + ".xml"
        Dim tempHtmlName As String = ComponentDef.GetSelfAttribute("Name", Nothing) + ".html"
        Dim codeBehindFile As String = ComponentDef.GetSelfAttribute("Name", Nothing) + aspxAscxExt

        If ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.VB Then
            codeBehindFile += FILE_EXTENSION_VB
        ElseIf ApplicationFunctions.GetApplicationCodeLanguage() = CodeLanguage.CSharp Then
            codeBehindFile += FILE_EXTENSION_CS
        End If

        Dim aspxAscxFile As New IO.FileInfo(projAppPath & "\" & compName)

        '' Create a new FileInfo object based on the code behind file name.  Add this to the
        '' list of code behind files that should be removed from the project file on exiting if the
        '' files are generated.
        Dim codeBehindFi As New IO.FileInfo(projAppPath & "\" & codeBehindFile)

        xmlname = projAppPath & "\" & xmlname
        tempHtmlName = projAppPath & "\" & tempHtmlName

        ' The old files are queued for removal from the project file before the prompt, whether or
        ' not they exist and whatever the user answers.
        Binder.FilesToDeleteFromProjFileOnExit.Add(aspxAscxFile.FullName)
        Binder.FilesToDeleteFromProjFileOnExit.Add(codeBehindFi.FullName)

        'Add file to the project file when the type is changed.  The generation process will 
        'remove the extra file from the project file automatically
        If codeBehindExt = ".aspx" Then
            ' Only the extension text is swapped, e.g. "Orders.ascx.vb" becomes "Orders.aspx.vb".
            Binder.FilesToAddToProjFileOnExit.Add(aspxAscxFile.FullName.Replace(".ascx", ".aspx"))
            Binder.FilesToAddToProjFileOnExit.Add(codeBehindFi.FullName.Replace(".ascx", ".aspx"))
        ElseIf codeBehindExt = ".ascx" Then
            Binder.FilesToAddToProjFileOnExit.Add(aspxAscxFile.FullName.Replace(".aspx", ".ascx"))
            Binder.FilesToAddToProjFileOnExit.Add(codeBehindFi.FullName.Replace(".aspx", ".ascx"))
        End If

        ' Only the markup file's existence decides whether the user is prompted; the code-behind
        ' file is not checked.
        If aspxAscxFile.Exists Then
            ' troubles with compat
            message = message & "You have previously generated this as a " & typeString & ", so there are "
            message = message & "generated files that must be renamed or deleted to avoid compilation errors."
            message = message & vbCrLf & vbCrLf
            message = message & "The following files should be deleted:" & vbCrLf
            message = message & aspxAscxFile.FullName & vbCrLf

            message = message & codeBehindFi.FullName & vbCrLf

            message = message & vbCrLf & "Click ""OK"" to delete these files, or click ""Cancel"" to keep the files (and this " & typeString & ") the way they are."

            msg = MessageBox.Show(message, "Changing Component Type", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning)
            If msg = Windows.Forms.DialogResult.OK Then
                '' this needs to be done because, the files may be checked out - in which case,
                '' the reference below in the delete files on exit selection has to be modified
                Binder.FilesToDeleteOnExit.Add(aspxAscxFile.FullName)
                Binder.FilesToDeleteOnExit.Add(codeBehindFi.FullName)
                Dim filesThatCantBeDeleted As New List(Of String)

                ' Every queued path is checked, including ones queued before this call, as are the
                ' xml and html files below, though those two are not queued for deletion here.
                For Each filename As String In Binder.FilesToDeleteOnExit
                    If Not PageUtils.IsWriteAllowed(filename, False, False, "saved", False) Then
                        filesThatCantBeDeleted.Add(filename)
                    End If
                Next
                If Not PageUtils.IsWriteAllowed(xmlname, False, False, "saved", False) Then
                    filesThatCantBeDeleted.Add(xmlname)
                End If
                If Not PageUtils.IsWriteAllowed(tempHtmlName, False, False, "saved", False) Then
                    filesThatCantBeDeleted.Add(tempHtmlName)
                End If

                If filesThatCantBeDeleted.Count > 0 Then
                    Dim warningText As String() = PageUtils.GetTextForReadOnlyWarningMultipleFilesOverwriteOption("modify or delete")
                    Dim buttonTexts As String() = {"Overwrite", "", "Cancel"}
                    Dim overwriteBtns As New ButtonsForOverwriteMessageBox(buttonTexts)
                    Dim oBox As New OverwriteMessageBox(warningText(0), warningText(1), filesThatCantBeDeleted, "Modify Files?", overwriteBtns)
                    Dim oChoice As DialogResult = oBox.ShowDialog()

                    ' Any result other than Cancel or Yes continues with the read-only flags left
                    ' as they are.
                    Select Case oChoice
                        Case Windows.Forms.DialogResult.Cancel
                            Me._currentType = Me._oldType
                            ' The current type has just been set back to the old one, so the
                            ' handler called here re-checks the old radio button without reaching
                            ' DisplayTypeSwitchWarning again.
                            RestoreOldTypeSelection()
                            Exit Function
                        Case Windows.Forms.DialogResult.Yes
                            For Each filename As String In filesThatCantBeDeleted
                                BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
                            Next
                    End Select
                End If
                ' When files exist, the labels are refreshed for the new type only once the deletion has been
                ' accepted.
                SetGennedFileLabels()
                Binder.RaiseComponentChangedEvent = True

                Binder.AppExplorerTreeNeedsRefresh = True

                If StringUtils.InvariantUCase(codeBehindExt).Equals(StringUtils.InvariantUCase(".ascx")) Then
                    ' The old extension is replaced by the new one, e.g. "...\Orders.aspx" gives
                    ' "Orders.ascx".
                    Binder.PresentationLayerNodeTextToSelect = System.IO.Path.GetFileNameWithoutExtension(aspxAscxFile.FullName) + ".ascx"
                ElseIf StringUtils.InvariantUCase(codeBehindExt).Equals(StringUtils.InvariantUCase(".aspx")) Then
                    Binder.PresentationLayerNodeTextToSelect = System.IO.Path.GetFileNameWithoutExtension(aspxAscxFile.FullName) + ".aspx"
                Else
                    Binder.PresentationLayerNodeTextToSelect = String.Empty
                End If
            Else
                ' reset if it canceled
                Me._currentType = Me._oldType
                ' As above, the handler sees no type change and shows no second warning.
                RestoreOldTypeSelection()
            End If
        Else
            ' Files not generated yet; change type and regenerate.
            SetGennedFileLabels()
            Binder.AppExplorerTreeNeedsRefresh = True
        End If
    End Function

    Private Sub RestoreOldTypeSelection()
        ' Restores the old radio button selection

        Select Case _oldType
            Case "Button"
                rbtnButtonPanel_Click(Nothing, Nothing)
            Case "Footer"
                rbtnFooterPanel_Click(Nothing, Nothing)
            Case "Header"
                rbtnHeaderPanel_Click(Nothing, Nothing)
            Case "Menu"
                rbtnMenuPanel_Click(Nothing, Nothing)
            Case "Page"
                rbtnPage_Click(Nothing, Nothing)
            Case "Pagination"
                rbtnPaginationPanel_Click(Nothing, Nothing)
            Case "DatePagination"
                rbtnDatePaginationPanel_Click(Nothing, Nothing)
            Case "UserControl"
                rbtnUserControl_Click(Nothing, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' When a project is open and the layout path built from the Layout attribute differs from the
    ''' wizard's FullLayoutPath, Layout and GenerateDirectory are rewritten from the wizard's path.
    ''' </summary>
    Friend Shared Sub EnsureLayoutAndGenerateDirPropertyIsAccurate(ByRef compDef As Cdf.ComponentDefinition)
        ' Check if the project is open - if the Safe Path is set
        If Not (SharedUtils.GetApplicationDirectory() Is Nothing) Then

            ' Ensure that genDir is set to match the layout found in this file,
            ' (which is found in the first compdef)
            ' We say "ensure" when we find the genDir, to handle errors involving a
            ' changed FullLayoutPath.
            Dim compdefLayoutFilename As String

            Dim derivedLayoutFilename As String
            compdefLayoutFilename = compDef.GetSelfAttribute("Layout", Nothing)

            derivedLayoutFilename = SharedUtils.GetApplicationPath("", "", "") + "\" + compdefLayoutFilename

            ' The derived version is the most up-to-date one, since
            ' FullLayoutPath is modified almost as soon as the layout is
            ' detected to have changed, which occurs when this window is first shown.
            ' So the compdef version is first updated with the derived one,
            ' and not vice-versa.
            ' Here and in SaveBindings below we should check consistency rather than
            ' blindly assigning a value to something.
            ' Here, we assert:
            ' compdef.jsd     genDir = DerFullLayoutPath.compPath
            ' jsd/modules/XXX/XXX.xml  DerFullLayoutPath = DerivLayoutPath.compPath

            ' FullLayoutPath changes with the bw
            Dim fallbackLayoutFilename As String
            fallbackLayoutFilename = BindingWizard.Instance.FullLayoutPath

            ' The comparison is exact and case-sensitive, so a difference in case alone also
            ' rewrites the attributes.
            If derivedLayoutFilename <> fallbackLayoutFilename Then

                '' If the application directory is empty, then the substring index
                '' below will be -1.  However, consistency check ensures that the length
                '' is always 0 if the application directory is empty or a string length
                '' when the directory is a non-empty string.
                Dim appDirLength As Integer = 0
                If (fallbackLayoutFilename.StartsWith(SharedUtils.GetApplicationDirectory())) Then
                    appDirLength = SharedUtils.GetApplicationDirectory().Length
                End If
                ' Strips the application directory when it is a prefix, turns forward slashes into
                ' backslashes and trims backslashes at both ends, e.g. "C:\App" with
                ' "C:\App\Pages\Orders\Orders.html" gives "Pages\Orders\Orders.html".
                Dim fileName As String = _
                    fallbackLayoutFilename.Substring(appDirLength).Replace("/", "\").Trim("\".ToCharArray)
                Try
                    compDef.UpdateSelfAttribute("Layout", fileName)
                    Dim genDirTemp As String
                    Dim lastIndexStartIndex As Integer = 0

                    ' strip all subdirs from the file name
                    Dim lastSlashIdx As Integer = fileName.LastIndexOf("\")
                    ' Keeps everything before the last backslash, e.g. "Pages\Orders\Orders.html"
                    ' gives "Pages\Orders". A layout at the application root has no backslash and
                    ' gives an empty directory.
                    genDirTemp = fileName.Substring(lastIndexStartIndex, Math.Max(lastSlashIdx, 0) - lastIndexStartIndex)
                    compDef.UpdateSelfAttribute("GenerateDirectory", genDirTemp)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ' Handlers for the Component Type radio buttons.
    Private Sub rbtnButtonPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnButtonPanel.Click
        ' ClearFileList runs on every call, including the ones from PopulateTypeList and
        ' RestoreOldTypeSelection.
        Binder.ClearFileList()
        ' Checked is set explicitly because those two methods call this without a real click.
        rbtnButtonPanel.Checked = True

        _currentType = "Button"

        ' Compares with the type loaded at construction, not the previous selection, so picking
        ' Button and then Footer on a Page prompts twice, and returning to the loaded type prompts
        ' nothing.
        If _currentType <> _oldType Then
            DisplayTypeSwitchWarning()
        End If
    End Sub

    Private Sub rbtnFooterPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnFooterPanel.Click
        Binder.ClearFileList()
        rbtnFooterPanel.Checked = True

        _currentType = "Footer"

        If _currentType <> _oldType Then
            DisplayTypeSwitchWarning()
        End If
    End Sub

    Private Sub rbtnHeaderPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnHeaderPanel.Click
        Binder.ClearFileList()
        rbtnHeaderPanel.Checked = True

        _currentType = "Header"

        If _currentType <> _oldType Then
            DisplayTypeSwitchWarning()
        End If
    End Sub

    Private Sub rbtnMenuPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnMenuPanel.Click
        Binder.ClearFileList()
        rbtnMenuPanel.Checked = True

        _currentType = "Menu"

        If _currentType <> _oldType Then
            DisplayTypeSwitchWarning()
        End If
    End Sub

    Private Sub rbtnPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnPage.Click
        Binder.ClearFileList()
        rbtnPage.Checked = True

        _currentType = "Page"

        If _currentType <> _oldType Then
            DisplayTypeSwitchWarning()
        End If
    End Sub

    Private Sub rbtnPaginationPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnPaginationPanel.Click
        Binder.ClearFileList()
        rbtnPaginationPanel.Checked = True

        _currentType = "Pagination"

        If _currentType <> _oldType Then
            DisplayTypeSwitchWarning()
        End If
    End Sub

    Private Sub rbtnDatePaginationPanel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnDatePaginationPanel.Click

        Binder.ClearFileList()
        rbtnDatePaginationPanel.Checked = True

        _currentType = "DatePagination"

        If _currentType <> _oldType Then
            DisplayTypeSwitchWarning()
        End If
    End Sub
    Private Sub rbtnUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbtnUserControl.Click
        Binder.ClearFileList()
        rbtnUserControl.Checked = True

        _currentType = "UserControl"

        If _currentType <> _oldType Then
            DisplayTypeSwitchWarning()
        End If
    End Sub

    ''' <summary>
    ''' The selected type; starts as _oldType and is Nothing when the definition has no Type
    ''' attribute.
    ''' </summary>
    Private _currentType As String
End Class

End Namespace
