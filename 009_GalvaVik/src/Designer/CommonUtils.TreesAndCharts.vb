Imports GalvaVik.Data

Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.BlockEditor

Imports System.Reflection
Imports System.Windows.Forms

Imports BaseClasses.Utils


Namespace Designer
Partial Class CommonUtils


    Friend Shared Function GetChildrenFromParent(ByVal parent As Control, ByVal childType As String) As ArrayList
        Dim childList As New ArrayList()

        ' Matches on the control's Name, not its type. The parent itself is included when its name
        ' matches, and results come parent first, then depth-first.
        If parent.Name = childType Then
            childList.Add(parent)
        End If

        Dim ctrls As ArrayList
        For Each ctrl As Control In parent.Controls
            ctrls = GetChildrenFromParent(ctrl, childType)
            If Not IsNothing(ctrls) Then
                childList.AddRange(ctrls)
            End If
        Next

        Return childList
    End Function

    ''' <summary>
    ''' Gets all nodes that are children of this node, including all grandchildren, etc.
    ''' </summary>
    ''' <param name="includeRoot">Whether to include the given node in the result list</param>
    Friend Shared Function GetChildAndGrandChildNodes(ByVal treeNode As TreeNode, ByVal includeRoot As Boolean) As List(Of TreeNode)
        ' Pre-order: a node always comes before its descendants. includeRoot only affects the
        ' starting node, and every descendant is always included.
        Dim childAndGrandChildNodes As New List(Of TreeNode)
        If includeRoot = True Then
            childAndGrandChildNodes.Add(treeNode)
        End If
        If treeNode.Nodes.Count > 0 Then
            For Each child As TreeNode In treeNode.Nodes
                childAndGrandChildNodes.AddRange(GetChildAndGrandChildNodes(child, True))
            Next
        End If
        Return childAndGrandChildNodes
    End Function

    ''' <summary>
    ''' Sort the controls in the tree. Will sort the "topmost" level as determined by nestedLevelToSort 
    ''' and recursively do the same for the depth specified for the other branches. If the 
    ''' specified nested level is a child level (>1) only the branches that belong to items of that 
    ''' child level will be sorted.
    ''' </summary>
    ''' <param name="tree">Tree to clean up </param>
    ''' <param name="nestedLevelToSort">How deep the recursion for sorting the items should go. Zero means the first level should be sorted
    '''                                 and then children should be sorted to the depth specified by howDeep (see below). Values higher than 
    '''                                 0 mean that only items that are children at the level will be sorted. If the specified level doesn't
    '''                                 exist in the tree nothing will be sorted.
    ''' </param>
    ''' <param name="howDeep">How deep to go sorting each branch starting at the root sorted level.</param>
    Friend Shared Sub TreeSort(ByRef tree As TreeView,
                               ByVal nestedLevelToSort As Integer, Optional ByVal howDeep As Integer = Integer.MaxValue)
        ' nestedLevelToSort n sorts the node lists found at depth n, where 0 is the top level, and
        ' howDeep counts that level as one. Example: level 0 with howDeep 2 sorts the top level
        ' and its children only, and level 2 with howDeep 1 sorts only the grandchildren lists.
        ' Level 0 sorts the top level even when howDeep is 0 or less.
        If Not tree Is Nothing Then
            If tree.Nodes.Count = 0 Then
                Return
            End If

            If nestedLevelToSort < 0 Then
                Return
            End If

            ' Any exception, including one from SubNodesSort, ends the sort without being
            ' reported. Lists already reordered stay that way.
            Try
                If nestedLevelToSort = 0 Then
                    'Sort the first two levels
                    Dim duplicateNodes As New List(Of TreeNode)
                    Dim nodes As New SortedList(Of String, TreeNode)
                    ' Nodes are keyed by Text and ordered by the default string comparer. A later
                    ' node whose Text matches an earlier one is treated as a duplicate and removed
                    ' along with its whole subtree.
                    For Each node As TreeNode In tree.Nodes
                        'Remove duplicates, if any
                        If (Not nodes.ContainsKey(node.Text)) Then
                            nodes.Add(node.Text, node)
                        Else
                            duplicateNodes.Add(node)
                        End If
                    Next

                    Dim index As Integer
                    For index = 0 To duplicateNodes.Count - 1
                        tree.Nodes.Remove(duplicateNodes.Item(index))
                    Next

                    'Add the controls back in alphabetical order
                    Dim insertIndex As Integer = 0
                    For Each node As KeyValuePair(Of String, TreeNode) In nodes
                        ' A TreeNode cannot sit in two places in a tree, so each node is removed
                        ' before it is inserted. Inserting at 0, 1, 2 in key order leaves the
                        ' level sorted.
                        tree.Nodes.Remove(node.Value)
                        tree.Nodes.Insert(insertIndex, node.Value)
                        insertIndex = insertIndex + 1
                    Next

                    'Now "indent" one level thought
                    For Each childNode As TreeNode In tree.Nodes
                        SubNodesSort(childNode, 0, howDeep - 1)
                    Next
                Else
                    For Each childNode As TreeNode In tree.Nodes
                        SubNodesSort(childNode, nestedLevelToSort - 1, howDeep)
                    Next
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Friend Shared Sub SubNodesSort(ByRef node As TreeNode, ByVal relativeNestedLevel As Integer, ByVal howDeep As Integer)
        If Not node Is Nothing Then
            If node.Nodes.Count = 0 Then
                Return
            End If

            ' Each level sorted below the starting level uses up one unit of howDeep. At zero the
            ' branch is left as it is.
            If howDeep <= 0 Then
                Return
            End If

            If relativeNestedLevel = 0 Then
                Dim duplicateNodes As New List(Of TreeNode)
                Dim nodes As New SortedList(Of String, TreeNode)
                For Each child As TreeNode In node.Nodes
                    'Remove duplicates, if any
                    If (Not nodes.ContainsKey(child.Text)) Then
                        nodes.Add(child.Text, child)
                    Else
                        duplicateNodes.Add(child)
                    End If
                Next

                Dim index As Integer
                For index = 0 To duplicateNodes.Count - 1
                    node.Nodes.Remove(duplicateNodes.Item(index))
                Next

                'Add the fields back in alphabetical order
                Dim insertIndex As Integer = 0
                For Each child As KeyValuePair(Of String, TreeNode) In nodes
                    node.Nodes.Remove(child.Value)
                    node.Nodes.Insert(insertIndex, child.Value)
                    insertIndex = insertIndex + 1
                Next

                For Each childNode As TreeNode In node.Nodes
                    SubNodesSort(childNode, 0, howDeep - 1)
                Next
            Else
                For Each childNode As TreeNode In node.Nodes
                    SubNodesSort(childNode, relativeNestedLevel - 1, howDeep)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sort the controls in the tree. Will sort the "topmost" level as determined by nestedLevelToSort 
    ''' and recursively do the same for the depth specified for the other branches. If the 
    ''' specified nested level is a child level (>1) only the branches that belong to items of that 
    ''' child level will be sorted.
    ''' </summary>
    ''' <param name="tree">Tree to clean up </param>
    ''' <param name="nestedLevelToSort">How deep the recursion for sorting the items should go. Zero means the first level should be sorted
    '''                                 and then children should be sorted to the depth specified by howDeep (see below). Values higher than 
    '''                                 0 mean that only items that are children at the level will be sorted. If the specified level doesn't
    '''                                 exist in the tree nothing will be sorted.
    ''' </param>
    ''' <param name="howDeep">How deep to go sorting each branch starting at the root sorted level.</param>
    Friend Shared Sub TreeSort(ByRef tree As PrunableTreeView,
                               ByVal nestedLevelToSort As Integer, Optional ByVal howDeep As Integer = Integer.MaxValue)
        If Not tree Is Nothing Then
            If tree.Nodes.Count = 0 Then
                Return
            End If

            If nestedLevelToSort < 0 Then
                Return
            End If

            ' Any exception, including one from SubNodesSort, ends the sort without being
            ' reported. Lists already reordered stay that way.
            Try
                If nestedLevelToSort = 0 Then
                    'Sort the first two levels
                    Dim duplicateNodes As New List(Of PrunableTreeNode)
                    Dim nodes As New SortedList(Of String, PrunableTreeNode)
                    ' Every node must be a PrunableTreeNode. Any other node type makes this loop's
                    ' conversion throw, and the catch then ends the sort.
                    For Each node As PrunableTreeNode In tree.Nodes
                        'Remove duplicates, if any
                        If (Not nodes.ContainsKey(node.Text)) Then
                            nodes.Add(node.Text, node)
                        Else
                            duplicateNodes.Add(node)
                        End If
                    Next

                    Dim index As Integer
                    For index = 0 To duplicateNodes.Count - 1
                        tree.Nodes.Remove(duplicateNodes.Item(index))
                    Next

                    'Add the controls back in alphabetical order
                    Dim insertIndex As Integer = 0
                    For Each node As KeyValuePair(Of String, PrunableTreeNode) In nodes
                        tree.Nodes.Remove(node.Value)
                        tree.Nodes.Insert(insertIndex, node.Value)
                        insertIndex = insertIndex + 1
                    Next

                    'Now "indent" one level thought
                    For Each childNode As PrunableTreeNode In tree.Nodes
                        SubNodesSort(childNode, 0, howDeep - 1)
                    Next
                Else
                    For Each childNode As PrunableTreeNode In tree.Nodes
                        SubNodesSort(childNode, nestedLevelToSort - 1, howDeep)
                    Next
                End If
            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Shared Sub SubNodesSort(ByRef node As PrunableTreeNode, 
                                    ByVal relativeNestedLevel As Integer, ByVal howDeep As Integer)
        If Not node Is Nothing Then
            If node.Nodes.Count = 0 Then
                Return
            End If

            ' Each level sorted below the starting level uses up one unit of howDeep. At zero the
            ' branch is left as it is.
            If howDeep <= 0 Then
                Return
            End If

            If relativeNestedLevel = 0 Then
                Dim duplicateNodes As New List(Of PrunableTreeNode)
                Dim nodes As New SortedList(Of String, PrunableTreeNode)
                For Each child As PrunableTreeNode In node.Nodes
                    'Remove duplicates, if any
                    If (Not nodes.ContainsKey(child.Text)) Then
                        nodes.Add(child.Text, child)
                    Else
                        duplicateNodes.Add(child)
                    End If
                Next

                Dim index As Integer
                For index = 0 To duplicateNodes.Count - 1
                    node.Nodes.Remove(duplicateNodes.Item(index))
                Next

                'Add the fields back in alphabetical order
                Dim insertIndex As Integer = 0
                For Each child As KeyValuePair(Of String, PrunableTreeNode) In nodes
                    node.Nodes.Remove(child.Value)
                    node.Nodes.Insert(insertIndex, child.Value)
                    insertIndex = insertIndex + 1
                Next

                For Each childNode As PrunableTreeNode In node.Nodes
                    SubNodesSort(childNode, 0, howDeep - 1)
                Next
            Else
                For Each childNode As PrunableTreeNode In node.Nodes
                    SubNodesSort(childNode, relativeNestedLevel - 1, howDeep)
                Next
            End If
        End If
    End Sub

    Public Shared Function CreateObject(ByVal assembly As Assembly, ByVal namespaces As String, ByVal className As String, Optional ByVal params() As Object = Nothing) As Object
        ' The type lookup ignores case and returns Nothing instead of throwing when the name is
        ' not found. Nothing for params calls the parameterless constructor, and constructor
        ' errors propagate.
        Dim obj As Type = assembly.GetType(namespaces & "." & className, False, True)
        If (obj Is Nothing) Then Return Nothing
        Return System.Activator.CreateInstance(obj, params)
    End Function

    Public Shared Function CreateObject(ByVal assembly As Assembly, ByVal classNameWithNameSpace As String, Optional ByVal params() As Object = Nothing) As Object
        Dim obj As Type = assembly.GetType(classNameWithNameSpace, False, True)
        If (obj Is Nothing) Then Return Nothing
        Return System.Activator.CreateInstance(obj, params)
    End Function

    Public Shared Function GetDataSourceName(ByVal fieldOrTableName As String, ByVal operation As String) As String
        ' The dot trim runs after "Query" is appended, so only the text after the last dot in the
        ' combined name is kept. Example: "Orders.Total" with "Sum" gives "Orders.TotalSumQuery",
        ' trimmed to "TotalSumQuery" before GetVbName.
        Dim dsName As String = fieldOrTableName & operation & "Query"
        If dsName.Contains(".") Then
            dsName = dsName.Substring(dsName.LastIndexOf(".") + 1)
        End If
        Return BaseClasses.Data.BaseColumn.GetVbName(dsName)
    End Function

    Public Shared Function GetDataSourceName(ByVal payload As SumsAndCountsPayload) As String
        ' Count has no target field, so the name is built from the table code name instead.
        If payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count Then
            Return GetDataSourceName(payload.TargetTable.TableCodeName, SumsAndCountsPayload.GetActionString(BlockEditor.SumsAndCountsPayload.Actions.Count))
        Else
            Return GetDataSourceName(payload.TargetField, SumsAndCountsPayload.GetActionString(payload.Action))
        End If
    End Function

    Public Shared Function GetControlName(ByVal fieldOrTableName As String, ByVal operation As String, Optional ByVal isChart As Boolean = False) As String
        Dim controlName As String = fieldOrTableName & operation
        If controlName.Contains(".") Then
            controlName = controlName.Substring(controlName.LastIndexOf(".") + 1)
        End If
        controlName = BaseClasses.Data.BaseColumn.GetVbName(controlName)
        If isChart Then
            ' The suffix is added after GetVbName, so that conversion never alters it. Example:
            ' "Orders.Total" and "Avg" with isChart give GetVbName("TotalAvg") & "Chart".
            controlName &= "Chart"
        End If
        Return controlName
    End Function

    Public Shared Function GetControlName(ByVal payload As SumsAndCountsPayload) As String
        If payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count Then
            Return GetControlName(payload.TargetTable.TableCodeName, SumsAndCountsPayload.GetActionString(BlockEditor.SumsAndCountsPayload.Actions.Count), False)
        Else
            Return GetControlName(payload.TargetField, SumsAndCountsPayload.GetActionString(payload.Action), False)
        End If
    End Function

    Public Shared Function GetChartTitleName(ByVal fieldOrTableName As String, ByVal operation As String, ByVal indexFieldName As String, ByVal forRunTime As Boolean) As String
        Dim fieldName As String = fieldOrTableName
        Dim showCaseName As String

        If fieldName.Contains(".") Then
            fieldName = fieldName.Substring(fieldName.LastIndexOf(".") + 1)
            If forRunTime Then
                fieldName = """" & fieldName
            End If
        End If

        showCaseName = indexFieldName
        If showCaseName.Contains(".") Then
            showCaseName = showCaseName.Substring(showCaseName.LastIndexOf(".") + 1)
            If forRunTime Then
                showCaseName = """" & showCaseName
            End If
        End If

        ' Example: "Orders.Total" and "Orders.Region" give "Total  x  Region", with two spaces on
        ' each side of the x. The operation argument is not used.
        Dim title As String = fieldName & "  x  " & showCaseName
        ' For run time the title is expression text joining the names with + "  x  " +. The
        ' leading quote is added only to a name that contained a dot, so other names are inserted
        ' as they are.
        If forRunTime Then
            title = (fieldName & " + ""  x  "" + " & showCaseName)
        End If

        Return title
    End Function

    Public Shared Function GetValueTitle(ByVal fieldOrTableName As String, ByVal operation As String) As String
        Dim fieldName As String = fieldOrTableName
        If fieldName.Contains(".") Then
            ' Unlike the other helpers this cuts at the first dot, so "a.b.c" becomes "b.c". A
            ' quote is prepended only when the remaining text ends with one, and the operation
            ' argument is not used.
            fieldName = fieldName.Substring(fieldName.IndexOf(".") + 1)
            If fieldName.EndsWith("""") Then
                fieldName = """" & fieldName
            End If

        End If

        Return fieldName
    End Function


    Public Shared Function GetColumnUIName(ByVal cd As SchemaManagement.ColumnDefinition) As String

        If cd Is Nothing Then Return ""

        Dim uiName As String = ""
        ' The result is quoted text in every case except a user-defined name starting with "=",
        ' which is returned bare as an expression. TrimStart drops every leading "=" and space, so
        ' "= Now()" becomes Now().
        If cd.DefaultUiName = "%LANRODEX_DEFAULT%" Then
            uiName = """" & ConvertDBNameToUIName(cd.UniqueName, True) & """"
        Else
            If Not cd.IsDefaultUINameUserDefined Then
                uiName = """" & cd.DefaultUiName.TrimStart(New Char() {"="c, " "c}).Trim() & """"
            Else
                If cd.DefaultUiName.Trim().StartsWith("=") Then
                    ' using a buildin function so remove the "="
                    uiName = cd.DefaultUiName.TrimStart(New Char() {"="c, " "c}).Trim()
                Else
                    ' user defined name
                    uiName = """" & cd.DefaultUiName.TrimStart(New Char() {"="c, " "c}).Trim() & """"
                End If
            End If
        End If

        Return uiName
    End Function

    Public Shared Function GetColumnUIName(ByVal cName As String, ByVal td As SchemaManagement.XmlTableDefinition) As String

        If String.IsNullOrEmpty(cName) OrElse _
            td Is Nothing Then
            Return ""
        End If

        Dim cd As SchemaManagement.ColumnDefinition = td.GetColumnByAnyName(cName)

        ' An unknown column name is returned as given and unquoted, unlike the quoted names from
        ' the other overload.
        If cd Is Nothing Then
            ' rather than throwing what can I return
            Return cName
        End If

        Return GetColumnUIName(cd)
    End Function


    Public Shared Function GetSumsCountsTitle(ByVal payload As SumsAndCountsPayload, ByVal forEach As String) As String
        Dim [property] As String = ""
        ' Count has no target field, so the table's name stands in for it.
        If payload.Action = BlockEditor.SumsAndCountsPayload.Actions.Count Then
            [property] = GetValueTitle(TableNamingManager.GetTableNameFromTableUniqueName(payload.TargetTable.TableName), GetAction(payload))
        Else
            [property] = GetValueTitle(payload.TargetField, GetAction(payload))
        End If

        ' Example: target "Orders.Amount" gives "Amount for each Region" with forEach "Region",
        ' and "Total Amount" when forEach is empty or Nothing.
        If Not String.IsNullOrEmpty(forEach) Then
            [property] = [property] & " for each " & forEach
        Else
            [property] = "Total " & [property]
        End If

        Return [property]
    End Function

    ''' <summary>
    ''' Lookup order is the column's own Format, then the base-class display format, then a format
    ''' from the value type. A missing payload, table, field or column, or any exception, gives "".
    ''' A base-class lookup that finds nothing gives Nothing, so callers must handle both.
    ''' </summary>
    Public Shared Function GetFormatForValueColumn(ByVal payload As ChartsPayload) As String
        If payload Is Nothing Then Return ""
        If payload.TargetTable Is Nothing Then Return ""
        If String.IsNullOrEmpty(payload.TargetField) Then Return ""

        ' if the user choice format
        Dim cd As SchemaManagement.ColumnDefinition = payload.TargetTable.GetColumnByAnyName(payload.TargetField)
        If cd Is Nothing Then Return ""
        If Not String.IsNullOrEmpty(cd.Format) Then Return cd.Format

        Try
            ' find col Value Type from base class
            Dim td As New BaseClasses.Data.TableDefinition()
            Dim loaderBaseClasses As New TableDefinitionLoaderForBaseClasses()
            td = loaderBaseClasses.GetTableDefinition(cd.TableDef.TableName)

            If Not (td Is Nothing) Then
                For Each bc As BaseClasses.Data.BaseColumn In td.ColumnList
                    ' A column is used when the table is virtual (a join of other tables) and its UniqueName equals the
                    ' column's UniqueName, or, for any table type, when its InternalName equals
                    ' that UniqueName. The first column that qualifies decides the result, because
                    ' every path below returns.
                    If td.TableType = BaseClasses.Data.TableDefinition.TableTypes.Virtual AndAlso _
                       bc.UniqueName = cd.UniqueName Then
                    ElseIf bc.InternalName <> cd.UniqueName Then
                        'Move on 
                        Continue For
                    End If

                    If Not String.IsNullOrEmpty(bc.ToDisplayStringFormat) Then
                        Return bc.ToDisplayStringFormat
                    End If
                    ' Without a display format the value type decides: Decimal gives "0.00",
                    ' signed and unsigned integers give "0", and any other type gives Nothing
                    ' without looking at later columns.
                    Select Case bc.ColumnValueType
                        Case TypeCode.Decimal
                            Return "0.00"
                        Case TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                            Return "0"
                        Case TypeCode.UInt16, TypeCode.UInt32, TypeCode.UInt64
                            Return "0"
                        Case Else
                            Return Nothing
                    End Select
                Next
            End If
            Return Nothing
        Catch ex As Exception
        End Try
        Return ""
    End Function

    Public Shared Function GetSelectType(ByVal payload As ChartsPayload) As Cdf.Generated.SelectType
        Dim st As New Cdf.Generated.SelectType()
        st.Field = payload.TargetField
        st.Table = payload.TargetTable.TableName

        Dim selectAs As String = ""
        ' ChartsPayload.Action is compared with the SumsAndCountsPayload.Actions values.
        Select Case payload.Action
            Case BlockEditor.SumsAndCountsPayload.Actions.Average
                st.SQLOperation = Cdf.Generated.SQLOperationType.Average
                selectAs = st.Field & "Avg"
            Case BlockEditor.SumsAndCountsPayload.Actions.Max
                st.SQLOperation = Cdf.Generated.SQLOperationType.Maximum
                selectAs = st.Field & "Max"
            Case BlockEditor.SumsAndCountsPayload.Actions.Min
                st.SQLOperation = Cdf.Generated.SQLOperationType.Minimum
                selectAs = st.Field & "Min"
            Case BlockEditor.SumsAndCountsPayload.Actions.Sum
                st.SQLOperation = Cdf.Generated.SQLOperationType.Sum
                selectAs = st.Field & "Sum"
            Case BlockEditor.SumsAndCountsPayload.Actions.Count
                st.SQLOperation = Cdf.Generated.SQLOperationType.CountOf
                selectAs = payload.TargetTable.TableCodeName & "Count"
        End Select

        ' Example: Field "Orders.Amount" with Sum gives "Orders.AmountSum", trimmed to "AmountSum"
        ' before GetVbName. Count uses the table code name instead of the field.
        If selectAs.IndexOf(".") >= 0 Then
            selectAs = selectAs.Substring(selectAs.LastIndexOf(".") + 1)
        End If
        selectAs = BaseClasses.Data.BaseColumn.GetVbName(selectAs)
        st.SelectAs = selectAs

        Return st
    End Function

    Public Shared Function GetSelectType(ByVal payload As SumsAndCountsPayload) As Cdf.Generated.SelectType
        Dim st As New Cdf.Generated.SelectType()
        st.Field = payload.TargetField
        st.Table = payload.TargetTable.TableName

        Dim selectAs As String = ""
        Select Case payload.Action
            Case BlockEditor.SumsAndCountsPayload.Actions.Average
                st.SQLOperation = Cdf.Generated.SQLOperationType.Average
                selectAs = st.Field & "Avg"
            Case BlockEditor.SumsAndCountsPayload.Actions.Max
                st.SQLOperation = Cdf.Generated.SQLOperationType.Maximum
                selectAs = st.Field & "Max"
            Case BlockEditor.SumsAndCountsPayload.Actions.Min
                st.SQLOperation = Cdf.Generated.SQLOperationType.Minimum
                selectAs = st.Field & "Min"
            Case BlockEditor.SumsAndCountsPayload.Actions.Sum
                st.SQLOperation = Cdf.Generated.SQLOperationType.Sum
                selectAs = st.Field & "Sum"
            Case BlockEditor.SumsAndCountsPayload.Actions.Count
                st.SQLOperation = Cdf.Generated.SQLOperationType.CountOf
                selectAs = payload.TargetTable.TableCodeName & "Count"
        End Select

        If selectAs.IndexOf(".") >= 0 Then
            selectAs = selectAs.Substring(selectAs.LastIndexOf(".") + 1)
        End If
        selectAs = BaseClasses.Data.BaseColumn.GetVbName(selectAs)
        st.SelectAs = selectAs

        Return st
    End Function

    Public Shared Function GetAction(ByVal payload As ChartsPayload) As String
        ' An action outside these five returns Nothing. The suffixes match those used for the
        ' SelectAs aliases in GetSelectType.
        Select Case payload.Action
            Case BlockEditor.SumsAndCountsPayload.Actions.Count
                Return "Count"
            Case BlockEditor.SumsAndCountsPayload.Actions.Average
                Return "Avg"
            Case BlockEditor.SumsAndCountsPayload.Actions.Max
                Return "Max"
            Case BlockEditor.SumsAndCountsPayload.Actions.Min
                Return "Min"
            Case BlockEditor.SumsAndCountsPayload.Actions.Sum
                Return "Sum"
        End Select
    End Function


    Public Shared Function GetAction(ByVal payload As SumsAndCountsPayload) As String
        Select Case payload.Action
            Case BlockEditor.SumsAndCountsPayload.Actions.Count
                Return "Count"
            Case BlockEditor.SumsAndCountsPayload.Actions.Average
                Return "Avg"
            Case BlockEditor.SumsAndCountsPayload.Actions.Max
                Return "Max"
            Case BlockEditor.SumsAndCountsPayload.Actions.Min
                Return "Min"
            Case BlockEditor.SumsAndCountsPayload.Actions.Sum
                Return "Sum"
        End Select
    End Function

#If (Not CodeAnalysis) Then
    Public Shared Function ValidateChartsCustomProperty(ByVal cProperty As String) As String
        ' Returns "" when the chart accepts the properties, otherwise the exception message for
        ' display. The series must be attached to the area created above.
        Dim tempCrtl As New DataVisualization.Charting.Chart
        Try
            Dim tempArea1 As DataVisualization.Charting.ChartArea = tempCrtl.ChartAreas.Add("ChartArea1")
            Dim tempSeries As DataVisualization.Charting.Series = tempCrtl.Series.Add("Series1")
            tempSeries.ChartArea = "ChartArea1"

            ' Charts will throw an exception if the input parameters are invalid so we call it here just to validate
            ' as it will be called later on from the Designer when it creates the controls.
            tempCrtl.Series("Series1").CustomProperties = cProperty
            Return ""
        Catch ex As Exception
            Return ex.Message
        Finally
            tempCrtl.Dispose()
        End Try
    End Function
#End If

    Public Shared Function ValidateExportThreshold(ByVal exportThreshold As Integer, Optional ByVal displayMessage As Boolean = True) As Boolean
        Dim failSaveMessage As String = "Failed Saving Application Settings"
        Dim thresholdExceedsMaxMessage As String = "Maximum Microsoft Excel rows cannot be equal to 0 or greater than " & ExportMaxThreshold
        ' Zero and anything above ExportMaxThreshold are rejected, so 50000 passes and 50001
        ' fails. Pass displayMessage False to check without showing the message box.
        If exportThreshold > ExportMaxThreshold OrElse exportThreshold = 0 Then
            If displayMessage Then
                MessageBox.Show(thresholdExceedsMaxMessage, failSaveMessage, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return False
        End If
        Return True
    End Function

End Class
End Namespace
