' Migrates a designer application from releases older than 5.1.0. It updates web.config settings,
' copies theme, resource and culture files, deletes superseded shared source files and rewrites
' the component definition (.xml) files that sit beside the .html pages. Migrate_5_1_0 is the
' entry point: it does nothing unless _appVersion is below 5.1.0, and then calls the config, file
' and definition helpers in a fixed order. The button helpers decide whether a designer-generated
' button belongs to a table control, create its compositor and fill its passthrough attributes.
' AlreadyUsedControlNames holds upper-cased reserved control names across calls, and ReadOnlyFiles
' collects files that TestMode finds unwritable instead of saving them.
Imports System.IO
Imports System.IO.Directory
Imports GalvaVik.Generators

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Data
Imports BaseClasses.Data.DataAccess
Imports BaseClasses.Configuration
Imports BaseClasses.Utils.StringUtils
Imports BaseClasses.Utils.FileUtils

Imports GalvaVik.Designer
Imports GalvaVik.Designer.XmlUtils
Imports GalvaVik.Designer.Utility
Imports GalvaVik.Designer.LiquidGenerators
Imports GalvaVik.Designer.IslGenerator
Imports GalvaVik.Designer.IslGenerator.Common
Imports GalvaVik.Designer.ProjectSetupWizard
Imports GalvaVik.Designer.IslGenerator.HTMLCapture
Imports GalvaVik.Designer.GeneratedPages
Imports GalvaVik.Designer.HeaderAndFooter
Imports GalvaVik.Designer.Globalization
Imports GalvaVik.DesignerUI.PageBuilder

Imports CommonUtils.PathUtils

Namespace Designer

    Partial Friend Class MigrationUtils


#Region "Private & Public members"

        'The current version of Katmai applications

        'List of read only migrated files

#End Region

