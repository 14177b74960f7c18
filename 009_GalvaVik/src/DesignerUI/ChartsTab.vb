Option Strict Off
Option Explicit On
Imports GalvaVik.Designer

Namespace DesignerUI
Partial Friend Class ChartsTab

    Inherits Global.GalvaVik.BaseToolBoxTab

    Private Const ChartControlClass As String = "System.Web.UI.DataVisualization.Charting.Chart"

    Friend Sub New()
        MyBase.New()
        Me.trFields = New System.Windows.Forms.TreeView()
        Me.trFields.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.trFields.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trFields.Name = "trFields"
        Me.Controls.Add(Me.trFields)
        Me.Text = "Charts"
        Me.Name = "Charts"
    End Sub

    ''' <summary>
    ''' One node per linked table of the layout's connection. Dropping it opens the charts wizard
    ''' on that table, which picks the fields to group and total.
    ''' </summary>
    Protected Overrides Sub InitializeTreeView()
        trFields.BeginUpdate()
        Try
            trFields.Nodes.Clear()
            If BEditor.PanelProtoType Is Nothing OrElse BEditor.CurrentDBConnection Is Nothing Then
                trFields.Nodes.Add("No object for dragging and dropping")
                Return
            End If
            Dim connectionName As String = BEditor.CurrentDBConnection.ConnectionName
            Dim tableDefs As List(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition) = BEditor.SchemaManager.GetCurrentlyLinkedTableDefinitions(connectionName, False)
            Dim ht As Dictionary(Of String, GalvaVik.Designer.SchemaManagement.XmlTableDefinition) = CommonUtils.GetTableDefinitionHashTable(tableDefs)
            For Each nameAndDisplay As BaseClasses.Data.NameAndDisplay In TableNamingManager.GetSchemaAndTablesDisplayText(connectionName, tableDefs, False)
                Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = ht(nameAndDisplay.Name)
                Dim tableNode As New System.Windows.Forms.TreeNode(nameAndDisplay.DisplayText)
                tableNode.Tag = New TreeObject(Nothing, "", tableDef, "", tableDef, BlockEditor.SumsAndCountsPayload.Actions.Count, True)
                trFields.Nodes.Add(tableNode)
            Next
        Finally
            trFields.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' As in the other tabs, the drag carries a copy of the node and of its tree object, named
    ''' free on the page, so the toolbox node keeps its base name.
    ''' </summary>
    Private Sub trFields_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles trFields.ItemDrag
        Dim itemNode As System.Windows.Forms.TreeNode = TryCast(e.Item, System.Windows.Forms.TreeNode)
        If itemNode Is Nothing OrElse Not TypeOf itemNode.Tag Is TreeObject Then Exit Sub
        itemNode.TreeView.SelectedNode = itemNode
        Dim draggedNode As System.Windows.Forms.TreeNode = CType(itemNode.Clone(), System.Windows.Forms.TreeNode)
        Dim draggedObject As TreeObject = CType(itemNode.Tag, TreeObject).Clone()
        Dim uniqueName As String = BEditor.GetUniqueName(draggedObject.Name, False, True)
        If uniqueName IsNot Nothing Then draggedObject.Name = uniqueName
        draggedNode.Tag = draggedObject
        trFields.DoDragDrop(draggedNode, System.Windows.Forms.DragDropEffects.Copy)
    End Sub

    Public Overrides Function GetHTMLToInsert(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As String
        Dim treeObject As TreeObject = TryCast(e.TreeNode.Tag, TreeObject)
        If treeObject Is Nothing Then Return ""
        Return GetChartTag(treeObject.Name)
    End Function

    Private Shared Function GetChartTag(ByVal chartName As String) As String
        Return "<asp:chart id=""" & chartName & """ runat=""server"" />"
    End Function

    ''' <summary>
    ''' Runs the charts wizard on the dropped table. Finish adds the chart (an asp:chart) and the
    ''' data source it reads, named as the chart with Query for Chart, to the page's CDF and
    ''' inserts the chart's tag; Cancel changes nothing.
    ''' </summary>
    Public Overrides Function Drop(ByVal e As GalvaVik.Designer.CustomDataGrid.DropEventArgs) As UpdateForDrop
        Dim dropObj As TreeObject = CType(e.TreeNode.Tag, TreeObject)
        Dim insideItemTemplate As Boolean = DesignAndPreviewPage.GetInheritedInsideItemTemplate(BEditor.CurrentDataLayout, e.SectionName)
        Dim curLayout As String = ""
        If BEditor.PanelProtoType IsNot Nothing Then curLayout = BEditor.PanelProtoType.PanelType
        ' In a record or repeater panel the chart can follow the panel's record, through the
        ' wizard's second joins step.
        Dim isInsidePanel As Boolean = insideItemTemplate OrElse BEditor.CurrentDataLayout.Type = LayoutType.RecordPanel OrElse _
            BEditor.CurrentDataLayout.Type = LayoutType.RepeaterPanel OrElse PanelTemplateManager.IsRecordPanel(curLayout)

        Dim dropWizard As New ChartsWizardDialog(dropObj.pPayload, BEditor.CurLayoutTable, isInsidePanel, BEditor)
        Dim res As System.Windows.Forms.DialogResult = dropWizard.ShowDialog()
        If res = System.Windows.Forms.DialogResult.Cancel OrElse res = System.Windows.Forms.DialogResult.Abort Then
            Return Nothing
        End If
        Dim chartName As String = AddChartToCBF(dropWizard.CurrentWizard, insideItemTemplate)

        Dim tableDef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = dropWizard.CurrentWizard.Payload.FromTable
        If tableDef IsNot Nothing Then
            Dim errorMessage As String = ""
            GalvaVik.Designer.SchemaManagement.XmlTableDefinition.SetInUse(tableDef, Nothing, errorMessage, True)
        End If

        Dim update As New UpdateForDrop
        update.Html = New String() {GetChartTag(chartName)}
        Return update
    End Function

    ''' <summary>
    ''' Adds the wizard's chart and its data source to the CDF, in the control hosting the node
    ''' selected in the page object tree, and returns the chart's name. The data source takes the
    ''' wizard's selects with the aggregate it plots, cluster, top count and joins (the second list joins the panel's table);
    ''' the chart takes its type, look and titles, and the select aliases it plots.
    ''' </summary>
    Private Function AddChartToCBF(ByVal wizard As ChartsWizard, ByVal insideItemTemplate As Boolean) As String
        Dim cdf As GalvaVik.Designer.Cdf.ComponentDefinition = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentStateManager.CDF
        Dim page As DesignAndPreviewPage = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage
        Dim chartName As String = BEditor.GetUniqueName(wizard.ControlName, True, True)
        Dim dataSourceName As String = chartName & "Query"
        If chartName.EndsWith("Chart") Then dataSourceName = chartName.Substring(0, chartName.Length - "Chart".Length) & "Query"
        dataSourceName = BEditor.GetUniqueName(dataSourceName, True, True)

        Dim chart As New GalvaVik.Designer.Cdf.ComponentAttributeGroup(chartName, "Aspx")
        Dim dataSource As New GalvaVik.Designer.Cdf.ComponentAttributeGroup(dataSourceName, "DataSource")
        Dim insideControl As String = BEditor.CurrentPanelName
        If page.pageObjectTree.SelectedNode IsNot Nothing Then
            insideControl = page.GetInsideControlFromParent(page.pageObjectTree.SelectedNode.Text)
        End If
        If Not String.IsNullOrEmpty(insideControl) Then
            chart.CreateOrUpdateAttribute("InsideControl", insideControl)
            dataSource.CreateOrUpdateAttribute("InsideControl", insideControl)
        End If
        chart.CreateOrUpdateAttribute("ControlClass", ChartControlClass)
        chart.CreateOrUpdateAttribute("InsideItemTemplate", insideItemTemplate.ToString())

        ' The data source.
        If wizard.Payload.FromTable IsNot Nothing Then
            dataSource.CreateOrUpdateAttribute("Table", wizard.Payload.FromTable.TableName)
        End If
        Dim indexLabel As String = ""
        Dim valueData As String = ""
        ' The wizard's selects are the index's; the value the chart plots is the payload's aggregate, read as the preview reads it.
        Dim selects As New List(Of GalvaVik.Designer.Cdf.Generated.SelectType)
        If wizard.SelectItems IsNot Nothing Then selects.AddRange(wizard.SelectItems)
        If wizard.Payload.TargetTable IsNot Nothing AndAlso selects.TrueForAll(Function(s) s.SQLOperation = GalvaVik.Designer.Cdf.Generated.SQLOperationType.None) Then
            selects.Add(CommonUtils.GetSelectType(wizard.Payload))
            If Not String.IsNullOrEmpty(wizard.JoinedTableAlias) Then selects(selects.Count - 1).TableAlias = wizard.JoinedTableAlias
        End If
        If selects.Count > 0 Then
            dataSource.Selects = selects.ToArray()
            For Each selectItem As GalvaVik.Designer.Cdf.Generated.SelectType In selects
                Dim selectName As String = If(String.IsNullOrEmpty(selectItem.SelectAs), selectItem.Field, selectItem.SelectAs)
                If selectItem.SQLOperation = GalvaVik.Designer.Cdf.Generated.SQLOperationType.None Then
                    If indexLabel = "" Then indexLabel = selectName
                ElseIf valueData = "" Then
                    valueData = selectName
                End If
            Next
        End If
        If wizard.Cluster IsNot Nothing Then dataSource.Cluster = wizard.Cluster
        If wizard.Top > 0 Then dataSource.AddOrModifyProperty("Top", wizard.Top.ToString(), False)
        Dim joinLists As New List(Of GalvaVik.Designer.Cdf.Generated.JoinsListType)
        AddJoinsList(joinLists, wizard.SelectedModifiedJoinList, wizard.JoinedTableAlias, Nothing)
        AddJoinsList(joinLists, wizard.SelectedModifiedJoinList2, wizard.JoinedTableAlias2, BEditor.CurLayoutTable)
        If joinLists.Count > 0 Then dataSource.Joins = joinLists.ToArray()

        ' The chart.
        chart.CreateOrUpdatePassthroughAttribute("ChartType", wizard.ChartType)
        chart.CreateOrUpdatePassthroughAttribute("DataSourceName", dataSourceName)
        chart.CreateOrUpdatePassthroughAttribute("UseDefaultColorScheme", (wizard.UseDefaultPalette AndAlso wizard.UseDefaultColor).ToString())
        chart.CreateOrUpdatePassthroughAttribute("UsePalette", wizard.UsePalette.ToString())
        chart.CreateOrUpdatePassthroughAttribute("Palette", wizard.Palette.ToString())
        chart.CreateOrUpdatePassthroughAttribute("Color", wizard.Color.Name)
        chart.CreateOrUpdatePassthroughAttribute("ShowInsideBar", wizard.ShowInside)
        chart.CreateOrUpdatePassthroughAttribute("LargestFirst", wizard.ShowLargestFirst.ToString())
        chart.CreateOrUpdatePassthroughAttribute("GeneratePercentage", wizard.GeneratePercentage.ToString())
        chart.CreateOrUpdatePassthroughAttribute("LabelFormat", wizard.Format)
        chart.CreateOrUpdatePassthroughAttribute("CustomProperties", wizard.CustomProperty)
        chart.CreateOrUpdatePassthroughAttribute("BarWidth", wizard.BarThickness.ToString())
        chart.CreateOrUpdatePassthroughAttribute("XAxisLabelAngle", wizard.LabelAngle.ToString())
        chart.CreateOrUpdatePassthroughAttribute("Formula:IndexLabel", indexLabel)
        chart.CreateOrUpdatePassthroughAttribute("Formula:ValueData", valueData)
        chart.CreateOrUpdatePassthroughAttribute("Formula:ApplyValueData", Boolean.TrueString)
        chart.CreateOrUpdatePassthroughAttribute("Formula:ChartTitle", """" & If(wizard.ShowTitle, wizard.ChartProperty.ChartTitle, "") & """")
        chart.CreateOrUpdatePassthroughAttribute("Formula:IndexTitle", """" & wizard.IndexTitle & """")
        chart.CreateOrUpdatePassthroughAttribute("Formula:ApplyIndexTitle", wizard.ShowIndexTitle.ToString())
        chart.CreateOrUpdatePassthroughAttribute("Formula:ValueTitle", """" & wizard.ValueTitle & """")
        chart.CreateOrUpdatePassthroughAttribute("Formula:ApplyValueTitle", wizard.ShowValueTitle.ToString())
        chart.CreateOrUpdatePassthroughAttribute("Formula:ApplyLegendURL", Boolean.FalseString)
        chart.CreateOrUpdatePassthroughAttribute("Formula:ApplyDataPointURL", Boolean.FalseString)

        cdf.AddCompositor(dataSourceName, dataSource)
        cdf.AddCompositor(chartName, chart)
        Return chartName
    End Function

    ''' <summary>
    ''' Adds one join list of the data source, its joins in order; it joins tableToJoin, or when
    ''' that is Nothing the last join's table, under the given alias. An empty list adds nothing.
    ''' </summary>
    Private Shared Sub AddJoinsList(ByVal joinLists As List(Of GalvaVik.Designer.Cdf.Generated.JoinsListType), ByVal jList As List(Of BlockEditor.Join), ByVal tableAlias As String, ByVal tableToJoin As String)
        If jList Is Nothing OrElse jList.Count = 0 Then Return
        Dim joins As New List(Of GalvaVik.Designer.Cdf.Generated.JoinType)
        For i As Integer = 0 To jList.Count - 1
            If jList(i).GetJoinCdf(i) IsNot Nothing Then joins.Add(jList(i).GetJoinCdf(i))
        Next
        Dim joinList As New GalvaVik.Designer.Cdf.Generated.JoinsListType
        joinList.Join = joins.ToArray()
        If tableToJoin Is Nothing AndAlso jList(jList.Count - 1).ToTable IsNot Nothing Then
            tableToJoin = jList(jList.Count - 1).ToTable.TableName
        End If
        joinList.TableToJoin = tableToJoin
        joinList.TableToJoinAlias = tableAlias
        joinLists.Add(joinList)
    End Sub

    ''' <summary>
    ''' The same path walked the other way: the joins in reverse order, each turned round so its
    ''' to side (table, field, alias) becomes its from side. The joins are new, so later changes
    ''' to the given list, such as a path still being built, do not reach the result.
    ''' </summary>
    Friend Shared Function ReverseJoinList(ByVal joinList As List(Of BlockEditor.Join)) As List(Of BlockEditor.Join)
        Dim reversed As New List(Of BlockEditor.Join)
        If joinList Is Nothing Then Return reversed
        For i As Integer = joinList.Count - 1 To 0 Step -1
            Dim forward As BlockEditor.Join = joinList(i)
            Dim backward As New BlockEditor.Join
            backward.FromTable = forward.ToTable
            backward.FromField = forward.ToField
            backward.FromTableAlias = forward.ToTableAlias
            backward.ToTable = forward.FromTable
            backward.ToField = forward.FromField
            backward.ToTableAlias = forward.FromTableAlias
            reversed.Add(backward)
        Next
        Return reversed
    End Function

#Region "Drag and Drop"
    ''' <summary>
    ''' Specialized Datasource for drag and drop operations
    ''' </summary>
    Partial Private Class TreeObject

        Inherits DragNDropObject

        ''' <summary>
        ''' pl and pl.TargetTable must not be Nothing, because the table names are read from them.
        ''' </summary>
        Public Sub New(ByVal pl As BlockEditor.ChartsPayload, Optional ByVal canDrop As Boolean = False)
            _pPayload = pl
            _canDrop = canDrop
            _toTableName = pl.TargetTable.TableName
            _tablesCodeName = pl.TargetTable.TableCodeName
            _targetField = pl.TargetField
            ' The display name is the table code name followed by the field, e.g. "Orders" +
            ' "Total" gives "OrdersTotal".
            _name = _tablesCodeName + _targetField
        End Sub

        ''' <summary>
        ''' Initializes pPayload from parameters
        ''' </summary>
        ''' <param name="fromField">Origin field</param>
        ''' <param name="fromTable">Origin table of the field</param>
        ''' <param name="toTable">Target table</param>
        ''' <param name="toField">Field in toTable</param>
        ''' <param name="canDrop">True if the tree object can be dropped</param>
        ''' <remarks>
        ''' Wraps the parameters in a Payload.
        ''' </remarks>
        Public Sub New(ByVal joinList As List(Of BlockEditor.Join), ByVal toField As String, ByVal toTable As GalvaVik.Designer.SchemaManagement.XmlTableDefinition, ByVal fromField As String, ByVal fromTable As GalvaVik.Designer.SchemaManagement.XmlTableDefinition, ByVal action As BlockEditor.SumsAndCountsPayload.Actions, Optional ByVal canDrop As Boolean = False)
            _canDrop = canDrop
            _toTableName = toTable.TableName
            _tablesCodeName = toTable.TableCodeName
            _targetField = toField
            _pPayload = New BlockEditor.ChartsPayload()
            ' A Nothing join list leaves the new payload's Joins as created.
            If (joinList IsNot Nothing) Then
                _pPayload.Joins.Add(joinList)
            End If

            _pPayload.TargetField = toField
            _pPayload.TargetTable = toTable

            _pPayload.FromField = fromField
            _pPayload.FromTable = fromTable

            _pPayload.Action = action
            _name = _tablesCodeName + _targetField
        End Sub

        ''' <summary>
        ''' Name-only item: it can always be dropped, and it has no payload, table or field.
        ''' </summary>
        Sub New(ByVal name As String)
            _name = name
            _canDrop = True
        End Sub

        Friend Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Public Overrides ReadOnly Property Names() As String()
            Get
                Return New String() {_name}
            End Get
        End Property

        ''' <summary>
        ''' sectionName is not consulted; the answer is fixed when the item is built.
        ''' </summary>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            Return _canDrop
        End Function

        ''' <summary>
        ''' Returns "Charts"
        ''' </summary>
        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return "Charts"
            End Get
        End Property

        ''' <summary>
        ''' Returns a blank gen tag
        ''' </summary>
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get
                ' Callers always get a one-element array, never Nothing.
                Dim blankGenTag As String = ""
                Return New String() {blankGenTag}
            End Get
        End Property

        ''' <summary>
        ''' Contains the name of the destination table
        ''' </summary>
        ''' <returns>The name of the destination table</returns>
        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _toTableName
            End Get
        End Property

        ''' <summary>
        ''' Not needed for Charts, returns Nothing
        ''' </summary>
        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return Nothing
            End Get
        End Property

        Friend _pPayload As BlockEditor.ChartsPayload = Nothing

        Friend Property pPayload() As BlockEditor.ChartsPayload
            Get
                Return _pPayload
            End Get
            Set(ByVal Value As BlockEditor.ChartsPayload)
                _pPayload = Value
            End Set
        End Property

        Public Overrides ReadOnly Property FieldName() As String
            Get
                Return _targetField
            End Get
        End Property
        Private _name As String
        Private _canDrop As Boolean
        Private _toTableName As String
        Private _tablesCodeName As String
        Private _targetField As String
        Private _panelType As String
        Private _fk As GalvaVik.Designer.SchemaManagement.ForeignKey
        Friend Property FK() As GalvaVik.Designer.SchemaManagement.ForeignKey
            Get
                Return _fk
            End Get
            Set(ByVal Value As GalvaVik.Designer.SchemaManagement.ForeignKey)
                _fk = Value
            End Set
        End Property

        Friend ReadOnly Property PanelType() As String
            Get
                Return _panelType
            End Get
        End Property

        'To clone deep copy the payload object
        Friend Function Clone() As ChartsTab.TreeObject
            ' Only the payload copy, the drop flag and the name carry over. Name is set afterwards
            ' so a renamed item keeps its name rather than the one rebuilt from the payload.
            Dim newTreeObject As New ChartsTab.TreeObject(_pPayload.Clone, _canDrop)
            newTreeObject.Name = Name
            Return newTreeObject
        End Function
    End Class
#End Region


End Class
End Namespace
