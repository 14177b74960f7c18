' Answers layout questions and builds small markup fragments for a page or panel generator:
' whether the output is mobile or modern, what kind a panel is, how many controls it has, column
' spans, trailing cells, and the markup for child panels. A constructor records the page
' definition and schema manager, creates the processed-panel table and publishes itself through
' the shared Instance. SetCurrentPanel then picks the panel that most helpers read through
' CurrentPanel, so it has to run before them. Name lookups go through GetCurrentPanel, which tries
' the current panel, then the processed table, then the page's panel array.
' GetCellNumberOfFieldValue and GetRowStartAndEndIndices simulate the modern repeater grid cell by
' cell, pushing wide fields to the next row when they would overflow, and the row, span and
' trailing-cell methods build on that simulation.
Imports GalvaVik.Designer
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.IO

<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class LayoutTransformCodeGen
    ''' <summary>
    ''' The page whose panels every name lookup searches. IsPanelRecordType and GetChildListWithTabs
    ''' return False or an empty string when it is Nothing; the other lookups use it directly.
    ''' </summary>
    Private m_pageDef As PageDefinition
    ''' <summary>
    ''' Schema access, used only by IsRightAligned to resolve the linked table definition and a
    ''' field's justification.
    ''' </summary>
    Private m_SchemaMgr As SchemaManagement.SchemaManager

    Friend Property pageDef() As PageDefinition
        Get
            Return m_pageDef
        End Get
        Set(ByVal value As PageDefinition)
            m_pageDef = value
        End Set
    End Property

    Friend Property SchemaMgr() As SchemaManagement.SchemaManager
        Get
            Return m_SchemaMgr
        End Get
        Set(ByVal value As SchemaManagement.SchemaManager)
            m_SchemaMgr = value
        End Set
    End Property

    ''' <summary>
    ''' Shared by all instances and overwritten by each constructor, so it always refers to the
    ''' generator built most recently. IsMobile reads the page through it when no panel is current.
    ''' </summary>
    Private Shared _instance As LayoutTransformCodeGen

    Public Shared ReadOnly Property Instance() As LayoutTransformCodeGen
        Get
            ' Nothing until a constructor has run.
            Return _instance
        End Get
    End Property

    ''' <summary>
    ''' Keys are panel names in invariant upper case, so lookups ignore case. Both constructors
    ''' create this table.
    ''' </summary>
    Public Property ProcessedPanelList() As Hashtable

    ''' <summary>
    ''' Set by the panel constructor or by SetCurrentPanel. Most counting and cell-layout methods
    ''' use it without a Nothing check, so one of those must run first.
    ''' </summary>
    Public Property CurrentPanel() As PanelControl

    ''' <summary>
    ''' Page-level construction leaves no panel current, so IsMobile falls back to the page's device
    ''' size until SetCurrentPanel picks a panel.
    ''' </summary>
    Friend Sub New(ByVal pageDef As PageDefinition, ByVal SchemaManager As SchemaManagement.SchemaManager)
        Me.pageDef = pageDef
        Me.SchemaMgr = SchemaManager
        ProcessedPanelList = New Hashtable()

        '_instance is to make this now singleton during page generation.
        ' Does not affect panel level generation.
        _instance = Me
    End Sub

    ''' <summary>
    ''' Like the page constructor, this one creates ProcessedPanelList; it also makes the given panel current.
    ''' </summary>
    Friend Sub New(ByRef panel As PanelControl, ByRef pageDef As PageDefinition, ByVal SchemaManager As SchemaManagement.SchemaManager)
        Me.pageDef = pageDef
        Me.SchemaMgr = SchemaManager
        ProcessedPanelList = New Hashtable()
        ' The panel becomes current without being added to ProcessedPanelList, so SetCurrentPanel
        ' can still select it once by name later.
        CurrentPanel = panel
        '_instance is to make this now singleton during page generation.
        ' Does not affect panel level generation.
        _instance = Me
    End Sub


    ''' <summary>
    ''' A panel counts as driven when it has at least one query or names a many-to-many parent;
    ''' GetDriverControlName returns the name that driver resolves to. The name must match a panel
    ''' on the page.
    ''' </summary>
    Public Function HasDriver(ByVal panelName As String) As Boolean
        Dim panel As PanelControl = Me.pageDef.GetPanel(panelName)
        If Not IsNothing(panel.Querys) AndAlso panel.Querys.Length > 0 Then
            Return True
        End If
        If Not panel.ManyToManyParent = "" Then
            Return True
        End If
        Return False
    End Function


    Public Function IsSharePoint2010() As Boolean
        ' Both SharePoint checks read the current application settings rather than the page, so
        ' every panel of the run gets the same answer.
        Dim SharePointType As SharedUtils.SharePointType = AppInfoSettings.Current.GetSPType()
        If SharePointType = SharedUtils.SharePointType.SP2010 Then
            Return True
        End If
        Return False
    End Function
    Public Function IsSharePoint() As Boolean
        Dim appType As SharedUtils.ApplicationProjectType = AppInfoSettings.Current.GetAppType
        If appType = SharedUtils.ApplicationProjectType.WebApplicationForSharePoint Then
            Return True
        End If
        Return False
    End Function

    Public Function IsGallery() As Boolean
        ' Exact, case-sensitive comparison with the panel type text. The GetColSpanFor methods
        ' test the same literal to return 0 for galleries.
        If CurrentPanel.PanelType = "Show Gallery" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    '''  Returns true if we are generating a mobile page or panel.
    ''' </summary>
    Public Function IsMobile() As Boolean
        ' With no current panel the page is judged through the shared Instance rather than Me, so
        ' the answer comes from whichever generator was constructed last.
        If IsNothing(CurrentPanel) Then
            Return Not IsNothing(LayoutTransformCodeGen.Instance) _
                    AndAlso Not IsNothing(LayoutTransformCodeGen.Instance.pageDef) _
                    AndAlso IsMobilePage(LayoutTransformCodeGen.Instance.pageDef)
        Else
            Return IsMobilePanel(CurrentPanel)
        End If
    End Function

    Public Function IsNotMobile() As Boolean
        Return Not IsMobile()
    End Function

    ''' <summary>
    '''  Returns true if the current page or panel is genenerating modern CSS or HTML.
    ''' </summary>
    Public Function IsModernFamily() As Boolean
        ' The modern-family and modern-grid answers come from shared settings, not from the
        ' current panel.
        Return SharedUtils.IsModernFamily()
    End Function

    ''' <summary>
    '''  Returns true if the current page or panel is genenerating classic CSS or HTML.
    ''' </summary>
    Public Function IsClassicFamily() As Boolean
        Return Not IsModernFamily()
    End Function

    ''' <summary>
    ''' Returns true if the current panel is generating the modern grid. 
    ''' Returns false for the classic grid.
    ''' </summary>
    ''' <remarks>
    ''' Modern grid is the one that stacks the labels on top of the values in a table cell.
    ''' The classic grid is the one that puts all matched labels and values in one row. The classic grid has separate columns for labels and values.
    ''' </remarks>
    Public Function IsModernGrid() As Boolean
        Return SharedUtils.IsModernGrid()
    End Function

    Public Function DoFieldLabelsGoInRepeater() As Boolean
        ' The answer depends only on the current panel's style name, and most of the grid, sort
        ' and span methods below branch on it.
        Return SharedUtils.DoFieldLabelsGoInRepeater(CurrentPanel.StyleName.ToString)
    End Function

    ''' <summary>
    ''' Tests if the given pageDef is for a mobile layout.
    ''' Deprecated. Do not use.
    ''' </summary>
    Friend Shared Function IsMobilePage(ByVal pageDef As PageDefinition) As Boolean
        ' The device size comparison ignores case, so "small" and "SMALL" both match. A page or
        ' Self that is Nothing yields False.
        Return pageDef IsNot Nothing AndAlso
            pageDef.Self IsNot Nothing AndAlso
            BaseClasses.Utils.StringUtils.InvariantUCase(pageDef.Self.DeviceSize) = BaseClasses.Utils.StringUtils.InvariantUCase("Small")
    End Function

    Friend Shared Function IsMobilePanel(ByVal panelCtrl As PanelControl) As Boolean
        ' Panels are tested through the typed device-size enum, whereas pages compare the
        ' DeviceSize text.
        Return panelCtrl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small
    End Function

    Public Function IsManyToManyPanel(ByVal panelType As String) As Boolean
        ' An empty or Nothing type falls back to the current panel's type, so callers can ask
        ' about the current panel without passing it.
        If String.IsNullOrEmpty(panelType) Then
            Return PanelTemplateManager.IsManyToManyPanel(CurrentPanel.PanelType)
        Else
            Return PanelTemplateManager.IsManyToManyPanel(panelType)
        End If
    End Function


    Public Function IsRecordPanel(ByVal panelType As String) As Boolean
        Return PanelTemplateManager.IsRecordPanel(panelType)
    End Function
    Public Function IsTablePanel(ByVal panelType As String) As Boolean
        Return PanelTemplateManager.IsTablePanel(panelType)
    End Function
    Public Function IsBlankPanel(ByVal panelType As String) As Boolean
        Return PanelTemplateManager.IsBlankPanel(panelType)
    End Function


    Private _parentPanelName As String = ""
    Public Function SetParentPanel(ByVal parentPanelName As String) As Boolean
        ' Stores the many-to-many parent's name when the named panel has one, otherwise the name
        ' itself. GetChildListWithTabs reads this value for many-to-many children, so it must be
        ' set for the right parent before that call.
        Dim selectedPanel As PanelControl = pageDef.GetPanel(parentPanelName)

        If Not selectedPanel.ManyToManyParent = "" Then
            _parentPanelName = selectedPanel.ManyToManyParent
        Else
            _parentPanelName = parentPanelName
        End If
    End Function

    Public Function GetParentPanel() As String
        Return _parentPanelName
    End Function

    Public Function IsPanelTheParent() As Boolean
        ' Case-sensitive comparison with the current panel's name, unlike the case-insensitive
        ' panel lookups.
        Return (_parentPanelName = CurrentPanel.Name)
    End Function

    ''' <summary>
    ''' Shared switch with a default of False. While it stays off, HasNonScrollingTitle answers
    ''' False for every panel.
    ''' </summary>
    Public Shared Property EnableNonScrollingTitle() As Boolean = False

    ''' <summary>
    ''' It's a temporary solution for enable non_scrolling title for Modern grid.
    ''' </summary>
    Public Function HasNonScrollingTitle(ByVal panelName As String) As Boolean
        If Not EnableNonScrollingTitle Then
            Return False
        End If

        ' When enabled, only the panel last recorded by SetParentPanel (or its many-to-many
        ' parent) gets the title. The comparison is case-sensitive.
        Return panelName = GetParentPanel()
    End Function
    Public Function HasChildPanelIn(ByVal parentControlName As String, ByVal panelsLocation As String) As Boolean
        ' True when some panel on the page is driven by the named control and the parent's default
        ' child location equals the requested one. A blank name or an unknown parent gives False.
        If parentControlName Is Nothing OrElse parentControlName.Trim.Equals("") Then
            Return False
        End If
        Dim parentPanel As PanelControl = pageDef.GetPanel(parentControlName)
        If parentPanel Is Nothing Then
            Return False
        End If

        For Each panel As PanelControl In pageDef.Panels
            ' Enum.Parse is case-sensitive here and throws on text that is not a
            ' PanelsLocationType member, so "AltRow" parses but "altrow" does not.
            ' GetChildListWithTabs maps lower-case text by hand instead.
            Dim location As PanelsLocationType = CType([Enum].Parse(GetType(PanelsLocationType), panelsLocation), PanelsLocationType)
            PanelTemplateManager.CheckChildDefaultLocation(location, parentPanel)
            ' The location test depends only on the parent, so once it matches, the first driven
            ' panel found decides. The driver name comparison is case-sensitive.
            If panel.HasDriver AndAlso panel.GetDriverControlName(pageDef) = parentControlName AndAlso PanelTemplateManager.GetChildDefaultLocation(parentPanel) = location Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function GetDriverControlName(ByVal controlName As String) As String

        Dim panel As PanelControl = pageDef.GetPanel(controlName)

        ' The first query's right-hand prefix names the driver and later queries are ignored. The
        ' many-to-many parent is the fallback, and a panel with neither yields an empty string.
        If Not IsNothing(panel.Querys) AndAlso panel.Querys.Length > 0 Then
            Return panel.Querys(0).RightQueryContent.Prefix
        End If

        If Not panel.ManyToManyParent = "" Then
            Return panel.ManyToManyParent
        End If
        Return ""
    End Function

    Public Function GetEnterKeyBinder() As String
        Dim EnterKeyBinder As String = "$"
        Dim EnterKeyBinderNoColon As String = "$"

        ' Framework versions 2.0 through 4.5 all yield "$"; any other framework value yields ":".
        Select Case AppInfoSettings.Current.GetFrameworkFromString()
            Case DesignerSettings.WhichFrameworkVersion.v2_0
                Return EnterKeyBinderNoColon
            Case DesignerSettings.WhichFrameworkVersion.v3_5
                Return EnterKeyBinder
            Case DesignerSettings.WhichFrameworkVersion.v4_0
                Return EnterKeyBinder
            Case DesignerSettings.WhichFrameworkVersion.v4_5
                Return EnterKeyBinder
            Case Else
                Return ":"
        End Select
    End Function



    Public Function GetTabContainerName(ByVal controlName As String) As String
        Dim panel As PanelControl = pageDef.GetPanel(controlName)

        ' An unknown panel gives an empty string rather than an exception.
        If Not IsNothing(panel) Then
            Return panel.TabContainerName
        End If
        Return ""
    End Function

    Public Function GetCurrentAppName() As String
        Return AppInfoSettings.Current.GetOptionString("Name")
    End Function

    Public Function SetCurrentPanel(ByVal panelName As String) As Boolean
        Try
            ' A panel can be made current through this method only once per generator. A second
            ' call with the same name, in any letter case, returns False and leaves CurrentPanel
            ' unchanged.
            If ProcessedPanelList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)) Then
                Return False
            End If
            Dim numPanels As Integer = pageDef.Panels.Length
            Dim iPanelIndex As Integer = 0
            While (iPanelIndex < numPanels)
                Dim panelCurr As PanelControl = CType(pageDef.Panels.GetValue(iPanelIndex), PanelControl)
                ' The first panel whose name matches, ignoring case, is recorded under its
                ' upper-case name and becomes current. Later panels with the same name are never
                ' reached.
                If BaseClasses.Utils.StringUtils.InvariantUCase(panelName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(panelCurr.Name)) Then
                    ProcessedPanelList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCurr.Name), panelCurr)
                    CurrentPanel = panelCurr
                    Return True
                End If
                iPanelIndex = iPanelIndex + 1
            End While
        Catch ex As Exception
            ' Any exception, for example from a pageDef or Panels that is Nothing, becomes False,
            ' the same result as an unknown name.
            Return False
        End Try
        Return False
    End Function

    Public Function Contains(ByVal toBeVerified As String, ByVal against As String) As Boolean
        ' A Nothing string contains nothing. Otherwise the search is String.Contains, which is
        ' ordinal and case-sensitive.
        If toBeVerified Is Nothing Then
            Return False
        End If
        Return toBeVerified.Contains(against)
    End Function

    ' This function can be used as the conditional for the algorithm that drives the generation of the AboveTableFilter,
    ' namely _AboveTableFilter.aspx which is specified as the filterLayoutFile in the appxml.design file.
    ' This conditional will only be satisfied if the CurrentPanel has at least one Filter Control set to FilterFormatType.AboveTable.
    Public Function HasAboveTableFilter() As Boolean
        ' Filters.Length serves as the Boolean, so any non-zero length passes. In the modern
        ' family the first filter already satisfies the loop, so any filter at all counts; the
        ' classic family needs at least one AboveTable filter.
        If CurrentPanel.HasFilter AndAlso Not CurrentPanel.Filters Is Nothing AndAlso CurrentPanel.Filters.Length Then
            For Each ctrl As FilterControl In CurrentPanel.Filters
                If SharedUtils.IsModernFamily OrElse ctrl.Format = FilterFormatType.AboveTable Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Public Function GetFieldLabelCount(ByVal panelName As String) As Integer
        ' Counts are resolved through GetCurrentPanel, so a panel that is not current still works.
        ' An unknown panel or an absent array counts as 0, and the value, page-total and
        ' grand-total counts follow the same pattern.
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            If Not panel.FieldLabels Is Nothing Then
                Return panel.FieldLabels.Length
            End If
        End If
        Return 0
    End Function

    Public Function GetFieldValueCount(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            If Not panel.FieldValues Is Nothing Then
                Return panel.FieldValues.Length
            End If
        End If
        Return 0
    End Function

    Public Function GetPageTotalCount(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            If Not panel.PageTotals Is Nothing Then
                Return panel.PageTotals.Length
            End If
        End If
        Return 0
    End Function

    Public Function GetGrandTotalCount(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            If Not panel.GrandTotals Is Nothing Then
                Return panel.GrandTotals.Length
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Running total of missed fields. SetMissedFieldCount adds rather than assigns: calls with 2
    ''' and then 3 leave 5, and only ResetMissedFieldCount returns it to 0.
    ''' </summary>
    Public Property MissedFieldCount() As Integer = 0
    Public Function ResetMissedFieldCount() As Integer
        MissedFieldCount = 0
    End Function

    Public Function GetMissedFieldCount() As Integer
        Return MissedFieldCount
    End Function

    Public Function SetMissedFieldCount(ByVal fieldCount As Integer) As Integer
        MissedFieldCount = MissedFieldCount + fieldCount
    End Function

    Public Function IsPanelButton(ByVal ActionType As String) As Boolean
        Return GalvaVik.DesignerUI.PageDefinitionPopulator.IsPanelButton(ActionType)
    End Function

    Public Function GetNumberOfAltRowChildPanel(ByVal panelName As String) As Integer
        Dim numChildPanels As Integer = 0
        Dim parentPanel As GalvaVik.Designer.PanelControl = GetCurrentPanel(panelName)
        ' Counts panels whose InsideControl names the parent exactly (case-sensitive), but only
        ' when the parent's default child location is AltRow. For any other location the count is
        ' 0 whatever the children.
        For Each currPanel As PanelControl In pageDef.Panels
            If Not IsNothing(parentPanel) AndAlso currPanel.InsideControl = parentPanel.Name _
                AndAlso Not currPanel.InsideControl = "" AndAlso
                PanelTemplateManager.GetChildDefaultLocation(parentPanel) = PanelsLocationType.AltRow Then
                numChildPanels = numChildPanels + 1
            End If
        Next
        Return numChildPanels
    End Function

    Public Function IsMasterPage() As Boolean
        Try
            ' Reads the designer's tree selection, so the answer depends on the UI state rather
            ' than on pageDef.
            Dim CurrentNode As GalvaVik.DesignerUI.DesignerTreeNode = CType(GalvaVik.DesignerUI.Main.MainForm.Instance.objTreeView.SelectedNode, GalvaVik.DesignerUI.DesignerTreeNode)

            If CurrentNode.NodeType = GalvaVik.DesignerUI.DesignerTreeNode.TreeNodeType.Master Then
                Return True
            End If
        Catch ex As Exception
            ' Any failure reading the selection counts as a master page, for example when no node
            ' is selected or the node is of another type.
            Return True
        End Try
        Return False
    End Function

    Public Function IsPanelRecordType(ByVal panelName As String) As Boolean
        If pageDef Is Nothing Then
            Return False
        End If

        ' Case-insensitive search by name. An unknown name or a Nothing page gives False.
        For Each panel As PanelControl In pageDef.Panels
            If panel.Name.Equals(panelName, StringComparison.InvariantCultureIgnoreCase) Then
                Return IsRecordPanel(panel.PanelType)
            End If
        Next

        Return False
    End Function

    Public Function GetChildListWithTabs(ByVal parentControlName As String, ByVal location As String) As String
        Dim loc As PanelsLocationType = PanelsLocationType.None
        ' The location text is matched ignoring case. Any other text, including an empty string,
        ' leaves None, which then matches only a parent whose default child location is None.
        Select Case location.ToLower
            Case "samerow"
                loc = PanelsLocationType.SameRow
            Case "below"
                loc = PanelsLocationType.Below
            Case "altrow"
                loc = PanelsLocationType.AltRow
            Case "onside"
                loc = PanelsLocationType.OnSide
        End Select

        If pageDef Is Nothing Then
            Return ""
        End If
        Dim html As String = ""
        Dim panelList As ArrayList = New ArrayList
        Dim isTabbed As Boolean = False
        ' The parent is looked up once and changed at the end: its TabContainersList and
        ' TabPanelsList are replaced when tabbed children are found.
        Dim parentPanel As GalvaVik.Designer.PanelControl = GetCurrentPanel(parentControlName)
        Dim childLayout As String = ""
        Dim firstPane As Boolean = True
        ' for all sub-panels driven by this panel
        For Each subPanel As PanelControl In pageDef.Panels ' iterate over all panels checking for sub-panels,
            ' The child layout comes from the first panel in page order with a small or large
            ' device size. Small forces an accordion and large reads the ChildPanelLayout option;
            ' other sizes leave it empty so a later panel decides.
            If childLayout = "" Then
                If subPanel.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
                    childLayout = "Accordion"
                ElseIf subPanel.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large Then
                    childLayout = AppInfoSettings.Current.GetOptionString("ChildPanelLayout")
                End If
            End If
            ' A panel is a child of the requested parent when its first query's prefix matches the
            ' parent name, ignoring case. For many-to-many panels the name stored by
            ' SetParentPanel is compared instead.
            If (Not IsNothing(subPanel.Querys) AndAlso subPanel.Querys.Length > 0) _
                OrElse (Not subPanel.ManyToManyParent = "") Then
                Dim innerParentPanel As String = ""
                Dim innerParentPanelSuffix As String = ""

                If Not IsNothing(subPanel.Querys) AndAlso subPanel.Querys.Length > 0 Then
                    innerParentPanel = subPanel.Querys(0).RightQueryContent.Prefix
                    innerParentPanelSuffix = subPanel.Querys(0).RightQueryContent.Suffix
                ElseIf Not subPanel.ManyToManyParent = "" Then
                    innerParentPanel = GetParentPanel()
                    innerParentPanelSuffix = ""
                End If
                If innerParentPanel.Equals(parentControlName, StringComparison.InvariantCultureIgnoreCase) Then
                    Dim subtab As New TabPanel
                    ' Record children are emitted only when the parent's default child location
                    ' equals the requested one. Table children, in the branches below, are emitted
                    ' without that test.
                    If IsRecordPanel(subPanel.PanelType) Then
                        If PanelTemplateManager.GetChildDefaultLocation(parentPanel) = loc Then
                            'if parent panel is in a tab container and child panel is in a tabpannel
                            If (parentPanel.TabContainerName <> "" AndAlso subPanel.TabPanelName <> "") Then
                                If BaseClasses.Utils.StringUtils.InvariantLCase(childLayout) = "accordion" Then
                                    Dim paddingOrNot As String = "<br />"
                                    ' Only the first accordion pane leaves out the leading line
                                    ' break, so each later pane starts its header with "<br />".
                                    If firstPane Then
                                        firstPane = False
                                        paddingOrNot = ""
                                    End If
                                    html &= vbCrLf & "          <asp:accordionpane id=""" & subPanel.TabPanelName & """ runat=""server"">" & vbCrLf _
                                & "              <header>" & paddingOrNot & "<a href="""">" & CommonUtils.ConvertDBNameToUIName(subPanel.TableName, True) & "</a></header>" & vbCrLf _
                                & "              <content><GEN:TABLE NAME=""" & subPanel.Name & """/></content>" & vbCrLf _
                                & "          </asp:accordionpane>"
                                    ' For small devices the anchor placeholders are rewritten into
                                    ' the mobile header table. The Replace runs over all the
                                    ' markup built so far, not only the new pane.
                                    If subPanel.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
                                        html = html.Replace("<a href="""">", "<table border=""0"" cellpadding=""0"" cellspacing=""0"" style=""width: 100%;""><tr><td class=""mobileAccordionHeader""><span class=""mobileAccordionHeaderTitle"">&nbsp;&nbsp;")
                                        html = html.Replace("</a>", "</span></td></tr></table>")
                                    End If
                                Else
                                    ' Outside the accordion layout each tabbed record child
                                    ' becomes a GEN:TABPANEL that holds a GEN:RECORD tag; tabbed
                                    ' table children use GEN:TABLE instead.
                                    html &= " <GEN:TABPANEL NAME=""" & subPanel.TabPanelName & """>" & vbCrLf _
                                        & "  <GEN:RECORD NAME=""" & subPanel.Name & """/>" & vbCrLf _
                                        & " </GEN:TABPANEL>" & vbCrLf
                                End If
                                ' Each tabbed child also produces a TabPanel description tied to
                                ' the parent's tab container. These are collected for the parent's
                                ' TabPanelsList.
                                subtab.Name = subPanel.TabPanelName
                                subtab.ParentContainerName = parentPanel.TabContainerName
                                subtab.UIHeaderText = subPanel.TableName
                                subtab.InsideControl = parentControlName
                                subtab.InsideItemTemplate = True
                                isTabbed = True
                                panelList.Add(subtab)
                            Else
                                ' A record child with no tab setup is emitted as a bare GEN:RECORD
                                ' tag.
                                html &= "<GEN:RECORD NAME=""" & subPanel.Name & """/>" & vbCrLf
                            End If
                        End If
                    ElseIf Not subPanel.TabContainerName = "" AndAlso
                        Not subPanel.TabPanelName = "" Then
                        If BaseClasses.Utils.StringUtils.InvariantLCase(childLayout) = "accordion" Then
                            Dim paddingOrNot As String = "<br />"
                            If firstPane Then
                                firstPane = False
                                paddingOrNot = ""
                            End If
                            html &= vbCrLf & "          <asp:accordionpane id=""" & subPanel.TabPanelName & """ runat=""server"">" & vbCrLf _
                                & "              <header>" & paddingOrNot & "<a href="""">" & CommonUtils.ConvertDBNameToUIName(subPanel.TableName, True) & "</a></header>" & vbCrLf _
                                & "              <content><GEN:TABLE NAME=""" & subPanel.Name & """/></content>" & vbCrLf _
                                & "          </asp:accordionpane>"
                            If subPanel.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
                                html = html.Replace("<a href="""">", "<table border=""0"" cellpadding=""0"" cellspacing=""0"" style=""width: 100%;""><tr><td class=""mobileAccordionHeader""><span class=""mobileAccordionHeaderTitle"">&nbsp;&nbsp;")
                                html = html.Replace("</a>", "</span></td></tr></table>")
                            End If
                        Else
                            html &= " <GEN:TABPANEL NAME=""" & subPanel.TabPanelName & """>" & vbCrLf _
                            & "  <GEN:TABLE NAME=""" & subPanel.Name & """/>" & vbCrLf _
                             & " </GEN:TABPANEL>" & vbCrLf
                        End If

                        subtab.Name = subPanel.TabPanelName
                        subtab.ParentContainerName = parentPanel.TabContainerName
                        subtab.UIHeaderText = subPanel.TableName
                        subtab.InsideControl = parentControlName
                        subtab.InsideItemTemplate = True
                        isTabbed = True
                        panelList.Add(subtab)
                    Else
                        ' A table child without a tab container and tab panel is emitted as a bare
                        ' GEN:TABLE tag.
                        html &= "<GEN:TABLE NAME=""" & subPanel.Name & """/>" & vbCrLf
                    End If
                End If
            End If
        Next
        ' Wrapping happens only when at least one child was tabbed. The whole markup, including
        ' any untabbed tags, then goes inside one accordion or GEN:TABCONTAINER named after the
        ' parent's container.
        If isTabbed Then
            If Not html.Trim = "" AndAlso Not parentPanel.TabContainerName = "" Then
                If BaseClasses.Utils.StringUtils.InvariantLCase(childLayout) = "accordion" Then
                    html = "<asp:accordion id=""" & parentPanel.TabContainerName & """ runat=""server"" requireopenedpane=""false"" suppressheaderpostbacks=""true"" selectedindex=""-1"">" & vbCrLf & "      <panes>" & html & vbCrLf & "      </panes>" & vbCrLf & "</asp:accordion>"
                Else
                    html = "<GEN:TABCONTAINER NAME=""" & parentPanel.TabContainerName & """>" & vbCrLf & html & "</GEN:TABCONTAINER>"
                End If
                Dim containerList As ArrayList = New ArrayList
                Dim container As New TabContainer
                container.Name = parentPanel.TabContainerName
                container.InsideControl = parentControlName
                container.InsideItemTemplate = True
                containerList.Add(container)
                ' The parent's container list is replaced by this single container, not added to.
                parentPanel.TabContainersList = CType(containerList.ToArray(GetType(TabContainer)), TabContainer())
            End If
            If panelList.Count > 0 Then
                ' Set whenever tabbed children were found, even when the wrapping above was
                ' skipped because the parent has no tab container name.
                parentPanel.TabPanelsList = CType(panelList.ToArray(GetType(TabPanel)), TabPanel())
            End If
        End If
        Return html
    End Function

    Public Function GetFilterCount(ByVal filterformat As String, ByVal panelName As String) As Integer
        Dim count As Integer = 0
        Dim parentPanel As GalvaVik.Designer.PanelControl = GetCurrentPanel(panelName)
        ' Counts only when the format is the AboveTable enum name, compared case-sensitively; any
        ' other format gives 0. In the modern family every filter counts, as in
        ' HasAboveTableFilter.
        If filterformat = FilterFormatType.AboveTable.ToString AndAlso Not parentPanel Is Nothing Then
            If Not parentPanel.Filters Is Nothing AndAlso parentPanel.Filters.Length Then
                For Each filter As FilterControl In parentPanel.Filters
                    If SharedUtils.IsModernFamily OrElse filter.Format = FilterFormatType.AboveTable Then
                        count = count + 1
                    End If
                Next
            End If
        End If
        Return count
    End Function

    Public Function IsRightAligned(ByVal tableName As String, ByVal fieldName As String, ByVal panelName As String) As Boolean
        Dim panel As PanelControl = GetCurrentPanel(panelName)

        ' Edit Multiple Records panels are never right-aligned, whatever the field's
        ' justification. An empty field name also gives False, before any schema lookup.
        If Not panel Is Nothing AndAlso panel.PanelType.Equals("Edit Multiple Records") Then
            Return False
        End If

        If fieldName = "" Then
            Return False
        End If
        Try
            Dim xtd As SchemaManagement.XmlTableDefinition = SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
            ' The justification is compared with "right" through its string form, ignoring case.
            If BaseClasses.Utils.StringUtils.InvariantLCase(AppWizardUtils.GetJustification(xtd, fieldName, SchemaMgr).ToString).Equals("right") Then
                Return True
            End If
        Catch ex As Exception
            ' Any failure resolving the table or its justification is rethrown as a plain
            ' Exception that carries the field name. The original exception is not attached.
            Throw New Exception("Failed to get the Justification for in " & fieldName)
        End Try
        Return False
    End Function

    ''' <summary>
    '''  Returns the number of empty table cells that must be output with a colspan in order
    '''  to fill the remaining slots in the last row of the label table.
    ''' </summary>
    Public Function GetColSpanForLastLabel(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            If panel.PanelType = "Show Gallery" Then
                Return 0
            End If
            Dim numOfLastLabels As Integer = GetFieldLabelCount(panelName)
            Dim greaterNumber As Integer = GetLargerInteger(panelName)
            ' The shortfall is the largest of the four control groups minus the label count. For
            ' example, 3 labels with 5 values and no totals give a span of 2; galleries, and
            ' panels with at least as many labels as the maximum, get 0.
            Dim colSpanForLastLabel As Integer = greaterNumber - numOfLastLabels
            If colSpanForLastLabel <= 0 Then
                Return 0
            Else
                Return colSpanForLastLabel
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    '''  Returns the number of empty table cells that must be output with a colspan in order 
    '''  to fill the remaining slots in the last row of the value table.
    ''' </summary>
    Public Function GetColSpanForLastValue(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            If panel.PanelType = "Show Gallery" Then
                Return 0
            End If
            Dim numOfLastValues As Integer = GetFieldValueCount(panelName)
            Dim greaterNumber As Integer = GetLargerInteger(panelName)
            ' Same subtraction for values: with 8 slots from GetLargerInteger and 5 values, the
            ' span is 3.
            Dim colSpanForLastValue As Integer = greaterNumber - numOfLastValues
            If colSpanForLastValue <= 0 Then
                Return 0
            Else
                Return colSpanForLastValue
            End If
        End If
        Return 0
    End Function

    Public Function GetEmptyCellCount(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            ' Equal to NumberOfColumns × (ColumnSpan + 1); for example, 3 columns with a span of 2
            ' give 9 cells.
            Return panel.ColumnSpan * panel.NumberOfColumns + panel.NumberOfColumns
        End If
        Return 0
    End Function

    Public Function GetCellWidth(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            ' The percentage is a Double converted with VB rounding, so 3 columns give 33 and 6
            ' columns give 17. A zero column count raises OverflowException in the conversion.
            Return CType(100 / panel.NumberOfColumns, Integer)
        End If
        Return 0
    End Function

    ''' <summary>
    '''  Returns the number of empty table cells that must be output with a colspan in order
    '''  to fill the remaining slots in the last row of the page total table.
    ''' </summary>
    Public Function GetColSpanForLastPageTtl(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            If panel.PanelType = "Show Gallery" Then
                Return 0
            End If
            Dim numOfLastPageTtls As Integer = GetPageTotalCount(panelName)
            Dim greaterNumber As Integer = GetLargerInteger(panelName)
            ' Page totals use the same subtraction, so 2 page totals against 4 values leave a span
            ' of 2.
            Dim colSpanForLastPageTtl As Integer = greaterNumber - numOfLastPageTtls
            If colSpanForLastPageTtl <= 0 Then
                Return 0
            Else
                Return colSpanForLastPageTtl
            End If
        End If
        Return 0

    End Function

    ''' <summary>
    '''  Returns the number of empty table cells that must be output with a colspan in order
    '''  to fill the remaining slots in the last row of the grand total table.
    ''' </summary>
    Public Function GetColSpanForLastGrandTtl(ByVal panelName As String) As Integer
        Dim panel As PanelControl = GetCurrentPanel(panelName)
        If Not panel Is Nothing Then
            If panel.PanelType = "Show Gallery" Then
                Return 0
            End If
            Dim numOfLastGrandTtls As Integer = GetGrandTotalCount(panelName)
            Dim greaterNumber As Integer = GetLargerInteger(panelName)
            ' Grand totals are padded the same way as page totals.
            Dim colSpanForLastGrandTtl As Integer = greaterNumber - numOfLastGrandTtls
            If colSpanForLastGrandTtl <= 0 Then
                Return 0
            Else
                Return colSpanForLastGrandTtl
            End If
        End If
        Return 0
    End Function

    ''' <summary>
    ''' gets the number of fields to be displayed in each row.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetFieldsPerRow() As Integer
        Dim cellsPerRow As Double = GetCellsPerRow()
        ' Classic layouts use the cell count as the field count directly.
        If IsClassicFamily() Then
            Return CType(cellsPerRow, Integer)
        End If
        ' Modern layouts give 2 cells to a left photo column and then need one label cell and one
        ' value cell per field: 8 cells give 4 fields, or 3 with photos. The Double is converted
        ' with banker's rounding, so 5 cells give 2.5 and then 2, while 7 cells give 3.5 and then
        ' 4.
        If GetNumberOfPhotoFieldValuesOnLeft() > 0 Then
            cellsPerRow = cellsPerRow - 2
        End If

        cellsPerRow = cellsPerRow / 2
        Dim fieldsPerRow As Integer = CType(cellsPerRow, Integer)

        Return fieldsPerRow
    End Function

    ''' <summary>
    ''' gerts the number of fields a double width field takes.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetWidthOfDoubleWidth() As Integer
        Dim fieldsPerRow As Integer = GetFieldsPerRow()
        ' A double-width field covers up to 3 field slots but never more than a row holds: 4 per
        ' row gives 3, and 2 per row gives 2.
        Return Math.Min(fieldsPerRow, 3)
    End Function

    Public Function GetCellsPerRow() As Integer
        Dim currentPanelControl As PanelControl = CurrentPanel
        ' In the repeater layout each column of fields needs a label cell and a value cell, so the
        ' layout's column count is doubled. Automatic and any unlisted layout use 8.
        If DoFieldLabelsGoInRepeater() Then
            Select Case CurrentPanel.TableFieldsLayout
                Case TableFieldsLayoutType.Automatic
                    Return 8
                Case TableFieldsLayoutType.TwoColumns
                    Return 4
                Case TableFieldsLayoutType.ThreeColumns
                    Return 6
                Case TableFieldsLayoutType.FourColumns
                    Return 8
                Case TableFieldsLayoutType.FiveColumns
                    Return 10
                Case TableFieldsLayoutType.SixColumns
                    Return 12
                Case TableFieldsLayoutType.SevenColumns
                    Return 14
                Case TableFieldsLayoutType.EightColumns
                    Return 16

            End Select
            Return 8
        Else
            ' Outside the repeater the row has one cell per field value, with a minimum of 1 so
            ' that later divisions never use zero.
            Dim cellsPerRow As Integer = GetFieldValueCount(currentPanelControl.Name)
            If cellsPerRow <= 0 Then
                cellsPerRow = 1
            End If
            Return cellsPerRow
        End If
    End Function
    ''' <summary>
    ''' gets the max of fieldVals, fieldLabels, pageTotals and grand totals.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetLargerInteger(ByVal panelName As String) As Integer
        Dim fieldsPerRow As Integer = GetFieldsPerRow()
        Dim numOfFieldVals As Integer = GetFieldValueCount(panelName)
        Dim numOfFieldLabels As Integer = GetFieldLabelCount(panelName)
        ' For modern repeater tables that are neither mobile nor galleries, the real label and
        ' value counts are replaced by a full row of two cells per field (4 fields per row gives
        ' 8). The colspans therefore pad to a full row.
        If DoFieldLabelsGoInRepeater() AndAlso Not IsMobile() AndAlso Not IsGallery() Then
            numOfFieldVals = fieldsPerRow * 2
            numOfFieldLabels = fieldsPerRow * 2
        End If
        Dim numOfPageTtls As Integer = GetPageTotalCount(panelName)
        Dim numOfGrandTtls As Integer = GetGrandTotalCount(panelName)
        Dim greaterNumber As Integer = Math.Max(numOfFieldVals, numOfFieldLabels)
        greaterNumber = Math.Max(greaterNumber, numOfPageTtls)
        greaterNumber = Math.Max(greaterNumber, numOfGrandTtls)
        Return greaterNumber
    End Function

    Public Function IsRowButton(ByVal ActionType As String) As Boolean
        Return GalvaVik.DesignerUI.PageDefinitionPopulator.IsRowButton(ActionType)
    End Function

    Public Function GetCurrentPanel(ByVal panelName As String) As PanelControl
        ' Lookup order is the current panel, then panels already made current through
        ' SetCurrentPanel, then a scan of the page. Every comparison ignores case, and the result
        ' is Nothing when no panel matches.
        If Not (CurrentPanel Is Nothing) AndAlso CurrentPanel.Name.Equals(panelName, StringComparison.InvariantCultureIgnoreCase) Then
            Return CurrentPanel
        End If

        If ProcessedPanelList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)) Then
            Dim panelCurr As PanelControl = CType(ProcessedPanelList.Item(BaseClasses.Utils.StringUtils.InvariantUCase(panelName)), PanelControl)
            Return panelCurr
        End If

        Dim numPanels As Integer = pageDef.Panels.Length
        Dim iPanelIndex As Integer = 0
        While (iPanelIndex < numPanels)
            Dim panelCurr As PanelControl = CType(pageDef.Panels.GetValue(iPanelIndex), PanelControl)
            If BaseClasses.Utils.StringUtils.InvariantUCase(panelName).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(panelCurr.Name)) Then
                Return panelCurr
            End If
            iPanelIndex = iPanelIndex + 1
        End While
        Return Nothing
    End Function

    Public Function GetNewLine() As String
        Return vbCrLf
    End Function

    Public Function GetContentPlaceHolderID() As String
        ' Each of the three placeholder IDs is read from NewPageOptions/MasterPages with an empty
        ' default, and becomes an empty string when the option call yields Nothing.
        If Not IsNothing(AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "")) Then
            Return AppInfoSettings.Current.GetOptionString("ContentPlaceHolderID", "NewPageOptions/MasterPages", "")
        End If
        Return ""
    End Function

    Public Function GetContentPlaceHolderID_PlaceHolderPageTitle() As String
        If Not IsNothing(AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "")) Then
            Return AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderPageTitle", "NewPageOptions/MasterPages", "")
        End If
        Return ""
    End Function

    Public Function GetContentPlaceHolderID_PlaceHolderMain() As String
        If Not IsNothing(AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "")) Then
            Return AppInfoSettings.Current.GetOptionString("ContentPlaceHolderId_PlaceHolderMain", "NewPageOptions/MasterPages", "")
        End If
        Return ""
    End Function

    Public Function GetCellFieldLabelForField(ByVal fieldValName As String) As String
        ' In the repeater layout a label that is both a hyperlink and OrderSort is skipped, and
        ' the search goes on to later labels for the same field.
        Dim labelsInRepeater As Boolean = Me.DoFieldLabelsGoInRepeater
        Dim generatedText As String = ""
        Dim panel As PanelControl = CurrentPanel
        If Not panel.FieldValues Is Nothing Then
            Dim fieldValCtrl As FieldValueControl
            For Each fieldValCtrl In panel.FieldValues
                ' Value names are matched case-sensitively. Each matching value contributes at
                ' most one label tag: the first label with the same table and field names that is
                ' not skipped.
                If fieldValCtrl.Name = fieldValName AndAlso Not panel.FieldLabels Is Nothing Then
                    Dim fieldLabelCtrl As FieldLabelControl
                    For Each fieldLabelCtrl In panel.FieldLabels
                        If fieldLabelCtrl.TableName = fieldValCtrl.TableName _
                            AndAlso fieldLabelCtrl.FieldName = fieldValCtrl.FieldName Then
                            If labelsInRepeater Then
                                If fieldLabelCtrl.Hyperlink Then
                                    If fieldLabelCtrl.OrderSort Then
                                        Continue For
                                    End If
                                End If
                            End If
                            generatedText &= "<GEN:FIELDLABEL NAME=""" & fieldLabelCtrl.Name & """/> " & vbCrLf
                            Exit For
                        End If
                    Next
                End If
            Next
        End If

        Return generatedText
    End Function

    ''' <summary>
    ''' Returns the image field (if any) and the field value, generated as GEN tags.
    ''' Jan 4 2013.
    ''' </summary>
    ''' <param name="fieldValName">Field Value's Name to be looked up. </param>
    Public Function GetCellValueForField(ByVal fieldValName As String) As String

        Dim generatedText As String = ""
        Dim panel As PanelControl = CurrentPanel
        If Not panel.FieldValues Is Nothing Then
            Dim fieldValCtrl As FieldValueControl
            For Each fieldValCtrl In panel.FieldValues
                If fieldValCtrl.Name = fieldValName Then
                    ' An attached image field is emitted before the value itself, followed by a
                    ' line break.
                    If fieldValCtrl.HasImage AndAlso Not fieldValCtrl.ImageField = "" Then
                        generatedText &= "<GEN:FIELDVALUE NAME=""" & fieldValCtrl.ImageField & """/> " & vbCrLf & "<br/> " & vbCrLf
                    End If
                    generatedText &= "<GEN:FIELDVALUE NAME=""" & fieldValCtrl.Name & """/> "
                    ' The quick-add image button follows only drop-down values that have a named
                    ' button.
                    If fieldValCtrl.HasQuickAddButton AndAlso fieldValCtrl.FieldValueStyle = "DropDownList" AndAlso
                        Not fieldValCtrl.QuickAddButton Is Nothing AndAlso
                        Not fieldValCtrl.QuickAddButton.Name = "" Then
                        generatedText &= vbCrLf & "<GEN:IMAGEBUTTON NAME=""" & fieldValCtrl.QuickAddButton.Name & """/> "
                    End If
                    ' If the panal is showing a gallery, we need to get the caption text
                    If panel.StyleName = StyleNameEnum.ShowGallerywithOverlaidText AndAlso
                        Not IsNothing(fieldValCtrl.CustomProperties) AndAlso
                        fieldValCtrl.CustomProperties.Length > 0 Then
                        ' For galleries with overlaid text and custom properties, all the text
                        ' built so far, including any image or button tag, is replaced by a single
                        ' literal tag.
                        generatedText = "<GEN:LITERAL NAME=""" & fieldValCtrl.Name & """/> "
                    End If
                    Exit For
                End If
            Next
        End If
        Return generatedText
    End Function

    ''' <summary>
    '''  This function will return the number of empty cells that we need to add after the given field value 
    '''  to get to the end of the row.
    ''' 
    '''  This is only used for modern pages since for classic pages we always fill in the rest of the row
    '''  with empty cells.
    '''  
    ''' </summary>
    ''' <param name="fieldValName">
    '''  The fieldValName is used to decide how many trailing cells we need to add.
    '''  If a non-blank fieldValName is given, only then these calculations are done
    '''  assuming that that field value is the last one in the row.
    '''  
    '''  If a blank fieldValName is given, then no such test is made.  The calculation is
    '''  done assuming that the givne field value is the last one in the panel.
    '''  Number of trailing cells are just the number of cells remaining to get to
    '''  the end of the row the given field value is in.
    '''  
    '''  If a non-blank fieldValName is given and it matches a subpanel, then
    '''  the loop does a little more work to find out whether the subpanel is
    '''  the last nested panel in a given row.
    ''' </param>
    ''' <returns>
    '''  The number of empty cells to end the row.
    ''' </returns>
    ''' <remarks>
    ''' The algorithm needs to factor in double width fields and subpanels.
    ''' </remarks>
    Public Function GetModernTrailingCellsNeeded(ByVal fieldValName As String) As Integer
        ' Do we need to search and verify that the field value being
        ' searched fits in this row?
        Dim cellNumber As Integer = GetCellNumberOfFieldValue(fieldValName)

        ' -1 means no following field has been found yet. Below it is replaced either by the next
        ' field's start cell or by the next row boundary.
        Dim nextRowCellNumber As Integer = -1
        Dim panel As PanelControl = CurrentPanel
        Dim foundTheFieldValName As Boolean = False
        'navigate past the end of the list of field values to see if there are any
        'stragglers that are wide
        If Not panel.FieldValues Is Nothing Then
            For Each fieldValCtrl As FieldValueControl In panel.FieldValues
                ' An Image field, and every field after it, lies outside the cell grid, matching
                ' GetCellNumberOfFieldValue.
                If fieldValCtrl.FieldValueStyle = "Image" Then
                    Exit For
                End If

                ' The field after the match sets the boundary. Its start cell shows where the
                ' matched field's row content ends, including any gap left when a wide field was
                ' pushed down.
                If foundTheFieldValName Then
                    foundTheFieldValName = False
                    nextRowCellNumber = GetCellNumberOfFieldValue(fieldValCtrl.Name)
                    Exit For
                End If

                If Not fieldValName = "" Then
                    If fieldValCtrl.Name = fieldValName _
                    OrElse fieldValCtrl.NestedPanelName = fieldValName Then
                        foundTheFieldValName = True
                        ' A wide match occupies GetWidthOfDoubleWidth cells, so cellNumber moves
                        ' to its last cell.
                        If fieldValCtrl.IsWideField Then
                            cellNumber = cellNumber + (GetWidthOfDoubleWidth() - 1)
                        End If
                    End If
                End If
            Next
        End If


        ' When the match was the last grid field, or no name was given, the boundary is the start
        ' of the next row. With no name, cellNumber is the last occupied cell of the whole grid.
        If foundTheFieldValName OrElse fieldValName = "" Then
            Dim fieldsPerRow As Integer = GetFieldsPerRow()
            Dim currentRow As Integer = Math.Floor(cellNumber / fieldsPerRow)
            nextRowCellNumber = (currentRow + 1) * fieldsPerRow
        End If

        ' With 4 fields per row and width 3, fields A, B and a wide C put C at cells 4 to 6 and
        ' leave 2 and 3 empty. For B (cell 1) the boundary is 4, giving 2 slots and so 4 cells;
        ' for C the boundary is 8, giving 1 slot and 2 cells.
        Dim cellsNeeded As Integer = nextRowCellNumber - cellNumber - 1
        If cellsNeeded < 0 Then
            cellsNeeded = 0
        End If

        cellsNeeded = cellsNeeded * 2  ' <== 2 cells for each field, one for the label, the other for the value.
        Return cellsNeeded
    End Function

    Public Function GetModernTrailingPairsNeeded(ByVal fieldValName As String) As Integer
        ' The cell count is always even, so halving gives the number of empty label-value pairs.
        Return GetModernTrailingCellsNeeded(fieldValName) / 2
    End Function
    ''' <summary>
    ''' gets the number of trailing cells needed in the last row of the repeater.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetModernTrailingCellsNeededForRow() As Integer

        Dim currPanel As PanelControl = CurrentPanel
        'trailing cells are cells needed to match up with the number of cells in each row of
        'the repeater not to exceed the number of cells in each row. Trailing cells are not calculated for
        'none label values. 
        If IsNothing(currPanel.FieldValues) OrElse currPanel.FieldValues.Count = 0 Then
            Return GetCellsPerRow()
        Else
            Return 0
        End If
    End Function

    Public Function GetCellNumberOfFieldValue(ByVal fieldValName As String) As Integer
        ' Works in two modes. Outside the repeater it returns the position of the first value
        ' whose name or nested panel name matches, or the total count when none does. In the
        ' repeater it returns the matched field's start cell, or -1 when unmatched; for an empty
        ' name it returns the last occupied cell (-1 with no fields).
        Dim fieldsPerRow As Integer = GetFieldsPerRow()
        Dim currPanel As PanelControl = CurrentPanel
        Dim currentIndex As Integer = 0
        Dim cellNumber As Integer = -1
        Dim currRow As Integer = 0
        Dim nextRow As Integer = 0
        Dim labelsInRepeater As Boolean = Me.DoFieldLabelsGoInRepeater
        If Not currPanel.FieldValues Is Nothing Then
            If Not labelsInRepeater Then
                For Each fieldValCtrl As FieldValueControl In currPanel.FieldValues
                    If Not fieldValName = "" Then
                        If fieldValCtrl.Name = fieldValName _
                        OrElse fieldValCtrl.NestedPanelName = fieldValName Then
                            Exit For
                        End If
                    End If
                    currentIndex += 1
                Next
                Return currentIndex
            Else
                For Each fieldValCtrl As FieldValueControl In currPanel.FieldValues
                    ' The first Image field ends the grid, so photos and any fields after them get
                    ' no cell.
                    If fieldValCtrl.FieldValueStyle = "Image" Then
                        Exit For
                    End If
                    ' Each field starts in the cell after the previous field's last cell.
                    currentIndex = cellNumber + 1
                    currRow = Math.Floor(currentIndex / fieldsPerRow)
                    cellNumber = currentIndex
                    If fieldValCtrl.IsWideField Then
                        cellNumber = cellNumber + (GetWidthOfDoubleWidth() - 1)
                    End If
                    nextRow = Math.Floor(cellNumber / fieldsPerRow)
                    ' A wide field that would cross into the next row moves to that row's first
                    ' cell, and the rest of the current row stays empty. At 4 per row and width 3,
                    ' a wide field starting at cell 2 would end at 4, so it starts at 4 and ends
                    ' at 6.
                    If nextRow > currRow Then
                        currentIndex = nextRow * fieldsPerRow
                        cellNumber = currentIndex
                        If fieldValCtrl.IsWideField Then
                            cellNumber = cellNumber + (GetWidthOfDoubleWidth() - 1)
                        End If
                    End If


                    If Not fieldValName = "" Then

                        If fieldValCtrl.Name = fieldValName _
                            OrElse fieldValCtrl.NestedPanelName = fieldValName Then
                            Return currentIndex
                        End If
                    End If
                Next
            End If


        End If

        If fieldValName = "" Then
            Return cellNumber
        Else
            Return -1
        End If
    End Function
    ''' <summary>
    ''' Reports the range of cells in a repeater row, using the same placement as
    ''' GetCellNumberOfFieldValue. Start and end are cell numbers, not list positions, and a row
    ''' past the last field gives 0 and -1.
    ''' </summary>
    Private Sub GetRowStartAndEndIndices(ByVal goalRow As Integer, ByRef startIndex As Integer, ByRef endIndex As Integer)
        Dim fieldsPerRow As Integer = GetFieldsPerRow()
        Dim currPanel As PanelControl = CurrentPanel
        Dim currentIndex As Integer = 0
        Dim cellNumber As Integer = -1
        Dim currRow As Integer = 0
        Dim nextRow As Integer = 0

        Dim labelsInRepeater As Boolean = Me.DoFieldLabelsGoInRepeater
        startIndex = 0
        endIndex = -1

        ' Outside the repeater all values form one row, so any goalRow gets 0 to count − 1.
        If Not labelsInRepeater AndAlso Not currPanel.FieldValues Is Nothing Then
            startIndex = 0
            endIndex = currPanel.FieldValues.Count - 1
            Exit Sub
        End If
        If Not currPanel.FieldValues Is Nothing Then
            For Each fieldValCtrl As FieldValueControl In currPanel.FieldValues
                If fieldValCtrl.FieldValueStyle = "Image" Then
                    Exit For
                End If
                currentIndex = cellNumber + 1
                currRow = Math.Floor(currentIndex / fieldsPerRow)
                cellNumber = currentIndex
                If fieldValCtrl.IsWideField Then
                    cellNumber = cellNumber + (GetWidthOfDoubleWidth() - 1)
                End If
                nextRow = Math.Floor(cellNumber / fieldsPerRow)
                If nextRow > currRow Then
                    currentIndex = nextRow * fieldsPerRow
                    cellNumber = currentIndex
                    If fieldValCtrl.IsWideField Then
                        cellNumber = cellNumber + (GetWidthOfDoubleWidth() - 1)
                    End If
                End If

                ' nextRow is the row of the field's last cell, which equals its start row after a
                ' push-down. The first field in the goal row sets the start, and each such field
                ' extends the end to its last cell.
                If nextRow = goalRow Then
                    If endIndex = -1 Then
                        startIndex = currentIndex
                    End If
                    endIndex = cellNumber
                ElseIf nextRow > goalRow Then
                    ' The first field beyond the goal row ends it just before that field's start,
                    ' so empty cells left by a pushed wide field belong to the goal row. For
                    ' example, A, B and a wide C at 4 per row give row 0 cells 0 to 3 and row 1
                    ' cells 4 to 6.
                    endIndex = currentIndex - 1
                    Return
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' checks if both strings are the same or equal. Ignores case.
    ''' </summary>
    ''' <param name="str1"></param>
    ''' <param name="str2"></param>
    ''' <returns></returns>
    Public Function SameStrings(ByVal str1 As String, ByVal str2 As String) As Boolean
        ' Both strings are upper-cased with the invariant culture before comparing, so "Name" and
        ' "NAME" count as the same.
        If BaseClasses.Utils.StringUtils.InvariantUCase(str1).Equals(BaseClasses.Utils.StringUtils.InvariantUCase(str2)) Then
            Return True
        End If
        Return False
    End Function

    Public Function GetModernColumnSpan(ByVal fieldValName As String) As Integer
        Dim labelsInRepeater As Boolean = DoFieldLabelsGoInRepeater()
        Dim currPanel As PanelControl = Me.CurrentPanel
        ' Only the repeater layout uses wider spans. A wide non-image field spans twice its width
        ' less one (width 3 gives 5 columns); every other case, including an unknown name, spans
        ' 1.
        If DoFieldLabelsGoInRepeater() Then
            If Not currPanel.FieldValues Is Nothing Then
                For Each fieldValCtrl As FieldValueControl In currPanel.FieldValues
                    If fieldValCtrl.Name = fieldValName Then
                        If labelsInRepeater AndAlso fieldValCtrl.FieldValueStyle = "Image" Then
                            Exit For
                        End If
                        If Not fieldValCtrl.IsWideField Then
                            Exit For
                        End If
                        Return GetWidthOfDoubleWidth() * 2 - 1
                    End If
                Next
            End If
        End If
        Return 1
    End Function

    Public Function GetTotalCellCount() As Integer
        ' An empty name yields the last occupied cell in the repeater layout and the value count
        ' otherwise.
        Return GetCellNumberOfFieldValue("")
    End Function

    Public Function GetRepeaterRowSpan() As Integer

        Dim fieldsPerRow As Integer = GetFieldsPerRow()

        If IsClassicFamily() OrElse Not DoFieldLabelsGoInRepeater() Then
            Return 1
        End If

        ' Adding one turns the last cell index into a cell count: a last cell of 6 at 4 per row
        ' gives 7 cells and 2 rows, and an empty grid gives 0 rows.
        Dim totalCellCount As Integer = GetTotalCellCount() + 1
        Dim totalRows As Integer = Math.Ceiling(totalCellCount / fieldsPerRow)
        Return totalRows
    End Function

    Public Function GetNumberOfRowsInRepeater() As Integer
        If IsClassicFamily OrElse Not DoFieldLabelsGoInRepeater() Then
            Return 1
        End If
        Dim totalRows As Integer = GetRepeaterRowSpan()
        ' Raises the empty-grid result of 0 to one row.
        If totalRows <= 0 Then
            totalRows = 1
        End If
        Return totalRows
    End Function

    ''' <summary>
    ''' gets the cell number without taking into consideration whether a field is a double width or not. This is only used by the
    ''' GetCellNumberOfFieldValue method.
    ''' </summary>
    ''' <param name="fieldValName"></param>
    ''' <returns></returns>
    Private Function GetCellNumberWithoutDoubleWidthAdjustment(ByVal fieldValName As String) As Integer
        Dim currPanel As PanelControl = CurrentPanel
        Dim currentIndex As Integer = 0
        If Not currPanel.FieldValues Is Nothing Then
            ' Plain list position of the first value whose name or nested panel name matches, or
            ' -1 otherwise. Because Or is used, both comparisons are always evaluated.
            For Each fieldValCtrl As FieldValueControl In currPanel.FieldValues
                If Not fieldValName = "" Then
                    If fieldValCtrl.Name = fieldValName _
                        Or fieldValCtrl.NestedPanelName = fieldValName Then
                        Return currentIndex
                    End If
                End If
                currentIndex = currentIndex + 1
            Next
        End If

        Return -1
    End Function

    Public Function GetFirstFieldValueIndex(ByVal row As Integer) As Integer
        Dim lastIndex As Integer
        Dim firstIndex As Integer = -1
        lastIndex = -1
        ' Start cell of the row, 0 when the row has no fields.
        GetRowStartAndEndIndices(row, firstIndex, lastIndex)
        Return firstIndex
    End Function

    Public Function GetLastFieldValueIndex(ByVal row As Integer) As Integer
        Dim lastIndex As Integer
        Dim firstIndex As Integer = -1
        lastIndex = -1
        ' End cell of the row, -1 when a repeater row has no fields.
        GetRowStartAndEndIndices(row, firstIndex, lastIndex)
        Return lastIndex
    End Function

    ''' <summary>
    ''' Floor is used here: with 4 fields per row, cells 0 to 3 give 0, cells 4 to 7 give 1 and cells 8
    ''' to 11 give 2.
    ''' </summary>
    Public Function GetRowNumber(ByVal fieldValName As String) As Integer
        Dim cellPerRow As Integer = GetFieldsPerRow()
        Dim cellNumber As Integer = GetCellNumberOfFieldValue(fieldValName)
        ' An unknown name gives cell -1, which floors to row -1.
        Dim rowNumber As Integer = Math.Floor(cellNumber / cellPerRow)
        Return rowNumber
    End Function

    Public Function DoesCellIncludeThisPageTotal(ByVal Name As String, ByVal InitialValue As String) As Boolean
        Dim cellsPerRow As Integer = GetFieldsPerRow()
        Dim panel As PanelControl = CurrentPanel
        ' InitialValue must parse as an integer, because Integer.Parse throws otherwise.
        Dim initial As Integer = Integer.Parse(InitialValue)
        For Each pageTtl As PageTotalControl In panel.PageTotals
            If pageTtl.Name = Name Then
                For Each fieldValCtrl As FieldValueControl In panel.FieldValues
                    If fieldValCtrl.TableName = pageTtl.TableName AndAlso
                        fieldValCtrl.FieldName = pageTtl.FieldName Then
                        Dim cellNumber As Integer = GetCellNumberOfFieldValue(fieldValCtrl.Name)
                        ' The total belongs to the cell when its matching value is in the same
                        ' grid column: both positions are reduced modulo fields per row. A value
                        ' at cell 6 with 4 per row matches an initial value of 2 or 6.
                        Return ((cellNumber Mod cellsPerRow) = (initial Mod cellsPerRow))
                    End If
                Next
                ' Only the first total with this name is checked, and a total with no matching
                ' value gives False.
                Exit For
            End If
        Next
        Return False
    End Function

    Public Function DoesCellIncludeThisGrandTotal(ByVal Name As String, ByVal InitialValue As String) As Boolean
        Dim cellsPerRow As Integer = GetFieldsPerRow()
        Dim panel As PanelControl = CurrentPanel
        Dim initial As Integer = Integer.Parse(InitialValue)
        For Each grandTtl As GrandTotalControl In panel.GrandTotals
            If grandTtl.Name = Name Then
                For Each fieldValCtrl As FieldValueControl In panel.FieldValues
                    If fieldValCtrl.TableName = grandTtl.TableName AndAlso
                        fieldValCtrl.FieldName = grandTtl.FieldName Then
                        Dim cellNumber As Integer = GetCellNumberOfFieldValue(fieldValCtrl.Name)
                        ' Grand totals use the same column test as page totals.
                        Return ((cellNumber Mod cellsPerRow) = (initial Mod cellsPerRow))
                    End If
                Next
                Exit For
            End If
        Next
        Return False
    End Function

    Public Function GetNumberOfPhotoFieldValuesOnLeft() As Integer
        ' Classic layouts never reserve a photo column. In modern layouts every Image value
        ' counts, and a non-zero count makes GetFieldsPerRow give 2 cells to photos.
        If IsClassicFamily() Then
            Return 0
        End If
        Dim panel As PanelControl = CurrentPanel
        Dim count As Integer = 0
        If Not panel.FieldValues Is Nothing Then
            For Each fieldValCtrl As FieldValueControl In panel.FieldValues
                If fieldValCtrl.FieldValueStyle = "Image" Then
                    count = count + 1
                End If
            Next
        End If
        Return count
    End Function

    Public Function GetNameOfLastShownRowButton() As String
        Dim panel As PanelControl = CurrentPanel
        Dim str As String = ""
        If Not IsNothing(panel.Buttons) Then
            For Each buttCtrl As ButtonControl In panel.Buttons
                If IsRowButton(buttCtrl.ButtonActionType.ToString) Then
                    If buttCtrl.IsShown Then
                        ' A later shown row button overwrites an earlier one, so the last in panel
                        ' order wins; the result is "" when no row button is shown.
                        str = buttCtrl.Name
                    End If
                End If
            Next
        End If
        Return str
    End Function

    Public Function GetPhotoFieldValueName(ByVal photoIndex As Integer) As String
        Dim panel As PanelControl = CurrentPanel
        Dim count As Integer = 0
        If Not panel.FieldValues Is Nothing Then
            For Each fieldValCtrl As FieldValueControl In panel.FieldValues
                If fieldValCtrl.FieldValueStyle = "Image" Then
                    ' photoIndex is zero-based and counts Image values only; an index past the
                    ' last photo gives "".
                    If count = photoIndex Then
                        Return fieldValCtrl.Name
                    End If
                    count = count + 1
                End If
            Next
        End If
        Return ""
    End Function

    Public Function GenOrderSort() As Boolean
        ' Defaults to True when the option is not set.
        Dim generate As Boolean = AppInfoSettings.Current.GetOptionBoolean("GenerateOrderSort", "NewPageOptions/PageCommonOptions", True)
        If generate = False Then
            Return False
        End If
        Return True
    End Function

    Public Function GetNumberOfSortFields() As Integer
        Dim panel As PanelControl = CurrentPanel
        Dim numOfSortFields As Integer = 0
        If Not panel.FieldLabels Is Nothing Then
            For Each fieldLabelCtrl As FieldLabelControl In panel.FieldLabels
                ' The first OrderSort label sets the count to 1 and stops, replacing any hyperlink
                ' count gathered before it. Without one, each hyperlinked label counts: hyperlink,
                ' hyperlink, OrderSort gives 1, while three hyperlinks give 3.
                If fieldLabelCtrl.OrderSort Then
                    numOfSortFields = 1
                    Exit For
                ElseIf fieldLabelCtrl.Hyperlink Then
                    numOfSortFields = numOfSortFields + 1
                End If
            Next
        End If
        Return numOfSortFields
    End Function

    ''' <summary>
    ''' gets the number of fields that will go into a sort popup.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetNumberOfPopupSortFields() As Integer
        ' Sorts go into a popup only in the repeater layout; otherwise the count is 0.
        If Not DoFieldLabelsGoInRepeater() Then
            Return 0
        End If
        Return GetNumberOfSortFields()
    End Function

    Public Function GetNumberOfTableButtons() As Integer
        Dim panel As PanelControl = CurrentPanel
        Dim numOfTblButtons As Integer = 0
        If Not IsNothing(panel.Buttons) Then
            For Each buttCtrl As ButtonControl In panel.Buttons
                ' Table buttons are the shown buttons that are not row buttons; hidden buttons are
                ' never counted.
                If Not IsRowButton(buttCtrl.ButtonActionType.ToString) Then
                    If buttCtrl.IsShown Then
                        numOfTblButtons = numOfTblButtons + 1
                    End If
                End If
            Next
        End If
        Return numOfTblButtons
    End Function

    ''' <summary>
    ''' gets the number of rows that sort filters will go into through pop ups. Shouldn't be used for classic pages.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetNumberOfSortRows() As Integer
        Dim totalNumOfSorts As Integer = GetNumberOfPopupSortFields()
        Dim sortsPerRow As Integer = 2
        ' Two sorts per row, rounded up: 5 sorts need 3 rows and 0 sorts need 0.
        Dim rows As Integer = Math.Ceiling(totalNumOfSorts / sortsPerRow)
        Return rows
    End Function

    ''' <summary>
    ''' gets the start and end index of the sort fields that will go into a popaup. Only used
    ''' by the GetFirstSortIndex and GetLastSortIndex methods.
    ''' </summary>
    ''' <param name="goalRow"></param>
    ''' <param name="startIndex"></param>
    ''' <param name="endIndex"></param>
    ''' <remarks></remarks>
    Private Sub GetSortRowStartAndEndIndices(ByVal goalRow As Integer, ByRef startIndex As Integer, ByRef endIndex As Integer)

        Dim totalNumOfSorts As Integer = GetNumberOfPopupSortFields()

        Dim sortsPerRow As Integer = 2
        ' Row r covers indexes 2r and 2r+1, cut back to the last sort. With 5 sorts, row 2 is 4 to
        ' 4, and a row past the end has its end below its start.
        startIndex = goalRow * sortsPerRow
        endIndex = startIndex + sortsPerRow - 1
        If endIndex >= totalNumOfSorts Then
            endIndex = totalNumOfSorts - 1
        End If
    End Sub
    Public Function GetFirstSortIndex(ByVal row As Integer) As Integer
        Dim lastIndex As Integer
        Dim firstIndex As Integer = -1
        lastIndex = -1
        GetSortRowStartAndEndIndices(row, firstIndex, lastIndex)
        Return firstIndex
    End Function

    Public Function GetLastSortIndex(ByVal row As Integer) As Integer
        Dim lastIndex As Integer
        Dim firstIndex As Integer = -1
        lastIndex = -1
        GetSortRowStartAndEndIndices(row, firstIndex, lastIndex)
        Return lastIndex
    End Function

    Public Function GetCellNumberOfSort(ByVal sortName As String) As Integer
        Dim totalNumOfSorts As Integer = GetNumberOfPopupSortFields()
        Dim sortsPerRow As Integer = 2
        Dim currPanel As PanelControl = CurrentPanel
        Dim currentIndex As Integer = 0
        If Not currPanel.FieldLabels Is Nothing Then
            For Each fieldLabelCtrl As FieldLabelControl In currPanel.FieldLabels
                ' Position among labels that are hyperlinks or OrderSort, in label order. A name
                ' that is not sortable, or unknown, gives -1.
                If fieldLabelCtrl.Hyperlink Or fieldLabelCtrl.OrderSort Then
                    If fieldLabelCtrl.Name = sortName Then
                        Return currentIndex
                    End If
                    currentIndex = currentIndex + 1
                End If
            Next
        End If
        Return -1
    End Function

    Public Function GetFilterAreaCellsPerRow() As Integer
        If Not DoFieldLabelsGoInRepeater() Then
            ' Panels whose labels are not in the repeater use 4 filter cells per row; repeater
            ' panels use 5.
            Return 4
        End If
        Dim cellsPerRow As Integer = 5
        Return cellsPerRow
    End Function

    Public Function GetModernTrailingCellsNeededForSort(ByVal row As Integer) As Integer
        Dim numOfSorts As Integer = GetNumberOfPopupSortFields()
        Dim sortsPerRow As Integer = 2
        Dim sortRows As Integer = Math.Ceiling(numOfSorts / sortsPerRow)
        Dim cellsPerRow As Integer = GetFilterAreaCellsPerRow()

        ' Rows before the last one, and a last row holding two sorts, need 2 trailing cells. A
        ' last row with one sort fills the rest of the row less one cell: 5 cells per row and 5
        ' sorts give 3.
        If (row + 1) < sortRows Then
            Return 2
        End If

        If (numOfSorts Mod sortsPerRow) = 0 Then
            Return 2
        End If

        Return cellsPerRow - (numOfSorts Mod sortsPerRow) - 1

    End Function

    Public Function FiltersGoInPopup() As Boolean
        If IsMobile() OrElse IsClassicFamily() Then
            Return False
        End If
        Dim panel As PanelControl = CurrentPanel
        ' Modern panels that are not mobile put filters in a popup, except for the listed search
        ' and select styles.
        Select Case panel.StyleName
            Case StyleNameEnum.SearchShowRec_DTB_Parent, StyleNameEnum.SearchEditRec_EDTB_Parent,
                StyleNameEnum.SelectShowRec_DTB_Parent, StyleNameEnum.SelectEditRec_EDTB_Parent,
                StyleNameEnum.SearchShowTable
                Return False
            Case Else
                Return True
        End Select
    End Function

    Public Function ButtonsGoInPopup() As Boolean
        ' The same rule as for filters, without the style exceptions. SearchesGoInHeader reuses
        ' it.
        If IsMobile() OrElse IsClassicFamily() Then
            Return False
        End If
        Return True
    End Function

    Public Function SearchesGoInHeader() As Boolean
        Return ButtonsGoInPopup()
    End Function

    Public Function GetFieldValueCssName() As String
        ' The modern family has separate label and value classes, while classic uses one class for
        ' both.
        If IsModernFamily() Then
            Return "tableCellValue"
        End If
        Return "ttc"
    End Function

    Public Function GetFieldLabelCssName() As String
        If IsModernFamily() Then
            Return "tableCellLabel"
        End If
        Return "ttc"
    End Function

    Public Function GetTotalNumberOfRepeaterCells() As Integer
        Dim totalCells As Integer = GetCellsPerRow()
        Dim photoCount As Integer = 0
        Dim fieldVal As FieldValueControl
        For Each fieldVal In CurrentPanel.FieldValues
            If fieldVal.FieldValueStyle = "Image" Then
                photoCount = photoCount + 1
            End If
        Next
        ' When every value is an image, including when there are no values at all, the row is 2
        ' cells wide instead of the layout width.
        If photoCount = CurrentPanel.FieldValues.Count Then
            totalCells = 2
        End If
        ' The column span and the selection checkbox each add cells: 8 cells with a span of 1 and
        ' a checkbox give 10.
        totalCells = totalCells + CurrentPanel.ColumnSpan
        If CurrentPanel.HasRowSelectionCheckbox Then
            totalCells = totalCells + 1
        End If
        Return totalCells
    End Function

    Public Function GetFilterAreaWrapperColSpan() As Integer
        Dim cellsPerRow As Integer = GetFilterAreaCellsPerRow()
        Return cellsPerRow
    End Function

    Public Function GetButtonColumnSpan() As Integer
        Dim panel As PanelControl = CurrentPanel
        Dim numOfRowButt As Integer = 0
        If Not IsNothing(panel.Buttons) Then
            For Each buttCtrl As ButtonControl In panel.Buttons
                ' Only shown row buttons count, one column each.
                If IsRowButton(buttCtrl.ButtonActionType.ToString) Then
                    If buttCtrl.IsShown Then
                        numOfRowButt = numOfRowButt + 1
                    End If
                End If
            Next
        End If
        Return numOfRowButt
    End Function
    Public Function DoesTableHaveBorders() As Boolean
        Dim panel As PanelControl = CurrentPanel
        ' Only panels inside an item template are drawn without borders.
        If Not panel.InsideItemTemplate Then
            Return True
        End If
        Return False
    End Function

    Public Function IsGalleryWithOverlaidText() As Boolean
        Dim panel As PanelControl = CurrentPanel
        ' Exact match on the overlaid-text gallery style; other gallery styles give False.
        If panel.StyleName = StyleNameEnum.ShowGallerywithOverlaidText Then
            Return True
        End If
        Return False
    End Function

End Class
