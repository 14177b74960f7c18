' Answers questions about one panel of a page definition while migrated layout code is generated:
' how many items it holds, how wide its last cells should span, whether fields align right, and
' which child panels sit under it. The constructor stores the panel, page definition and schema
' manager and publishes the new object through the shared Instance, so callers reach the most
' recently built object without holding a reference. The count helpers read the panel's label,
' value, page-total and grand-total arrays, and the column-span helpers compare each count with
' the largest of the four. The child-control methods scan every panel on the page for ones whose
' first query points at a given parent. They build nested GEN tag markup for those panels and
' store matching tab container and tab panel objects back on the current panel. A missed-field
' counter is kept per object and changed only through its reset and add helpers.
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer
Imports BaseClasses.Utils
Imports System.Reflection

Namespace Designer.MigrationCodeGenerator

<Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class MigrationLayoutTransformCodeGen

    Private _panel As PanelControl
    Private _pageDef As PageDefinition
    Private _schemaMgr As SchemaManager
    ''' <summary>
    ''' Shared across all objects of this class and overwritten by every constructor call, so
    ''' Instance always returns the last object built, not necessarily the one a caller created.
    ''' </summary>
    Private Shared _instance As MigrationLayoutTransformCodeGen

    Friend Property panel() As PanelControl
        Get
            Return _panel
        End Get
        Set(ByVal value As PanelControl)
            _panel = value
        End Set
    End Property

    Friend Property pageDef() As PageDefinition
        Get
            Return _pageDef
        End Get
        Set(ByVal value As PageDefinition)
            _pageDef = value
        End Set
    End Property

    Friend Property SchemaMgr() As SchemaManager
        Get
            Return _schemaMgr
        End Get
        Set(ByVal value As SchemaManager)
            _schemaMgr = value
        End Set
    End Property

    Public Shared ReadOnly Property Instance() As MigrationLayoutTransformCodeGen
        Get
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Running total of fields that could not be carried over, starting at 0 for each new object.
    ''' </summary>
    Private _missedFieldCount As Integer = 0

    Public Property MissedFieldCount() As Integer
        Get
            Return _missedFieldCount
        End Get
        Set(ByVal value As Integer)
            _missedFieldCount = value
        End Set
    End Property
    ''' <summary>
    ''' Only the references are stored; nothing is validated, so panel and pageDef may be Nothing
    ''' and the helpers below guard against that themselves. Setting _instance here makes this
    ''' object the one Instance returns from now on.
    ''' </summary>
    Friend Sub New(ByRef panel As PanelControl, ByRef pageDef As PageDefinition, ByVal SchemaManager As SchemaManager)
        Me.panel = panel
        Me.pageDef = pageDef
        SchemaMgr = SchemaManager
        _instance = Me

    End Sub

    ''' <summary>
    ''' Returns 0 rather than failing when either the panel or its FieldLabels array is missing, so
    ''' the column-span arithmetic can treat an absent array as empty.
    ''' </summary>
    Public Function GetFieldLabelCount() As Integer

        If Not (IsNothing(panel)) AndAlso Not (IsNothing(panel.FieldLabels)) Then
            Return panel.FieldLabels.Length
        Else
            Return 0

        End If
    End Function

    Public Function GetFieldValueCount() As Integer

        If Not (IsNothing(panel)) AndAlso Not (IsNothing(panel.FieldValues)) Then
            Return panel.FieldValues.Length
        Else
            Return 0

        End If
    End Function

    Public Function GetPageTotalCount() As Integer

        If Not (IsNothing(panel)) AndAlso Not (IsNothing(panel.PageTotals)) Then
            Return panel.PageTotals.Length
        Else
            Return 0

        End If
    End Function

    Public Function GetGrandTotalCount() As Integer

        If Not (IsNothing(panel)) AndAlso Not (IsNothing(panel.GrandTotals)) Then
            Return panel.GrandTotals.Length
        Else
            Return 0

        End If
    End Function

    ''' <summary>
    ''' Puts the counter back to zero, typically before a new pass starts counting.
    ''' </summary>
    Public Function ResetMissedFieldCount() As Integer
        MissedFieldCount = 0
    End Function

    Public Function GetMissedFieldCount() As Integer
        Return MissedFieldCount
    End Function

    ''' <summary>
    ''' Adds to the running total rather than replacing it, so calling it with 2 and then with 3
    ''' leaves MissedFieldCount at 5.
    ''' </summary>
    Public Function SetMissedFieldCount(ByVal fieldCount As Integer) As Integer
        MissedFieldCount = MissedFieldCount + fieldCount
    End Function

    Public Function IsPanelButton(ByVal ActionType As String) As Boolean
        Return GalvaVik.DesignerUI.PageDefinitionPopulator.IsPanelButton(ActionType)
    End Function

    ''' <summary>
    ''' Counts the page's panels whose InsideControl equals the current panel's name. The AltRow
    ''' check depends only on the current panel and not on the child, so either every nested panel
    ''' is counted or the result is 0.
    ''' </summary>
    Public Function GetNumberOfAltRowChildPanel() As Integer
        Dim childPanel As PanelControl
        Dim panelTmp As PanelControl
        panelTmp = panel
        Dim num As Integer = 0
        ' Iterates pageDef.Panels without a null check, so pageDef must be set before this is
        ' called.
        For Each childPanel In Me.pageDef.Panels
            If Not (panelTmp Is Nothing) AndAlso childPanel.InsideControl = panelTmp.Name AndAlso PanelTemplateManager.GetChildDefaultLocation(panelTmp) = GalvaVik.Designer.PanelsLocationType.AltRow Then
                num += 1
            End If
        Next
        Return num
    End Function

    Public Function IsRecordPanel(ByVal panelType As String) As Boolean
        Return PanelTemplateManager.IsRecordPanel(panelType)
    End Function


    ''' <summary>
    ''' Given panel name, returns true when the panel type is a Record higher order panel else false
    ''' </summary>
    ''' <param name="panelName">panel name for the panel type to be checked</param>
    ''' <returns>Boolean value (True/False)</returns>
    Public Function IsPanelRecordType(ByVal panelName As String) As Boolean

        ' Without a page definition no panel can be found, so the answer is simply False.
        If Me.pageDef Is Nothing Then
            Return False
        End If

        ' The loop variable shadows the panel property inside this loop. The first panel whose
        ' name matches case-insensitively decides the result, and later panels with the same name
        ' are ignored.
        For Each panel As PanelControl In Me.pageDef.Panels
            If panel.Name.Equals(panelName, StringComparison.InvariantCultureIgnoreCase) Then
                Return IsRecordPanel(panel.PanelType)

            End If

        Next

        Return False
    End Function

    ''' <summary>
    ''' Builds markup for every panel whose first query's right-hand prefix names parentControlName,
    ''' each wrapped in its own GEN:TABPANEL, and all of them wrapped in one GEN:TABCONTAINER. As a
    ''' side effect it replaces the current panel's TabContainersList and TabPanelsList. Returns an
    ''' empty string when pageDef is missing or nothing matches, and leaves both lists untouched in
    ''' that case.
    ''' </summary>
    Public Function GetChildControlNameForAltRow(ByVal parentControlName As String) As String
        If Me.pageDef Is Nothing Then
            Return ""
        End If

        Dim childPanelCtrlName As String = ""
        Dim tabPanelArray As New ArrayList
        Dim containsTablePanel As Boolean = False


        For Each panel As PanelControl In Me.pageDef.Panels
            ' Panels without queries cannot reference a parent, so they are skipped before
            ' Querys(0) is read.
            If IsNothing(panel.Querys) OrElse panel.Querys.Length = 0 Then
                Continue For
            End If

            ' Only the first query is examined; a panel that names the parent in a later query is
            ' not treated as a child.
            Dim foreignControlName As String = panel.Querys(0).RightQueryContent.Prefix
            If foreignControlName.Equals(parentControlName, StringComparison.InvariantCultureIgnoreCase) Then
                Dim tbPanel As New TabPanel
                If IsRecordPanel(panel.PanelType) Then
                    ' A record panel with TabPanelName T1 and Name P1 adds <GEN:TABPANEL
                    ' NAME="T1"><GEN:RECORD NAME="P1"/></GEN:TABPANEL>; other panel types get
                    ' GEN:TABLE instead of GEN:RECORD.
                    childPanelCtrlName = childPanelCtrlName + "<GEN:TABPANEL NAME=" + """" + panel.TabPanelName + """" + "><GEN:RECORD NAME=" + """" + panel.Name + """" + "/></GEN:TABPANEL>"

                    tbPanel.Name = panel.TabPanelName
                    ' Me.panel, the current panel, is distinct from the loop variable here. It
                    ' must be set whenever a child matches, because its TabContainerName links
                    ' each tab panel to the single container built below.
                    tbPanel.ParentContainerName = Me.panel.TabContainerName
                    tbPanel.UIHeaderText = panel.TableName
                    tbPanel.InsideControl = parentControlName
                    tbPanel.InsideItemTemplate = True
                    containsTablePanel = True
                    tabPanelArray.Add(tbPanel)

                Else
                    childPanelCtrlName = childPanelCtrlName + "<GEN:TABPANEL NAME=" + """" + panel.TabPanelName + """" + "><GEN:TABLE NAME=" + """" + panel.Name + """" + "/></GEN:TABPANEL>"

                    tbPanel.Name = panel.TabPanelName
                    tbPanel.ParentContainerName = Me.panel.TabContainerName
                    tbPanel.UIHeaderText = panel.TableName
                    tbPanel.InsideControl = parentControlName
                    tbPanel.InsideItemTemplate = True
                    containsTablePanel = True
                    tabPanelArray.Add(tbPanel)

                End If

            End If
        Next

        If containsTablePanel = True Then
            If Not childPanelCtrlName.Trim = "" Then
                ' With children T1 and T2 and container C, the result is the container tag named C
                ' enclosing both tab panel fragments in page order.
                childPanelCtrlName = "<GEN:TABCONTAINER NAME=" + """" + Me.panel.TabContainerName + """" + ">" + childPanelCtrlName + "</GEN:TABCONTAINER>"
                Dim tabContainerArray As New ArrayList
                Dim tabContainer As New TabContainer
                tabContainer.Name = Me.panel.TabContainerName
                tabContainer.InsideControl = parentControlName
                tabContainer.InsideItemTemplate = True
                tabContainerArray.Add(tabContainer)
                ' Assigns a new one-element array, discarding any containers stored by an earlier
                ' call on this panel.
                Me.panel.TabContainersList = tabContainerArray.ToArray(GetType(TabContainer))
            End If
            If tabPanelArray.Count > 0 Then
                Me.panel.TabPanelsList = tabPanelArray.ToArray(GetType(TabPanel))
            End If
        End If


        Return childPanelCtrlName

    End Function

    ''' <summary>
    ''' Follows the same matching, markup and side effects as GetChildControlNameForAltRow, so both
    ''' return identical strings for the same page and parent.
    ''' </summary>
    Public Function GetChildControlNameForSameRow(ByVal parentControlName As String) As String
        If Me.pageDef Is Nothing Then
            Return ""
        End If

        Dim childPanelCtrlName As String = ""
        Dim tabPanelArray As New ArrayList
        Dim containsTablePanel As Boolean = False

        For Each panel As PanelControl In Me.pageDef.Panels
            If IsNothing(panel.Querys) OrElse panel.Querys.Length = 0 Then
                Continue For
            End If

            Dim foreignControlName As String = panel.Querys(0).RightQueryContent.Prefix
            If foreignControlName.Equals(parentControlName, StringComparison.InvariantCultureIgnoreCase) Then
                Dim tbPanel As New TabPanel
                If IsRecordPanel(panel.PanelType) Then
                    childPanelCtrlName = childPanelCtrlName + "<GEN:TABPANEL NAME=" + """" + panel.TabPanelName + """" + "><GEN:RECORD NAME=" + """" + panel.Name + """" + "/></GEN:TABPANEL>"
                    tbPanel.Name = panel.TabPanelName
                    tbPanel.ParentContainerName = Me.panel.TabContainerName
                    tbPanel.UIHeaderText = panel.TableName
                    tbPanel.InsideControl = parentControlName
                    tbPanel.InsideItemTemplate = True
                    containsTablePanel = True
                    tabPanelArray.Add(tbPanel)
                Else
                    childPanelCtrlName = childPanelCtrlName + "<GEN:TABPANEL NAME=" + """" + panel.TabPanelName + """" + "><GEN:TABLE NAME=" + """" + panel.Name + """" + "/></GEN:TABPANEL>"
                    tbPanel.Name = panel.TabPanelName
                    tbPanel.ParentContainerName = Me.panel.TabContainerName
                    tbPanel.UIHeaderText = panel.TableName
                    tbPanel.InsideControl = parentControlName
                    tbPanel.InsideItemTemplate = True
                    containsTablePanel = True
                    tabPanelArray.Add(tbPanel)
                End If

            End If
        Next

        If containsTablePanel = True Then
            If Not childPanelCtrlName.Trim = "" Then
                childPanelCtrlName = "<GEN:TABCONTAINER NAME=" + """" + Me.panel.TabContainerName + """" + ">" + childPanelCtrlName + "</GEN:TABCONTAINER>"
                Dim tabContainerArray As New ArrayList
                Dim tabContainer As New TabContainer
                tabContainer.Name = Me.panel.TabContainerName
                tabContainer.InsideControl = parentControlName
                tabContainer.InsideItemTemplate = True
                tabContainerArray.Add(tabContainer)
                Me.panel.TabContainersList = tabContainerArray.ToArray(GetType(TabContainer))

            End If
            If tabPanelArray.Count > 0 Then
                Me.panel.TabPanelsList = tabPanelArray.ToArray(GetType(TabPanel))
            End If
        End If


        Return childPanelCtrlName
    End Function

    ''' <summary>
    ''' Counts only filters whose Format is AboveTable, and only when the caller asks for that
    ''' format by name; any other format string, or a panel with no filters, gives 0.
    ''' </summary>
    Public Function GetFilterCount(ByVal filterformat As String) As Integer
        Dim cnt As Integer = 0
        ' The comparison with the enum's ToString is case-sensitive, so the caller must pass the
        ' exact enum member name.
        If filterformat = FilterFormatType.AboveTable.ToString AndAlso Not (IsNothing(panel)) AndAlso Not (IsNothing(panel.Filters)) AndAlso panel.Filters.Length <> 0 Then
            For Each filter As FilterControl In Me.panel.Filters
                If filter.Format = FilterFormatType.AboveTable Then
                    cnt = cnt + 1
                End If
            Next
            Return cnt
        Else
            Return cnt
        End If

    End Function


    Public Function IsRightAligned(ByVal tableName As String, ByVal fieldName As String) As Boolean
        ' Panels of type Edit Multiple Records never report right alignment; this exact-case type
        ' check runs before any schema lookup.
        If Not (Me.panel Is Nothing) AndAlso Me.panel.PanelType.Equals("Edit Multiple Records") Then
            Return False
        End If

        ' An empty field name cannot be looked up, so it counts as not right-aligned.
        If fieldName = "" Then
            Return False
        End If

        ' The table definition comes from the schema manager's currently linked tables, and the
        ' justification is lower-cased before comparison, so Right or RIGHT also qualify. Any
        ' failure in the lookup surfaces as a new exception naming the field.
        Try
            Dim tableDef As XmlTableDefinition = Me.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            If StringUtils.InvariantLCase(AppWizardUtils.GetJustification(tableDef, fieldName, Me.SchemaMgr).ToString()).Equals("right") Then
                Return True
            End If
        Catch ex As Exception
            Throw New Exception("Failed to get the Justification for in " & fieldName)
        End Try

        Return False


    End Function

    ''' <summary>
    ''' Returns how many extra columns the last label cell must span so the label row is as wide as
    ''' the widest of the four rows. For example, with 3 labels, 5 values, 2 page totals and 0 grand
    ''' totals the widest is 5, giving a span of 2.
    ''' </summary>
    Public Function GetColSpanForLastLabel() As Integer
        Dim colSpan As Integer
        If Not (panel Is Nothing) Then
            Dim labelCnt As Integer = GetFieldLabelCount()
            Dim largerInt As Integer = GetLargerInteger()
            colSpan = largerInt - labelCnt
            ' The row being measured can be the widest itself, which gives 0, so a zero span is
            ' returned instead of a negative one.
            If colSpan <= 0 Then
                Return 0
            Else
                Return colSpan
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Same rule for the value row: in the 3/5/2/0 example the values are the widest row, so the
    ''' span is 0.
    ''' </summary>
    Public Function GetColSpanForLastValue() As Integer
        Dim colSpan As Integer
        If Not (panel Is Nothing) Then
            Dim valueCnt As Integer = GetFieldValueCount()
            Dim largerInt As Integer = GetLargerInteger()
            colSpan = largerInt - valueCnt
            If colSpan <= 0 Then
                Return 0
            Else
                Return colSpan
            End If

        End If
        Return 0
    End Function

    ''' <summary>
    ''' Same rule for page totals: in the 3/5/2/0 example this gives 5 minus 2, a span of 3.
    ''' </summary>
    Public Function GetColSpanForLastPageTtl() As Integer
        Dim colSpan As Integer
        If Not (panel Is Nothing) Then
            Dim pageTtlCnt As Integer = GetPageTotalCount()
            Dim largerInt As Integer = GetLargerInteger()
            colSpan = largerInt - pageTtlCnt
            If colSpan <= 0 Then
                Return 0
            Else
                Return colSpan
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Same rule for grand totals: in the 3/5/2/0 example this gives 5 minus 0, a span of 5.
    ''' </summary>
    Public Function GetColSpanForLastGrandTtl() As Integer
        Dim colSpan As Integer
        If Not (panel Is Nothing) Then
            Dim grandTtlCnt As Integer = GetGrandTotalCount()
            Dim largerInt As Integer = GetLargerInteger()
            colSpan = largerInt - grandTtlCnt
            If colSpan <= 0 Then
                Return 0
            Else
                Return colSpan
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Returns the largest of the four counts. Each count is already 0 when its array or the panel
    ''' is missing, so the result is 0 when nothing is present.
    ''' </summary>
    Private Function GetLargerInteger() As Integer
        Dim labelCnt, valueCnt, pageTtlCnt, grandTtlCnt, largeInt As Integer
        valueCnt = GetFieldValueCount()
        labelCnt = GetFieldLabelCount()

        pageTtlCnt = GetPageTotalCount()
        grandTtlCnt = GetGrandTotalCount()
        largeInt = Math.Max(valueCnt, labelCnt)
        largeInt = Math.Max(largeInt, pageTtlCnt)
        largeInt = Math.Max(largeInt, grandTtlCnt)
        Return largeInt
    End Function

    ''' <summary>
    ''' Delegates to the page definition populator, as IsPanelButton does, so templates can ask both
    ''' questions through this object.
    ''' </summary>
    Public Function IsRowButton(ByVal ActionType As String) As Boolean
        Return GalvaVik.DesignerUI.PageDefinitionPopulator.IsRowButton(ActionType)
    End Function
End Class

End Namespace
