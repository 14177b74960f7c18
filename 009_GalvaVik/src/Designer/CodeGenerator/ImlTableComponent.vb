' Renders a table panel as an application user control tag, optionally wrapped in an ASP.NET AJAX
' update panel, and provides shared helpers that split bracketed clause operands such as
' [tbl].[fld] or [qry].[tbl].[fld]. RenderPrimaryTag calls RenderPredecessor and RenderSuccessor
' as a pair; both recompute the same smooth-update decision, so the opening and closing update
' panel tags match. InitializeState copies the prolog of ControlStart layout entries into
' _PageProlog. The parsing helpers rely on the "].[" separator and on each segment being wrapped
' in one pair of brackets.
#Region " Imports "

Imports BaseClasses.Utils

#End Region
Namespace Designer.CodeGenerator
    Class ImlTableComponent
        Inherits ImlBaseComponent

        ''' <summary>
        ''' Marks the generated control as deriving from the TableControl base class type.
        ''' </summary>
        Friend Sub New()
            BaseClassType = "TableControl"
        End Sub

        ''' <summary>
        ''' Writes nothing unless the component names a table, either through a Table attribute or a
        ''' TableName property. Otherwise it renders the opening and closing parts, in that order.
        ''' </summary>
        Protected Overrides Sub RenderPrimaryTag()
            If Not cdfAttributes.IsAttributePresent("Table") AndAlso Not cdfAttributes.IsPropertyExists("TableName", False) Then
                Return
            End If

            RenderPredecessor()
            RenderSuccessor()
        End Sub

        Private tableAccessTypeName As String = ""
        Private tableAccessClassName As String = ""
        Private table As String = ""
        Private noOfBeginTagsRendered As Integer = 0

        ''' <summary>
        ''' Opens the update panel when enabled, then the user control tag with its id, runat and
        ''' passthrough attributes, the tag's own content, any many-to-many hidden fields, and a
        ''' postback tracker field. RenderSuccessor closes these in reverse order.
        ''' </summary>
        Friend Overloads Overrides Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)

            Dim pagePanelUpdate As Boolean
            Dim panelSmoothUpdate As Boolean = cdfAttributes.IsPropertyExists("SmoothPanelUpdate", True)
            ' The smooth-update option comes from the web page options, unless the instance's
            ' master layout is a small device master, in which case the mobile page options value
            ' is used instead.
            pagePanelUpdate = CType(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls"), Boolean)

            Dim masterPageName As String = ""
            Dim masterPageLayout As String = InstanceDefinition.GetMasterLayout
            If InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
                masterPageName = InstanceDefinition.GetSelfAttribute("MasterLayout")
                masterPageName.Replace("/", "\")
                ' Device size lookup uses the master layout value with its "../Master Pages/"
                ' prefix removed.
                Dim justMasterName As String = masterPageName.Replace("../Master Pages/", "")
                Dim viewConstant As Cdf.Constants.DeviceSizeEnum = DesignerUI.PageBuilder.PageUtils.GetMasterPageDeviceSize(justMasterName, False)
                If viewConstant = Cdf.Constants.DeviceSizeEnum.Small Then
                    ' reset the pagePanelUpdate for mobile
                    pagePanelUpdate = CType(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/MobilePageOptions/PageControls"), Boolean)
                End If
            End If

            ' An update panel is opened only when the application option is on, the component has
            ' its own SmoothPanelUpdate property, and that property is not "false" in any letter
            ' case. RenderSuccessor repeats this exact test, so the two must be changed together.
            If pagePanelUpdate Then
                ' only when a panel property exist, panel attribute exist and when they are not set to false will the panels get updated
                If panelSmoothUpdate AndAlso Not StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("SmoothPanelUpdate", True)).Equals(StringUtils.InvariantUCase("false")) Then
                    RenderStartAjaxUpdatePanel()
                End If
            End If

            AddIdAndRunat(controlId)
            ProcessPrimaryTagPassthroughAttributes(exlcusions, Nothing)

            ' First start the user control tag
            uiWriter.RenderBeginTag(ApplicationFunctions.GetApplicationName() & ":" & NamingPolicy.GetControlClassName(ComponentName), False)

            uiWriter.WriteLine(Me.CurrentTag.GetFullTagValueWithoutChild())

            Dim panelStyle As String = cdfAttributes.GetAttribute("PanelStyle")
            If Not IsNothing(panelStyle) Then
                ' The five many-to-many panel styles get hidden fields whose ids and names embed
                ' ComponentName, so each table on a page has its own pair.
                If panelStyle.Equals(StyleNameEnum.ShowManyToMany_Child.ToString) OrElse panelStyle.Equals(StyleNameEnum.ShowManyToMany_EditRecord.ToString) OrElse panelStyle.Equals(StyleNameEnum.ShowManyToMany_GroupBy.ToString) OrElse panelStyle.Equals(StyleNameEnum.ShowManyToMany_EnhancedWithDetailBelow.ToString) OrElse panelStyle.Equals(StyleNameEnum.ShowManyToMany_Record.ToString) Then
                    ' hidden fields _AddValues and _RemoveValues
                    uiWriter.WriteLine("<input type=""hidden"" id=""_AddValues" & ComponentName & """ name=""AddValues" & ComponentName & """ runat=""server""/>")
                    uiWriter.WriteLine("<input type=""hidden"" id=""_RemoveValues" & ComponentName & """ name=""RemoveValues" & ComponentName & """ runat=""server"" />")
                End If
            End If
            ' This repeats the table within the panel update panel. I tried checking rendering
            ' order here. However, it does not help. I would rather limit the risk late in the 
            ' cycle. Therefore, I'm leaving this rendering multiple times.
            uiWriter.WriteLine("<asp:hiddenfield id=""" + controlId + "_PostbackTracker"" runat=""server"" />")
        End Sub

        ''' <summary>
        ''' Closes what RenderPredecessor opened. It lowers the indent, writes the user control end
        ''' tag, lowers the indent again, and then closes the update panel if the same smooth-update
        ''' test passes.
        ''' </summary>
        Friend Overloads Overrides Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
            uiWriter.Indent -= 1
            uiWriter.WriteEndTag(ApplicationFunctions.GetApplicationName() & ":" & NamingPolicy.GetControlClassName(ComponentName))
            uiWriter.WriteLine()
            uiWriter.Indent -= 1

            Dim pagePanelUpdate As Boolean
            Dim panelSmoothUpdate As Boolean = cdfAttributes.IsPropertyExists("SmoothPanelUpdate", True)
            pagePanelUpdate = CType(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/WebPageOptions/PageControls"), Boolean)

            Dim masterPageName As String = ""
            Dim masterPageLayout As String = InstanceDefinition.GetMasterLayout
            If InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
                masterPageName = InstanceDefinition.GetSelfAttribute("MasterLayout")
                masterPageName.Replace("/", "\")
                Dim justMasterName As String = masterPageName.Replace("../Master Pages/", "")
                Dim viewConstant As Cdf.Constants.DeviceSizeEnum = DesignerUI.PageBuilder.PageUtils.GetMasterPageDeviceSize(justMasterName, False)
                If viewConstant = Cdf.Constants.DeviceSizeEnum.Small Then
                    ' reset the pagePanelUpdate for mobile
                    pagePanelUpdate = CType(AppInfoSettings.Current.GetOptionValue("SmoothPanelUpdate", "GeneralAppOptions/MobilePageOptions/PageControls"), Boolean)
                End If
            End If

            If pagePanelUpdate Then

                ' only when a panel property exist, panel attribute exist and when they are not set to false will the panels get updated
                If panelSmoothUpdate AndAlso Not StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("SmoothPanelUpdate", True)).Equals(StringUtils.InvariantUCase("false")) Then
                    RenderEndAjaxUpdatePanel()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Writes nothing when the Ajax license feature is off or the framework is v1_0 or v1_1.
        ''' Otherwise it closes ContentTemplate and then asp:UpdatePanel, lowering the indent twice.
        ''' </summary>
        Protected Overrides Sub RenderEndAjaxUpdatePanel()
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) Then Return
            If AppInfoSettings.Current.GetFrameworkFromString() <> DesignerSettings.WhichFrameworkVersion.v1_0 Then
                If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_1 Then Exit Sub
                uiWriter.WriteLine()
                uiWriter.WriteEndTag("ContentTemplate")
                uiWriter.WriteLine()

                uiWriter.Indent -= 1
                uiWriter.WriteEndTag("asp:UpdatePanel")
                uiWriter.Indent -= 1
                uiWriter.WriteLine()
            End If
        End Sub

        ''' <summary>
        ''' After base initialization, the prolog of each ControlStart layout entry that has a value
        ''' is copied into _PageProlog. The loop does not stop early, so with several such entries
        ''' the last one wins.
        ''' </summary>
        Friend Overrides Sub InitializeState(ByVal GenTag As Parser.Tag, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition)
            MyBase.InitializeState(GenTag, compDefinition)

            If Not layoutDef Is Nothing AndAlso Not layoutDef.Layout Is Nothing Then
                Dim dl As DataLayout
                For Each dl In layoutDef.Layout
                    If dl.Type = LayoutType.ControlStart Then
                        If Not dl.Prolog Is Nothing AndAlso Not dl.Prolog.Value Is Nothing Then
                            _PageProlog = dl.Prolog.Value
                        End If
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns the first bracketed segment. "[Orders].[Id]" finds "].[" at 7 and gives
        ''' Substring(1, 6) = "Orders"; for a three-part operand it returns the first segment,
        ''' "qry". Without "].[" the length becomes -2 and Substring throws.
        ''' </summary>
        Friend Shared Function ExtractTableAliasFromOperandValue(ByVal clauseOperandValue As String) As String
            ' clauseOperandValue is in format of [tbl].[fld] or [qry].[tbl].[fld]
            Dim tableAlias As String = clauseOperandValue.Substring(1, clauseOperandValue.IndexOf("].[") - 1)
            Return tableAlias
        End Function

        ''' <summary>
        ''' For a named query operand, the first segment is dropped before the alias is taken.
        ''' "[qry].[tbl].[fld]" finds "].[" at 4, keeps "[tbl].[fld]" from index 6, and returns
        ''' "tbl".
        ''' </summary>
        Friend Shared Function ExtractFieldTableAliasFromOperandValue(ByVal clauseOperandValue As String) As String
            ' clauseOperandValue is in format of [tbl].[fld], [qry].[tbl].[fld], [flds].[fld] or [qry].[flds].[fld]
            Dim tableAlias As String = clauseOperandValue
            If IsFromNamedQuery(clauseOperandValue) Then
                ' Named queries use qualified field names, check if this condition is using one
                tableAlias = clauseOperandValue.Substring(clauseOperandValue.IndexOf("].[") + 2)
            End If

            tableAlias = tableAlias.Substring(1, tableAlias.IndexOf("].[") - 1)

            Return tableAlias
        End Function

        ''' <summary>
        ''' Like ExtractFieldTableAliasFromOperandValue, but an operand with no "].[" gives an empty
        ''' string instead of throwing. "[flds].[fld]" gives "flds", and "[fld]" gives "".
        ''' </summary>
        Friend Shared Function ExtractUniqueFieldValueAliasFromOperandValue(ByVal clauseOperandValue As String) As String
            ' clauseOperandValue is in format of [flds].[fld] or [qry].[flds].[fld]
            Dim tableAlias As String = clauseOperandValue
            If IsFromNamedQuery(clauseOperandValue) Then
                ' Named queries use qualified field names, check if this condition is using one
                tableAlias = clauseOperandValue.Substring(clauseOperandValue.IndexOf("].[") + 2)
            End If

            Dim uniqueAlias As String = ""
            Dim pos As Integer = tableAlias.IndexOf("].[")
            If pos > 0 Then
                uniqueAlias = tableAlias.Substring(1, pos - 1)
            End If

            Return uniqueAlias
        End Function

        ''' <summary>
        ''' Returns the field qualified by its alias, with brackets removed. "[flds].[fld]" finds
        ''' pos 5, takes "flds" and "fld]", trims the bracket and returns "flds.fld"; a single
        ''' "[fld]" returns "fld". A named query prefix is dropped first.
        ''' </summary>
        Friend Shared Function ExtractUniqueFieldValueFromOperandValue(ByVal clauseOperandValue As String) As String
            ' clauseOperandValue is in format of [flds].[fld] or [qry].[flds].[fld]
            Dim extractedString As String = clauseOperandValue
            If IsFromNamedQuery(clauseOperandValue) Then
                ' Named queries use qualified field names, check if this condition is using one
                extractedString = clauseOperandValue.Substring(clauseOperandValue.IndexOf("].[") + 2)
            End If

            ' check for additional qualifier
            Dim uniqueAlias As String = ""
            Dim pos As Integer = extractedString.IndexOf("].[")
            If pos > 0 Then
                uniqueAlias = extractedString.Substring(1, pos - 1)
                Dim fld As String = extractedString.Substring(pos + 3)
                extractedString = uniqueAlias & "." & fld.Substring(0, fld.Length - 1)
            Else
                extractedString = extractedString.Substring(1, extractedString.Length - 2)
            End If

            Return extractedString
        End Function

        ''' <summary>
        ''' Returns only the last field name. "[tbl].[fld]" and "[qry].[tbl].[fld]" both give "fld",
        ''' because the named query prefix is removed first; a single "[fld]" also gives "fld".
        ''' </summary>
        Friend Shared Function ExtractFieldValueFromOperandValue(ByVal clauseOperandValue As String) As String
            ' clauseOperandValue is in format of [tbl].[fld], [qry].[tbl].[fld], [flds].[fld] or [qry].[flds].[fld]
            Dim fieldWithoutTableAlias As String = clauseOperandValue

            If IsFromNamedQuery(clauseOperandValue) Then
                ' Named queries use qualified field names, check if this condition is using one
                fieldWithoutTableAlias = clauseOperandValue.Substring(clauseOperandValue.IndexOf("].[") + 2)
            End If

            Dim pos As Integer = fieldWithoutTableAlias.IndexOf("].[")
            If pos > 0 Then
                fieldWithoutTableAlias = fieldWithoutTableAlias.Substring(pos + 3)
                fieldWithoutTableAlias = fieldWithoutTableAlias.Substring(0, fieldWithoutTableAlias.Length - 1)
            Else
                fieldWithoutTableAlias = fieldWithoutTableAlias.Substring(1, fieldWithoutTableAlias.Length - 2)
            End If

            Return fieldWithoutTableAlias
        End Function

        ''' <summary>
        ''' True only when "].[" occurs at least twice, as in "[qry].[tbl].[fld]". A two-part
        ''' operand, an operand with no separator, or Nothing gives False.
        ''' </summary>
        Friend Shared Function IsFromNamedQuery(ByVal clauseOperandValue As String) As Boolean
            If clauseOperandValue Is Nothing Then Return False

            Dim pos As Integer = clauseOperandValue.IndexOf("].[")
            If pos < 0 Then Return False

            pos = clauseOperandValue.IndexOf("].[", pos + 1)
            If pos < 0 Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Turns a two- or three-part operand into "table.field". For "[qry].[tbl].[fld]", the
        ''' first "].[" is at 4 and a second is found at 10, so the text becomes "[tbl].[fld]" and
        ''' the result is "tbl.fld"; "[tbl].[fld]" also gives "tbl.fld".
        ''' </summary>
        Friend Shared Function ConvertClauseFieldToUniqueFieldName(ByVal clauseField As String) As String
            Dim tableField As String = clauseField
            Dim pos As Integer = tableField.IndexOf("].[")
            ' The second search starts just after the first separator, so a match here means a
            ' third segment is present.
            If tableField.IndexOf("].[", pos + "].[".Length()) > 0 Then
                ' Named query
                tableField = tableField.Substring(pos + 2)
                pos = tableField.IndexOf("].[")
            End If

            Dim workingTable As String = tableField.Substring(1, pos - 1)
            Dim workingField As String = tableField.Substring(pos + 3)
            workingField = workingField.Substring(0, workingField.Length - 1)
            Dim resultName As String = workingTable & "." & workingField

            Return resultName
        End Function

    End Class
End Namespace