#Region "Migration from 1.1 to 11.1(This is called when there is no version in Designer.xml file)"

        ''' <summary>
        ''' Decides whether a missing designer-generated button should be created for a table
        ''' control. The first If/ElseIf chain uses the show-table button options, and only one of
        ''' its branches can run. Each branch returns True only when QuickButtons is licensed and
        ''' tableType is "Show Multiple Records". If that chain does not return, the edit-table
        ''' options are checked. Example: "RowDeleteButton1" on an "Edit Multiple Records" table
        ''' with Reporting licensed enters the Reporting branch, matches neither PDF nor Excel, and
        ''' then passes the final edit-table test if deleting is allowed.
        ''' </summary>
        Private Function IsButtonEligibleToAdd(ByVal buttonName As String, ByVal tableControl As String, ByVal tableType As String, ByRef cbf As Cdf.ComponentDefinition) As Boolean
            Dim result As Boolean
            ' Each show flag is read from the show-table TableButtons options for the Large device
            ' size and converted to Boolean. The later edit-table test replaces three of these
            ' flags with edit-table values.
            Dim showTDB_copyButton As Boolean = AppInfoSettings.Current.GetOptionValue("CopyButton", _
                                                    "NewPageOptions/Table/ShowTable/Parent/TableButtons", Cdf.Constants.DeviceSizeEnum.Large)
            Dim showIRG_copyButton As Boolean = AppInfoSettings.Current.GetOptionValue("RowCopyButton", _
                                                    "NewPageOptions/Table/ShowTable/Parent/TableButtons", Cdf.Constants.DeviceSizeEnum.Large)
            Dim showDeleteButton As Boolean = AppInfoSettings.Current.GetOptionValue("DeleteButton", "NewPageOptions/Table/ShowTable/Parent/TableButtons", Cdf.Constants.DeviceSizeEnum.Large)
            Dim showExportExcelButton As Boolean = AppInfoSettings.Current.GetOptionValue("ExportExcelButton", _
                                                                          "NewPageOptions/Table/ShowTable/Parent/TableButtons", _
                                                                          Cdf.Constants.DeviceSizeEnum.Large)
            Dim showPDFbutton As Boolean = AppInfoSettings.Current.GetOptionValue("PDFButton", "NewPageOptions/Table/ShowTable/Parent/TableButtons", Cdf.Constants.DeviceSizeEnum.Large)
            Dim showRefreshButton As Boolean = AppInfoSettings.Current.GetOptionValue("RefreshButton", _
                                                                          "NewPageOptions/Table/ShowTable/Parent/TableButtons", _
                                                                          Cdf.Constants.DeviceSizeEnum.Large)
            Dim showResetButton As Boolean = AppInfoSettings.Current.GetOptionValue("ResetButton", _
                                                                          "NewPageOptions/Table/ShowTable/Parent/TableButtons", _
                                                                          Cdf.Constants.DeviceSizeEnum.Large)

            ' Exact, case-sensitive match on the table type text. Any other wording is treated as
            ' not a show-multiple table.
            Dim isShowMultipleTable As Boolean = (tableType = "Show Multiple Records")
            Dim isQuickButtonFeatureEnabled As Boolean = LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.QuickButtons)

            ' The enum names turn into text such as "CopyButton". A "RowCopyButton" name also
            ' contains "CopyButton", so the table-level copy option alone can admit a row copy
            ' button. VB's And does not short-circuit, so the schema lookup in
            ' IsCopyButtonEligibleToAdd runs on every call, whatever the button name.
            If (((buttonName.Contains(PanelTemplate.ButtonActionTypes.CopyButton.ToString) And showTDB_copyButton) Or _
                        (buttonName.Contains(PanelTemplate.ButtonActionTypes.RowCopyButton.ToString) And showIRG_copyButton)) _
                        And IsCopyButtonEligibleToAdd(tableControl, cbf)) Then

                If isQuickButtonFeatureEnabled _
                    And isShowMultipleTable Then

                    Return True
                End If

            ElseIf (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RefreshButton) And _
                   ((buttonName.Contains(PanelTemplate.ButtonActionTypes.RefreshButton.ToString) And showRefreshButton) Or _
                        (buttonName.Contains(PanelTemplate.ButtonActionTypes.ResetButton.ToString) And showResetButton))) Then

                If isQuickButtonFeatureEnabled _
                    And isShowMultipleTable Then
                    Return True
                End If

            ElseIf (LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Reporting)) Then

                If (buttonName.Contains(PanelTemplate.ButtonActionTypes.PDFButton.ToString) And showPDFbutton) Then
                    ' A PDF button is only considered when the application targets framework 2.0
                    ' or 3.5. Otherwise the Reporting branch can only succeed through the Excel
                    ' check below.
                    If (ApplicationFunctions.IsFrameWork20 OrElse ApplicationFunctions.IsFrameWork35) Then
                        If isQuickButtonFeatureEnabled _
                            And isShowMultipleTable Then
                            Return True
                        End If
                    End If
                End If

                ' This is a separate If, not an ElseIf, so a name that matches neither PDF nor
                ' Excel leaves the Reporting branch without returning and falls through to the
                ' edit-table test.
                If (buttonName.Contains(PanelTemplate.ButtonActionTypes.ExportExcelButton.ToString) And showExportExcelButton) Then
                    If isQuickButtonFeatureEnabled _
                        And isShowMultipleTable Then
                        Return True
                    End If
                End If

            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString) And showDeleteButton Then
                ' The row delete branch is reached only when no earlier ElseIf condition held.
                ' When Reporting is licensed, that branch always wins before this one.
                If (IsDeleteRecordButtonEligibleToAdd(tableControl, cbf)) Then
                    If isQuickButtonFeatureEnabled _
                        And isShowMultipleTable Then
                        Return True
                    End If
                End If
            End If

            ' Reached only when no show-table rule returned True. The refresh, reset and delete
            ' flags are replaced with the EditTable option values for the check below.
            showRefreshButton = AppInfoSettings.Current.GetOptionValue("RefreshButton", _
                                                                   "NewPageOptions/Table/EditTable/Parent/TableButtons", _
                                                                   Cdf.Constants.DeviceSizeEnum.Large)
            showResetButton = AppInfoSettings.Current.GetOptionValue("ResetButton", _
                                                                   "NewPageOptions/Table/EditTable/Parent/TableButtons", _
                                                                   Cdf.Constants.DeviceSizeEnum.Large)
            showDeleteButton = AppInfoSettings.Current.GetOptionValue("DeleteButton", _
                                                                     "NewPageOptions/Table/EditTable/Parent/TableButtons", _
                                                                     Cdf.Constants.DeviceSizeEnum.Large)

            ' True for an "Edit Multiple Records" table when either a licensed refresh/reset
            ' button is enabled, or a row delete button is enabled and the linked table allows
            ' deletes. And/Or do not short-circuit here, so the delete eligibility lookup runs
            ' even for other table types.
            If (tableType = "Edit Multiple Records" And _
                   ((LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.RefreshButton) And _
                    ((buttonName.Contains(PanelTemplate.ButtonActionTypes.RefreshButton.ToString) And showRefreshButton) Or _
                         (buttonName.Contains(PanelTemplate.ButtonActionTypes.ResetButton.ToString) And showResetButton))) Or _
                                 (buttonName.Contains(PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString) And showDeleteButton And IsDeleteRecordButtonEligibleToAdd(tableControl, cbf)))) Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Looks up the table control's compositor and reads its "Table" attribute. It returns True
        ''' only when the currently linked schema definition for that table says records can be
        ''' edited. A control without a "Table" attribute gives False.
        ''' </summary>
        Private Function IsCopyButtonEligibleToAdd(ByVal tableControl As String, ByRef cbf As Cdf.ComponentDefinition) As Boolean
            Dim cag As Cdf.ComponentAttributeGroup = cbf.GetCompositor(tableControl, False)
            If cag.IsAttributePresent("Table") Then
                Dim tableName As Object = cag.GetAttribute("Table", Nothing)
                Dim xtd As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(CType(tableName, String))
                If xtd.CanEditRecords Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Works like the copy check, but tests CanDeleteRecords on the linked table definition. A
        ''' control without a "Table" attribute gives False.
        ''' </summary>
        Private Function IsDeleteRecordButtonEligibleToAdd(ByVal tableControl As String, ByRef cbf As Cdf.ComponentDefinition) As Boolean
            Dim cag As Cdf.ComponentAttributeGroup = cbf.GetCompositor(tableControl, False)
            If cag.IsAttributePresent("Table") Then
                Dim tableName As String = cag.GetAttribute("Table", Nothing)
                Dim xtd As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                If xtd.CanDeleteRecords Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Migrates record control in html/cbf file
        ''' </summary>
        ''' <param name="cbf"></param>
        ''' <remarks></remarks>
        Private Function MigrateRecordControlsInXMLFile(ByRef cbf As Cdf.ComponentDefinition) As Boolean
            ' Selects compositors whose Type is "Record" and has AddPTAttributes add an
            ' "InternalUse:DataSourceArg" entry with an empty value. The function returns what
            ' AddPTAttributes returns. If an exception occurs, it ends without a Return and so
            ' yields the Boolean default, False.
            Try
                Dim nameVals As New ArrayList(1)
                nameVals.Add(New Cdf.ComponentDefinitionTypes.NameValuePair("Type", "Record"))

                Dim riLessNameVals As New ArrayList(7)

                'For the new property server-side "DataSourceArgs" added in 20060301 release
                riLessNameVals.Add(New Cdf.ComponentDefinitionTypes.NameValuePair("InternalUse:DataSourceArg", ""))

                If AddPTAttributes(cbf, nameVals, riLessNameVals, True) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Migrates buttons in html/cbf file
        ''' </summary>
        ''' <param name="cbf"></param>
        ''' <param name="designerGenButtonNames"></param>
        ''' <param name="tableControl"></param>
        ''' <remarks></remarks>
        Private Function MigrateButttonsInXMLFile(ByRef designerGenButtonNames As ArrayList, ByVal tableControl As String, ByVal tableType As String, ByRef cbf As Cdf.ComponentDefinition) As Boolean
            ' For each designer-generated button name, creates an ImageButton compositor when none
            ' exists and IsButtonEligibleToAdd allows it. Every button that then exists gets its
            ' action attributes from the table control's linked table. Returns True if at least
            ' one listed button existed or was created. An exception yields False.
            Try
                Dim buttonName As String

                Dim addedBtn As Boolean = False
                Dim cag As Cdf.ComponentAttributeGroup
                For Each buttonName In designerGenButtonNames
                    Dim nvpairs As New ArrayList(1)
                    nvpairs.Add(New Cdf.ComponentDefinitionTypes.NameValuePair("Name", buttonName))

                    Dim isNewCompositorAdded As Boolean = False
                    'If the button is not present in cbf file and previous migration code could not add the button.
                    If Not cbf.IsCompositorExisting(buttonName) And IsButtonEligibleToAdd(buttonName, tableControl, tableType, cbf) Then
                        PanelBinder.CreateCompositor(buttonName, "ImageButton", cbf)
                        isNewCompositorAdded = True
                    End If

                    If cbf.IsCompositorExisting(buttonName) Then
                        cag = cbf.GetCompositor(buttonName, False)
                        Dim actionTable As String = ""

                        ' The table control is fetched again for each button. Without a "Table"
                        ' attribute, no action attributes are added, but the button still counts
                        ' toward the True result.
                        Dim rowContainer As Cdf.ComponentAttributeGroup = cbf.GetCompositor(tableControl, False)

                        If rowContainer.IsAttributePresent("Table") Then
                            actionTable = CType(rowContainer.GetAttribute("Table", Nothing), String)
                            AddMoreAttributes(cag, tableControl, actionTable, tableType, buttonName)
                        End If

                        addedBtn = True
                        'if this is not a new compo created as per needs of this function.
                        If Not isNewCompositorAdded Then
                            cag.CreateOrUpdateAttribute("Type", "ImageButton")
                            'There might be any layout attribute. And as this is just modification to existing button, the layout attribute will already be there. So need to remove that.
                            cag.RemoveAttribute("Layout")
                        End If
                    End If
                Next

                If addedBtn Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Adds more Passthrough attribs for the button row control 
        ''' </summary>
        ''' <param name="compositor"></param>
        ''' <param name="tableControl"></param>
        ''' <remarks></remarks>
        Private Sub AddMoreAttributes(ByRef compositor As Cdf.ComponentAttributeGroup, ByVal tableControl As String, ByVal rawTableName As String, ByVal tableType As String, ByVal buttonName As String)
            ' Picks one attribute set by the first button type whose enum name the button name
            ' contains, so the order of the tests matters. Example: "RowDeleteButton" also
            ' contains "DeleteButton", but the row delete test comes first, so such a name gets
            ' the row link styling rather than toolbar images.
            Dim redirectURL As String = ""
            If buttonName.Contains(PanelTemplate.ButtonActionTypes.CopyButton.ToString) Or buttonName.Contains(PanelTemplate.ButtonActionTypes.RowCopyButton.ToString) Then
                ' The copy redirect URL is built from the table's name with non-alphanumeric
                ' characters replaced by "_". rawTableName is ByVal, so reassigning it does not
                ' affect the caller.
                rawTableName = NamingPolicy.SubstituteNonAlphaNumericSpace(TableNamingManager.GetTableNameFromTableUniqueName(rawTableName), "_"c)
                redirectURL = PanelBuilder.GetCopyPageRedirectURL(rawTableName, "Copy", "Page")
            End If

            ' A "RowCopyButton" name also contains "CopyButton", so it is excluded here. It
            ' reaches the row copy branch instead, which gets an icon, the row flag and no hover
            ' image.
            If buttonName.Contains(PanelTemplate.ButtonActionTypes.CopyButton.ToString) And (Not buttonName.Contains(PanelTemplate.ButtonActionTypes.RowCopyButton.ToString)) Then
                AddMorePassThroughAttributes(compositor, "False", tableControl,
                            "Redirect", "Btn:Copy", "../Images/ButtonBarCopy.gif",
                            "../Images/ButtonBarCopyOver.gif", False, redirectURL, "")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.ExportExcelButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "False", tableControl,
                "ExportDataExcel", "Btn:ExportExcel", "../Images/ButtonBarExcelExport.gif",
                "../Images/ButtonBarExcelExportOver.gif")

            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.RefreshButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "False", tableControl,
                    "ResetData", "Btn:Refresh", "../Images/ButtonBarRefresh.gif",
                    "../Images/ButtonBarRefreshOver.gif")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.PDFButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "False", tableControl,
                    "ReportData", "Btn:PDF", "../Images/ButtonBarPDFExport.gif",
                    "../Images/ButtonBarPDFExportOver.gif")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.ResetButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "False", tableControl,
                    "ResetFilters", "Btn:Reset", "../Images/ButtonBarReset.gif",
                    "../Images/ButtonBarResetOver.gif")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.RowCopyButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "False", tableControl,
                    "Redirect", "Txt:CopyRecord", "../Images/icon_copy.gif", "", True, _
                    redirectURL, "")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString) Then
                ' On editable multi-record tables, a row delete also sends the command argument
                ' "DeleteOnUpdate". On other tables, no argument is set.
                If tableType = "Edit Multiple Records" Then
                    AddMorePassThroughAttributes(compositor, "False", tableControl,
                        "DeleteRecord", "Txt:DeleteRecord", "../Images/icon_delete.gif", "", True, "", "DeleteOnUpdate")
                Else
                    AddMorePassThroughAttributes(compositor, "False", tableControl,
                        "DeleteRecord", "Txt:DeleteRecord", "../Images/icon_delete.gif", "", True)
                End If
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.AddButton.ToString) Then
                ' The toolbar buttons below pass empty validation, container and command values,
                ' so only the tooltip, image and mouse-swap attributes get written for them.
                AddMorePassThroughAttributes(compositor, "", "", "",
                "Btn:Add", "../Images/ButtonBarNew.gif",
                "../Images/ButtonBarNewOver.gif")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.DeleteButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "", "", "",
                "Btn:Delete", "../Images/ButtonBarDelete.gif",
                "../Images/ButtonBarDeleteOver.gif")

            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.EditButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "", "", "",
                "Btn:Edit", "../Images/ButtonBarEdit.gif",
                "../Images/ButtonBarEditOver.gif")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.ExportButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "", "", "",
                "Btn:Export", "../Images/ButtonBarCSVExport.gif",
                "../Images/ButtonBarCSVExportOver.gif")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.NewButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "", "", "",
                "Btn:Add", "../Images/ButtonBarNew.gif",
                "../Images/ButtonBarNewOver.gif")
            ElseIf buttonName.Contains(PanelTemplate.ButtonActionTypes.SaveButton.ToString) Then
                AddMorePassThroughAttributes(compositor, "", "", "",
                "Btn:Save", "../Images/ButtonBarSave.gif",
                "../Images/ButtonBarSaveOver.gif")
            End If
        End Sub

        ''' <summary>
        ''' Add more PassThrough attributes
        ''' </summary>
        ''' <param name="compositor"></param>
        ''' <param name="causesValidation"></param>
        ''' <param name="insideControl"></param>
        ''' <param name="commandNameValue"></param>
        ''' <param name="toolTipValue"></param>
        ''' <param name="imageURL"></param>
        ''' <param name="mouseOver"></param>
        ''' <remarks></remarks>
        Private Sub AddMorePassThroughAttributes(ByRef compositor As Cdf.ComponentAttributeGroup, ByVal causesValidation As String, ByVal insideControl As String, ByVal commandNameValue As String, ByVal toolTipValue As String, ByVal imageURL As String, ByVal mouseOver As String, _
                                            Optional ByVal isRowButton As Boolean = False, Optional ByVal redirectURL As String = "", Optional ByVal commandArgument As String = "")


            ' Each attribute is written only when its argument is non-empty, so an empty string
            ' leaves any existing value untouched. RedirectURL is written only together with the
            ' "Redirect" command.
            If commandNameValue <> "" Then
                compositor.CreateOrUpdatePassthroughAttribute("CommandName", commandNameValue)
                If commandNameValue = "Redirect" And redirectURL <> "" Then
                    compositor.CreateOrUpdatePassthroughAttribute("RedirectURL", redirectURL)
                End If
            End If
            If toolTipValue <> "" Then
                ' The tooltip is stored with the DoubleQuotedString value type. The type's name is
                ' passed as text obtained through Enum.GetName.
                compositor.CreateOrUpdatePassthroughAttribute("ToolTip", toolTipValue, System.Enum.GetName(GetType(Cdf.Generated.PassThroughValueType), Cdf.Generated.PassThroughValueType.DoubleQuotedString))
            End If
            If causesValidation <> "" Then
                compositor.CreateOrUpdatePassthroughAttribute("CausesValidation", causesValidation)
            End If
            'InsideControl sets value like "Non_Empty_Table1_EditTable_CopyRec_rowtemplate_Btn:Copy_<#FV6I_4Iron#>_0_<#FV6I_4Iron#>_<#FV6I_4Iron#>_<#FV6I_4Iron#>_<#FV6I_4Iron#>"
            'The InsideContro does not need any substitute
            If insideControl <> "" Then
                ' The same container name is recorded twice: as the "Consumers" passthrough
                ' attribute and as the plain "InsideControl" attribute.
                compositor.CreateOrUpdatePassthroughAttribute("Consumers", insideControl)

                compositor.CreateOrUpdateAttribute("InsideControl", insideControl)
            End If
            If imageURL <> "" Then

                ' Every button gets ImageURL. Non-row buttons also get onmouseout, which puts the
                ' normal image back after a hover.
                compositor.CreateOrUpdatePassthroughAttribute("ImageURL", imageURL)

                If isRowButton = False Then
                    compositor.CreateOrUpdatePassthroughAttribute("ImageURL", imageURL)
                    compositor.CreateOrUpdatePassthroughAttribute("onmouseout", "this.src='" & imageURL & "'")
                End If
            End If
            ' Row buttons are called with an empty mouseOver, so they get no hover swap at all.
            If mouseOver <> "" Then
                compositor.CreateOrUpdatePassthroughAttribute("onmouseover", "this.src='" & mouseOver & "'")
            End If

            ' Row buttons are styled as links and marked as living inside the item template. The
            ' Name check is upper-cased on both sides, so "rowdeletebutton2" still receives the
            ' delete confirmation key.
            If isRowButton Then ' For delete button add the <a href=' kind of order.
                compositor.CreateOrUpdatePassthroughAttribute("CssClass", "button_link")
                compositor.CreateOrUpdateAttribute("InsideItemTemplate", "True")
                If StringUtils.InvariantUCase(compositor.GetAttribute("Name", Nothing)).Contains(StringUtils.InvariantUCase(PanelTemplate.ButtonActionTypes.RowDeleteButton.ToString)) Then
                    compositor.CreateOrUpdatePassthroughAttribute("ConfirmMessage", "DeleteRecordConfirm", System.Enum.GetName(GetType(Cdf.Generated.PassThroughValueType), Cdf.Generated.PassThroughValueType.DoubleQuotedString))
                End If
            End If
            ' Among the calls in AddMoreAttributes, only the editable multi-record row delete
            ' passes a command argument.
            If commandArgument <> "" Then
                compositor.CreateOrUpdatePassthroughAttribute("CommandArgument", commandArgument)
            End If

        End Sub

        ''' <summary>
        ''' Add control name and folder path(url) structure to the local list. 
        ''' This information used for avoiding the same shared panels are used again while adding panels to pages
        ''' </summary>
        ''' <param name="controlName"></param>
        ''' <param name="directoryName"></param>
        ''' <param name="applicationSourcePath"></param>
        ''' <remarks></remarks>
        Friend Sub AddToAlreadUsedControlNames(ByVal controlName As String, ByVal directoryName As String, ByVal applicationSourcePath As String, ByVal type As AlreadyUsedFile.FileType)
            'Add the  control in the list of "AlreadyUsedControlNames" arraylist, if either the file is not yet created or to be created
            Dim name As String = StringUtils.InvariantUCase(controlName)
            ' Names are stored upper-cased with the invariant culture, so "Panel1" and "PANEL1"
            ' count as the same name. A duplicate is not added twice.
            If (Not AlreadyUsedControlNames.Contains(name)) Then
                AlreadyUsedControlNames.Add(name)
            End If
        End Sub

        ''' <summary>
        ''' Returns a name not yet reserved and not already a compositor in cbf, and reserves it. On
        ''' a collision it appends the current index to the already-extended name and retries with
        ''' index + 1. Example: "Button" with index 1, when "BUTTON" is taken, becomes "Button1". If
        ''' that is also taken, it becomes "Button12", not "Button2". An exception yields Nothing.
        ''' </summary>
        Friend Function GetUniqueName(ByVal name As String, ByVal index As Integer, ByRef cbf As Cdf.ComponentDefinition) As String

            Dim id As String = name

            Try
                If (AlreadyUsedControlNames.Contains(StringUtils.InvariantUCase(id)) Or cbf.IsCompositorExisting(name)) Then
                    id += index.ToString()
                    index += 1
                    Return GetUniqueName(id, index, cbf)
                Else
                    AlreadyUsedControlNames.Add(StringUtils.InvariantUCase(id))
                    Return id
                End If

            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' This is called when there is no version present Designer.xml file ie. when the app version is 5.1.0 or 5.2.0
        ''' </summary>
        Private Sub Migrate_5_1_0()

            ' Every step below runs only when the recorded application version is lower than
            ' 5.1.0.
            Dim ver As New System.Version(5, 1, 0)

            'Migrate the application to 5.1.0 release, if the current application is older than this.
            If _appVersion < ver Then

                'BEGIN - MigrateToVS2005
                Dim netFramework As DesignerSettings.WhichFrameworkVersion = AppInfoSettings.Current.GetFrameworkFromString
                ' Older project files are converted only for applications that still target
                ' framework 1.0 or 1.1.
                If netFramework = DesignerSettings.WhichFrameworkVersion.v1_0 OrElse _
                        netFramework = DesignerSettings.WhichFrameworkVersion.v1_1 Then
                    'Capture the .vs2003.sln and .vs2003.csproj confirmation message
                    Dim confirmationMsg As New System.Text.StringBuilder("This application is migrated from framework 1.1 to framework 2.0." & vbCrLf & vbCrLf)

                    'Migrate .vs2003.sln and .vs2003.csproj files to one .sln file and one .csproj file
                    'and delete the .vs2003.sln and .vs2003.csproj files
                    MigrateVS2003ToVS2005()
                End If
                'END - MigrateToVS2005

                'BEGIN - MigrateWebConfigForRichTextEditor
                MigrateWebConfigForRichTextEditor()

                ' This change done so that the correct web.config will be copied for theme application.
                MigrateWebConfig_6_2_0()

                'END - MigrateWebConfigForRichTextEditor

                'BEGIN - CopyTheme file
                'Basically to migrate Zen to Blue theme from "Zen to Blue migration"
                Dim themeName As String = CType(AppInfoSettings.Current.GetOptionValue("Theme", Nothing, Cdf.Constants.DeviceSizeEnum.Large), String)
                'Copy the theme based files.

                Dim copiedThemeFiles As List(Of String) = AppWizardUtils.CopyThemeFiles(_appPath, themeName, True, True, True, True, _appVersion, False, _
                                                               TestMode, "", True)
                ' Whatever list the theme copy returns is appended to ReadOnlyFiles when it is
                ' non-empty.
                If copiedThemeFiles IsNot Nothing AndAlso copiedThemeFiles.Count > 0 Then
                    ReadOnlyFiles.AddRange(copiedThemeFiles)
                End If
                'END - CopyTheme file

                Dim fileDeleteMessage As String = " is replaced with new file. If any code customization is added then, copy it manually to the new file."

                '' Old Stuff
                AppInfoSettings.Current.SetOptionValue("MenuType", "Classic", "NewAppOptions/WebPageControls", Cdf.Constants.DeviceSizeEnum.Large)

                ' The menu type and rich text editor option are set unconditionally for every
                ' application being migrated.
                AppInfoSettings.Current.SetOptionValue("RTEType", "ASP Multi-line", Nothing, Cdf.Constants.DeviceSizeEnum.Large)

                ' Delete the old report.dll present in Bin folder. a better report.dll is copied from the latest update.
                If File.Exists(_appPath & "\Bin\report.dll") = True Then
                    'Delete the files
                    DeleteFile(_appPath & "\Bin\report.dll", True)
                End If

                ' The code-behind extension follows the project's language. Example: a C# project
                ' checks "BaseApplicationPage.cs", and any other language checks
                ' "BaseApplicationPage.vb".
                Dim codeExt As String = "vb"
                Dim currentCodeLang As System.Management.CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString
                If currentCodeLang = System.Management.CodeLanguage.CSharp Then
                    codeExt = "cs"
                End If

                ' Each superseded file is deleted only if it exists. The message shown appends
                ' fileDeleteMessage to the bare file name.
                If File.Exists(_appPath & "\Shared\SignIn_Control.html") = True Then
                    'Delete the files
                    DeleteFile(_appPath & "\Shared\SignIn_Control.html", True)
                    ShowDeletedMessage("SignIn_Control.html" & fileDeleteMessage)
                End If

                If File.Exists(_appPath & "\Shared\SignIn_Control.xml") = True Then
                    'Delete the files
                    DeleteFile(_appPath & "\Shared\SignIn_Control.xml", True)
                    ShowDeletedMessage("SignIn_Control.xml" & fileDeleteMessage)
                End If

                If File.Exists(_appPath & "\Shared\SignIn_Control.ascx") = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\Shared\SignIn_Control.ascx", True)
                    ShowDeletedMessage("SignIn_Control.ascx" & fileDeleteMessage)
                End If
                If File.Exists(_appPath & "\Shared\SignIn_Control.ascx." & codeExt) = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\Shared\SignIn_Control.ascx." & codeExt, True)
                    ShowDeletedMessage("SignIn_Control.ascx." & codeExt & fileDeleteMessage)
                End If

                ' Header.xml is removed only for applications older than 4.0.0, a stricter
                ' condition than the 5.1.0 gate above.
                If _appVersion < New System.Version(4, 0, 0) Then
                    If File.Exists(_appPath & "\Header and Footer\Header.xml") = True Then
                        'Delete the file
                        DeleteFile(_appPath & "\Header and Footer\Header.xml", True)
                        ShowDeletedMessage("Header.xml" & fileDeleteMessage)
                    End If
                End If


                If File.Exists(_appPath & "\App_Code\Shared\SignIn_Control.Controls." & codeExt) = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\App_Code\Shared\SignIn_Control.Controls." & codeExt, True)
                    ShowDeletedMessage("SignIn_Control.Controls." & codeExt & fileDeleteMessage)
                End If

                If File.Exists(_appPath & "\App_Code\Shared\BaseApplicationPage." & codeExt) = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\App_Code\Shared\BaseApplicationPage." & codeExt, True)
                    ShowDeletedMessage("BaseApplicationPage." & codeExt & fileDeleteMessage)
                End If

                If File.Exists(_appPath & "\App_Code\Shared\FvLlsHyperlink." & codeExt) = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\App_Code\Shared\FvLlsHyperlink." & codeExt, True)
                    ShowDeletedMessage("FvLlsHyperlink." & codeExt & fileDeleteMessage)
                End If

                If File.Exists(_appPath & "\App_Code\Shared\LargeListSelector.Controls." & codeExt) = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\App_Code\Shared\LargeListSelector.Controls." & codeExt, True)
                    ShowDeletedMessage("LargeListSelector.Controls." & codeExt & fileDeleteMessage)
                End If

                If File.Exists(_appPath & "\Shared\ExportFieldValue.aspx." & codeExt) = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\Shared\ExportFieldValue.aspx." & codeExt, True)
                    ShowDeletedMessage("ExportFieldValue.aspx." & codeExt & fileDeleteMessage)
                End If

                If File.Exists(_appPath & "\App_Code\Shared\Crypto." & codeExt) = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\App_Code\Shared\Crypto." & codeExt, True)
                    ShowDeletedMessage("Crypto." & codeExt & fileDeleteMessage)
                End If

                If File.Exists(_appPath & "\App_Code\Shared\ExportData." & codeExt) = True Then
                    'Delete the file
                    DeleteFile(_appPath & "\App_Code\Shared\ExportData." & codeExt, True)
                    ShowDeletedMessage("ExportData." & codeExt & fileDeleteMessage)
                End If

                ' Resource files, component definitions and menu layouts are migrated after the
                ' config and file cleanup above.
                CopyResourceFiles()
                MigrateCBFFiles()

                MigrateMenuLayoutFiles()

                Dim templatesPath As String = ApplicationFunctions.GetApplicationProjectTemplatePath
                ' as part of upgrading the top page to huddle stle.
                If (TestMode) Then
                    If Not PageUtils.IsWriteAllowed(_appPath & "\Web.Config", False, False, "saved", False) Then
                        ReadOnlyFiles.Add(_appPath & "\Web.Config")
                    End If
                Else
                    WebConfigSettings.AppendAppSettingsInWebConfig(_appPath, templatesPath)
                    ' Change the encryption key in the app settings of the migrated web.config
                    ProjectUtils.ChangeEncryptionKeys()
                End If

                Dim resObj As ResourceObj
                ' Report default files are copied once for each selected language, keyed by the
                ' culture name. Any returned file list is added to ReadOnlyFiles.
                For Each resObj In ResxManager.Instance.SelectedLanguages
                    Dim copiedCultureFiles As List(Of String) = AppWizardUtils.CopyCulturalWordReportDefaultsFiles(resObj.Culture.Name(), TestMode, False)
                    If copiedCultureFiles IsNot Nothing AndAlso copiedCultureFiles.Count > 0 Then
                        ReadOnlyFiles.AddRange(copiedCultureFiles)
                    End If
                Next
            End If

        End Sub

        ''' <summary>
        ''' For FCK editor adds the base path key to the migrated application's web.config, if the template has it
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub MigrateWebConfigForRichTextEditor()

            ' Reads the template web.config text and compares app settings. The base path key is
            ' added with "~/FCKeditor/" only when the template has it and the application does
            ' not, so an existing value is never overwritten. When a user table is present,
            ' authentication and role settings are also set.
            Dim webConfigPath As String = _appPath & "\Web.Config"
            'Migrate web.config
            Dim appWebConfig As New WebConfigSettings(False)
            Dim templateWebConfigPath As String = ApplicationFunctions.GetApplicationProjectTemplatePath() & "\Web.Config"
            Dim templateWebConfigContents As String = CommonUtils.ReadTextFile(templateWebConfigPath)
            Dim templateWebConfig As New WebConfigSettings(templateWebConfigContents)

            Dim templateSetting As AppSettingsItem = templateWebConfig.GetAppSetting("FCKeditor:BasePath")
            Dim appSetting As AppSettingsItem = appWebConfig.GetAppSetting("FCKeditor:BasePath")
            If Not IsNothing(templateSetting) And IsNothing(appSetting) Then
                'Add this key in web.config
                appWebConfig.SetAppSetting("FCKeditor:BasePath", "~/FCKeditor/")
            End If

            If (ApplicationFunctions.IsUserTablePresent()) Then
                appWebConfig.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.AuthenticationType, "ProprietorySecurity")
                appWebConfig.SetAppSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.RoleManagement, "ProprietoryRoles")
            End If

            ' TestMode only records an unwritable web.config in ReadOnlyFiles. Only outside
            ' TestMode is the file saved.
            If (TestMode) Then
                If Not PageUtils.IsWriteAllowed(appWebConfig.FilePath, False, False, "saved", False) Then
                    ReadOnlyFiles.Add(appWebConfig.FilePath)
                End If
            Else
                appWebConfig.Save(False)
            End If

            ' The migration message is shown in both modes, even when nothing was saved.
            ShowMigrationMessage(webConfigPath)
            'End of migrate web.config
        End Sub

        ''' <summary>
        ''' Walks the .html files that FindFiles returns under _appPath. For each one, it opens the
        ''' .xml with the same base name in the same folder. Example: "Pages\Orders.html" pairs with
        ''' "Pages\Orders.xml". Pages without that companion file are skipped.
        ''' </summary>
        Private Function MigrateCBFFiles() As Boolean
            Dim files() As FileInfo = FileUtils.FindFiles(New DirectoryInfo(_appPath), "*.html", True)

            For Each htmlFile As FileInfo In files
                Dim cbfFileName As String = Path.GetDirectoryName(htmlFile.FullName) + "\" + Path.GetFileNameWithoutExtension(htmlFile.FullName) + ".xml"
                If File.Exists(cbfFileName) Then
                    Dim cbf As New Cdf.ComponentDefinition(cbfFileName)

                    ' Modify the button row AND record control pass through attribs and OTHER attribs.
                    If ModifyButtonsPassThroughAttributes(cbf) Then
                        If (TestMode) Then
                            If Not PageUtils.IsWriteAllowed(cbfFileName, False, False, "saved", False) Then
                                ReadOnlyFiles.Add(cbfFileName)
                            End If
                        Else
                            ' The whole definition is written over the original .xml file.
                            cbf.PrintToFile(cbfFileName)
                        End If
                    End If
                End If
            Next
        End Function

#End Region

    End Class

End Namespace
