' Models one data-bound record or table panel of a page in the designer. It owns ordered lists of
' the data items placed in the panel and the panel-level settings that drive its generation. Two
' families of Create methods fill those lists: one generates names through the parent PageInfo and
' marks items dirty, the other takes an existing editor item and a fixed name and hands requests
' for another table alias to ParentRecord. Every creator raises _initializing for its duration,
' and most register the item name with the parent page's master dictionary and stamp the item with
' the next value of a per-list running index. The Get, NeedTo and RequiresPanelRebuild members
' read those lists, mostly by each item's action type, and the two Convert methods rewrite aliases
' and field names across every list when the panel's source switches between a table and a query.
Option Explicit On

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.PageBuilder
Imports BaseClasses.Utils
Imports System.Windows.Forms

Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' Record-level node of the page model. TableAlias, FieldName, ForceBinding, Index, Name,
    ''' _initializing, _isShown, ParentRecord and SetIsDirty come from its base classes, and its
    ''' child items point back to it through their _parentRecord field. IsARecord is overridden to
    ''' True so shared code can tell a record apart from the items it contains.
    ''' </summary>
    Friend Class RecordInfo
        Inherits BaseDataInfo

        ''' <summary>
        ''' Placement of a field value relative to its label. Unknown is the never-set state that
        ''' the FieldValueFormat setter treats as its first assignment.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum FieldValueOrientationType
            Unknown
            SideBySide
            AboveAndBelowVertical
            AboveAndBelowHorizontal
            SingleCell
        End Enum

        ''' <summary>
        ''' The same placement choices for filters. Unknown likewise marks FilterFormat as never
        ''' set, so the first real value becomes the original format.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum FilterOrientationType
            Unknown
            SideBySide
            AboveAndBelowVertical
            AboveAndBelowHorizontal
            SingleCell
        End Enum


        ''' <summary>
        ''' Pagination styles with explicit numeric values, so reordering the members does not
        ''' change the number each one maps to.
        ''' </summary>
        <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
        Friend Enum PaginationValues
            None = 0
            [Long] = 1
            [Short] = 2
        End Enum

        ''' <summary>
        ''' Item lists owned by this record, created empty in the constructor. The Friend ones can
        ''' also be changed directly by other code in the assembly. The Get...Array and GetSearches
        ''' functions hand out these same list objects rather than copies, so anything done to a
        ''' returned list acts on the record.
        ''' </summary>
        Friend _fieldValues As ArrayList
        Private _fieldLabels As ArrayList
        Friend _filters As ArrayList
        Friend _searches As ArrayList
        Friend _buttons As ArrayList
        Private _pageTotals As ArrayList
        Private _grandTotals As ArrayList
        Private _childTables As ArrayList

        ''' <summary>
        ''' Running counters, one per list. Each Create call copies the counter into the item's
        ''' Index and then increments it, so within one pass a later call gets a higher index than
        ''' an earlier one. PrepareForWizard sets all of them back to zero except the child-table
        ''' counter.
        ''' </summary>
        Private _lastFieldValueIndex As Long
        Private _lastFieldLabelIndex As Long
        Private _lastFilterIndex As Long
        Private _lastSearchIndex As Long
        Private _lastButtonIndex As Long
        Private _lastPageTotalsIndex As Long
        Private _lastGrandTotalsIndex As Long
        Private _lastChildTableIndex As Long

        Private _selectRowCheckBox As Boolean
        Private _selectAllRowCheckBox As Boolean
        Private _selectRowCheckBoxName As String
        Private _selectAllRowCheckBoxName As String
        Private _showFilterCheckBoxName As String
        Private _pageTotalControlName As String = ""
        Private _grandTotalControlName As String = ""
        Private _panelPagination As Boolean
        Private _pagination As String
        Private _columnHeading As Boolean
        Private _pageSize As UInteger
        Private _DialogHeader As Boolean
        Private _ButtonPaginationBar As Boolean
        Private _enablePanelButtons As Boolean
        Private _group As String
        Private _ctrltemplate As String
        Private _idMap As String
        Private _startingID As String
        Private _endingID As String

        Friend Property [Group]() As String
            Get
                Return _group
            End Get
            Set(ByVal Value As String)
                _group = Value
            End Set
        End Property

        Friend Property CtrlTemplate() As String
            Get
                Return _ctrltemplate
            End Get
            Set(ByVal Value As String)
                _ctrltemplate = Value
            End Set
        End Property

        Friend Property IdMap() As String
            Get
                Return _idMap
            End Get
            Set(ByVal Value As String)
                _idMap = Value
            End Set
        End Property

        ''' <summary>
        ''' Keeps StartingID no greater than EndingID by raising EndingID when needed. The test is a
        ''' string comparison, so order follows characters, not numbers. For example, with EndingID
        ''' "10", setting StartingID to "5" also sets EndingID to "5", because "10" sorts before
        ''' "5".
        ''' </summary>
        Friend Property StartingID() As String
            Get
                Return _startingID
            End Get
            Set(ByVal Value As String)
                If Me.InitializingCheck("Set StartingID") = False Then
                    Return
                End If
                _startingID = Value
                If _endingID < _startingID Then
                    _endingID = _startingID
                End If
            End Set
        End Property

        ''' <summary>
        ''' Mirror of StartingID: when the new end sorts before the current start, the start is
        ''' lowered to match. This keeps the pair ordered whichever of the two is assigned last.
        ''' </summary>
        Friend Property EndingID() As String
            Get
                Return _endingID
            End Get
            Set(ByVal Value As String)
                If Me.InitializingCheck("Set EndingID") = False Then
                    Return
                End If
                _endingID = Value
                If _endingID < _startingID Then
                    _startingID = _endingID
                End If
            End Set
        End Property


        Private _aboveTableFilterButtonName As String
        ''' <summary>
        ''' Guarded by InitializingCheck like the other setters meant to be written only while the
        ''' page or record is being built.
        ''' </summary>
        Friend Property AboveTableFilterButtonName() As String
            Get
                Return _aboveTableFilterButtonName
            End Get
            Set(ByVal value As String)
                If Me.InitializingCheck("Set AboveTableFilterButtonName") = False Then
                    Return
                End If
                _aboveTableFilterButtonName = value
            End Set
        End Property

        Private _parentPage As Designer.PageBuilder.PageInfo
        ''' <summary>
        ''' Assigned only in the constructor. InitializingCheck reads this page's Initializing flag,
        ''' so a record must have a parent page before any guarded setter runs outside its own
        ''' initialization.
        ''' </summary>
        Friend ReadOnly Property ParentPage() As Designer.PageBuilder.PageInfo
            Get
                Return _parentPage
            End Get
        End Property

        ''' <summary>
        ''' With checkSelection True, counts page totals that would survive removal of the current
        ''' selection: those with no editor Item, or whose Item is not selected even indirectly.
        ''' With checkSelection False, counts totals whose pending action is None, Create or Move;
        ''' any other action, such as Delete, is left out. For example, three totals marked None,
        ''' Delete and Create give 2.
        ''' </summary>
        Friend Function HowManyPageTotalsRemain(ByVal checkSelection As Boolean) As Integer

            Dim count As Integer = 0
            Dim pageTotal As PageTotalInfo
            For Each pageTotal In Me._pageTotals
                If checkSelection Then
                    ' IsNothing is tested first with OrElse, so a total with no Item is counted
                    ' without reading IsSelectedIndirectly from a null reference.
                    If IsNothing(pageTotal.Item) OrElse pageTotal.Item.IsSelectedIndirectly = False Then
                        count += 1
                    End If
                Else
                    Select Case pageTotal.GetActionType()
                        Case ActionType.None, ActionType.Create, ActionType.Move
                            count += 1
                    End Select
                End If
            Next
            Return count
        End Function


        ''' <summary>
        ''' Same two counting rules as HowManyPageTotalsRemain, applied to the grand totals list.
        ''' </summary>
        Friend Function HowManyGrandTotalsRemain(ByVal checkSelection As Boolean) As Integer

            Dim count As Integer = 0
            Dim grandTotal As GrandTotalInfo
            For Each grandTotal In Me._grandTotals
                If checkSelection Then
                    If IsNothing(grandTotal.Item) OrElse grandTotal.Item.IsSelectedIndirectly = False Then
                        count += 1
                    End If
                Else
                    Select Case grandTotal.GetActionType()
                        Case ActionType.None, ActionType.Create, ActionType.Move
                            count += 1
                    End Select
                End If
            Next
            Return count
        End Function


        Friend Overrides Function IsARecord() As Boolean
            Return True
        End Function


        Private _template As PanelTemplate = Nothing

        ''' <summary>
        ''' Built lazily on the first read and then reused. PanelType and PanelPath are copied at
        ''' that moment, so later changes to either property do not reach an already built template.
        ''' </summary>
        Friend ReadOnly Property Template() As PanelTemplate
            Get
                If IsNothing(_template) Then

                    _template = New PanelTemplate()
                    _template.PanelType = Me.PanelType
                    _template.Description = ""

                    _template.FilePath = Me.PanelPath
                End If
                Return _template
            End Get
        End Property


        ''' <summary>
        ''' Decides whether a guarded setter or Create call may go ahead. It returns True at once
        ''' when the page-wide exemption flag, the shared suppress flag, this record's _initializing
        ''' or the parent page's Initializing is set. Otherwise it shows a warning dialog naming
        ''' functionName and still returns True. Every path returns True, so the dialog is advisory
        ''' only.
        ''' </summary>
        Friend Overrides Function InitializingCheck(ByVal functionName As String) As Boolean
            If Designer.PageBuilder.PageInfo._exempt Then
                Return True
            End If

            If BaseInfo._suppressWarning Then
                Return True
            End If

            If _initializing Then
                Return True
            End If

            If Me.ParentPage.Initializing Then
                Return True
            End If


            ' Cancel sets the shared BaseInfo._suppressWarning. After that, every later check, on
            ' any info object, returns at the second test without showing a dialog.
            If MessageBox.Show(String.Concat("You cannot and should not call the ", functionName, " function/property from your area of code."), "Invalid Function Call", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.Cancel Then
                BaseInfo._suppressWarning = True
            End If

            Return True

        End Function

        Private _queryDef As ComponentDefinitionTypes.QueryDefinition

        ''' <summary>
        ''' Compares by reference, so assigning a different QueryDefinition object marks the record
        ''' dirty. Assigning the same object again does not, even if its contents were changed.
        ''' </summary>
        Friend Property QueryDef() As ComponentDefinitionTypes.QueryDefinition
            Get
                Return _queryDef
            End Get
            Set(ByVal Value As ComponentDefinitionTypes.QueryDefinition)
                If Not Me._queryDef Is Value Then Me.SetIsDirty()
                _queryDef = Value
            End Set
        End Property

        Private _dataSource As String

        ''' <summary>
        ''' Uses VB string equality, where Nothing equals "". Replacing the constructor's "" with
        ''' Nothing, or the reverse, therefore does not mark the record dirty.
        ''' </summary>
        Friend Property DataSource() As String
            Get
                Return _dataSource
            End Get
            Set(ByVal Value As String)
                If Not _dataSource = Value Then Me.SetIsDirty()
                _dataSource = Value
            End Set
        End Property

        Private _dataSourceArg As String

        ''' <summary>
        ''' Same dirty rule as DataSource. The constructor starts this value at "".
        ''' </summary>
        Friend Property DataSourceArg() As String
            Get
                Return _dataSourceArg
            End Get
            Set(ByVal Value As String)
                If Not _dataSourceArg = Value Then Me.SetIsDirty()
                _dataSourceArg = Value
            End Set
        End Property

        Private _templateName As String

        ''' <summary>
        ''' Guarded setter. The constructor fills the field directly with "" so construction does
        ''' not go through the check.
        ''' </summary>
        Friend Property TemplateName() As String
            Get
                Return _templateName
            End Get
            Set(ByVal Value As String)
                If Me.InitializingCheck("Set TemplateName") = False Then
                    Return
                End If
                _templateName = Value
            End Set
        End Property


        Private _insideControl As String
        ''' <summary>
        ''' Filled from the component definition's InsideControl attribute by
        ''' SetInsideControlAndInsideItemTemplate during construction, or set to "" when that
        ''' attribute is absent.
        ''' </summary>
        Friend Property InsideControl() As String
            Get
                Return _insideControl
            End Get
            Set(ByVal Value As String)
                _insideControl = Value
            End Set
        End Property

        Private _insideItemTemplate As Boolean
        Friend Property InsideItemTemplate() As Boolean
            Get
                Return _insideItemTemplate
            End Get
            Set(ByVal Value As Boolean)
                _insideItemTemplate = Value
            End Set
        End Property


        Private _defaultSortOrder As String

        ''' <summary>
        ''' Marks the record dirty only when the text actually changes, with Nothing and "" counted
        ''' as equal.
        ''' </summary>
        Friend Property DefaultSortOrder() As String
            Get
                Return _defaultSortOrder
            End Get
            Set(ByVal Value As String)
                If Not _defaultSortOrder = Value Then Me.SetIsDirty()
                _defaultSortOrder = Value
            End Set
        End Property

#Region "LazyOnCommonCreation Properties"
        Private _wasConvertedToOrFromQuery As Boolean = False
        ''' <summary>
        ''' Read-only flag that either Convert method sets to True. Nothing shown here clears it
        ''' except the constructor, which starts it at False.
        ''' </summary>
        Friend ReadOnly Property WasConvertedToOrFromQuery() As Boolean
            Get
                Return _wasConvertedToOrFromQuery
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Boolean view over _panelPagination; the pagination style itself is kept separately as
        ''' the Pagination string.
        ''' </summary>
        Friend Property PaginationType() As Boolean
            Get
                Return _panelPagination
            End Get
            Set(ByVal Value As Boolean)
                _panelPagination = Value
            End Set
        End Property

        Friend Property Pagination() As String
            Get
                Return _pagination
            End Get
            Set(ByVal Value As String)
                _pagination = Value
            End Set
        End Property


        Friend Property SelectRowCheckBox() As Boolean
            Get
                Return _selectRowCheckBox
            End Get
            Set(ByVal Value As Boolean)
                _selectRowCheckBox = Value
            End Set
        End Property

        Friend Property SelectionRowCheckBoxName() As String
            Get
                Return _selectRowCheckBoxName
            End Get
            Set(ByVal Value As String)
                _selectRowCheckBoxName = Value
            End Set
        End Property

        Friend Property SelectionAllRowCheckboxName() As String
            Get
                Return _selectAllRowCheckBoxName
            End Get
            Set(ByVal Value As String)
                _selectAllRowCheckBoxName = Value
            End Set
        End Property

        Friend Property ShowFilterCheckboxName() As String
            Get
                Return _showFilterCheckBoxName
            End Get
            Set(ByVal Value As String)
                _showFilterCheckBoxName = Value
            End Set
        End Property

        Friend Property PageTotalControlName() As String
            Get
                Return _pageTotalControlName
            End Get
            Set(ByVal Value As String)
                _pageTotalControlName = Value
            End Set
        End Property
        Friend Property GrandTotalControlName() As String
            Get
                Return _grandTotalControlName
            End Get
            Set(ByVal Value As String)
                _grandTotalControlName = Value
            End Set
        End Property
        Friend Property ColumnHeading() As Boolean
            Get
                Return _columnHeading
            End Get
            Set(ByVal Value As Boolean)
                _columnHeading = Value
            End Set
        End Property

        Friend Property PageSize() As UInteger
            Get
                Return _pageSize
            End Get
            Set(ByVal Value As UInteger)
                _pageSize = Value
            End Set
        End Property

        Friend Property DialogHeader() As Boolean
            Get
                Return _DialogHeader
            End Get
            Set(ByVal Value As Boolean)
                _DialogHeader = Value
            End Set
        End Property

        Friend Property ButtonPaginationBar() As Boolean
            Get
                Return _ButtonPaginationBar
            End Get
            Set(ByVal Value As Boolean)
                _ButtonPaginationBar = Value
            End Set
        End Property

        Friend Property EnablePanelButtons() As Boolean
            Get
                Return _enablePanelButtons
            End Get
            Set(ByVal Value As Boolean)
                _enablePanelButtons = Value
            End Set
        End Property

#Region "Convert Table"
        ''' <summary>
        ''' Rebinds every item that reads from table tablename so that it reads from query queryname
        ''' instead. The table name is folded into the field name because a query can expose columns
        ''' from several tables. For example, alias "Orders" and field "Total" become alias
        ''' "OrdersQuery" and field "Orders.Total". Each changed item, and the record itself when
        ''' its alias matched, gets ForceBinding so later processing rebinds it.
        ''' </summary>
        Friend Function ConvertTableToQuery(ByVal tablename As String, ByVal queryname As String)
            Dim BackupInitializing As Boolean = _initializing
            Try
                ' Raised so that guarded setters on this record skip their warning. The previous
                ' value is saved first and put back in Finally, so nested callers that were
                ' already initializing stay that way.
                _initializing = True

                _wasConvertedToOrFromQuery = True


                ' The record's own alias is switched only when it equals the table being
                ' converted. Items that matched are still converted below even if the record alias
                ' was different.
                If Me.TableAlias = tablename Then
                    Me.TableAlias = queryname
                    Me.ForceBinding = True
                End If

                Dim button As ButtonInfo
                Dim fieldLabel As FieldLabelInfo
                Dim fieldValue As FieldValueInfo
                ' Items from other tables are left untouched. An item with an empty field name
                ' keeps it empty rather than becoming "Orders.", and the alias test below never
                ' fails here because tablename was just matched.
                For Each fieldValue In _fieldValues
                    If fieldValue.TableAlias = tablename Then
                        If Not fieldValue.FieldName = "" Then
                            fieldValue.FieldName = fieldValue.TableAlias & "." & fieldValue.FieldName
                        End If
                        If Not fieldValue.TableAlias = "" Then
                            fieldValue.TableAlias = queryname
                        End If
                        fieldValue.ForceBinding = True
                    End If
                Next

                For Each fieldLabel In _fieldLabels
                    If fieldLabel.TableAlias = tablename Then
                        If Not fieldLabel.FieldName = "" Then
                            fieldLabel.FieldName = fieldLabel.TableAlias & "." & fieldLabel.FieldName
                        End If
                        If Not fieldLabel.TableAlias = "" Then
                            fieldLabel.TableAlias = queryname
                        End If
                        fieldLabel.ForceBinding = True
                    End If
                Next

                Dim filter As FilterInfo
                For Each filter In _filters
                    If filter.TableAlias = tablename Then
                        If Not filter.FieldName = "" Then
                            filter.FieldName = filter.TableAlias & "." & filter.FieldName
                        End If
                        If Not filter.TableAlias = "" Then
                            filter.TableAlias = queryname
                        End If
                        filter.ForceBinding = True
                    End If
                Next

                ' Buttons carry an alias but no field name, so only the alias changes.
                For Each button In _buttons
                    If button.TableAlias = tablename Then
                        If Not button.TableAlias = "" Then
                            button.TableAlias = queryname
                        End If
                        button.ForceBinding = True
                    End If
                Next

                Dim grandTotal As GrandTotalInfo
                Dim pageTotal As PageTotalInfo
                ' A search lists several fields in one array. Each non-empty entry is prefixed in
                ' place with the table name: "Name" becomes "Orders.Name" and "" stays "".
                For Each search As SearchInfo In _searches
                    If search.TableAlias = tablename Then
                        For fieldIndex As Integer = 0 To search.Fields.Length - 1
                            If search.Fields(fieldIndex) <> "" Then
                                search.Fields(fieldIndex) = tablename & "." & search.Fields(fieldIndex)
                            End If
                        Next
                        If Not search.TableAlias = "" Then
                            search.TableAlias = queryname
                        End If
                        search.ForceBinding = True
                    End If
                Next

                For Each pageTotal In _pageTotals
                    If pageTotal.TableAlias = tablename Then
                        If Not pageTotal.FieldName = "" Then
                            pageTotal.FieldName = pageTotal.TableAlias & "." & pageTotal.FieldName
                        End If
                        If Not pageTotal.TableAlias = "" Then
                            pageTotal.TableAlias = queryname
                        End If
                        pageTotal.ForceBinding = True
                    End If
                Next

                For Each grandTotal In _grandTotals
                    If grandTotal.TableAlias = tablename Then
                        If Not grandTotal.FieldName = "" Then
                            grandTotal.FieldName = grandTotal.TableAlias & "." & grandTotal.FieldName
                        End If
                        If Not grandTotal.TableAlias = "" Then
                            grandTotal.TableAlias = queryname
                        End If
                        grandTotal.ForceBinding = True
                    End If
                Next
            Finally
                ' Restores the saved flag even if a setter throws part-way, so a failure does not
                ' leave the record permanently in initializing mode.
                _initializing = BackupInitializing
            End Try


        End Function

        ''' <summary>
        ''' Reverses ConvertTableToQuery for the columns of one table. An item qualifies only when
        ''' its alias is the query and its field name starts with tablename followed by a dot. That
        ''' prefix is removed and the alias is set back to the table. For example, "Orders.Total" on
        ''' "OrdersQuery" becomes "Total" on "Orders", while "Customers.Name" on the same query
        ''' stays as it is.
        ''' </summary>
        Friend Function ConvertQueryToTable(ByVal tablename As String, ByVal queryname As String)
            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                _wasConvertedToOrFromQuery = True


                ' As in the forward conversion, the record alias changes only when it currently
                ' names the query.
                If Me.TableAlias = queryname Then
                    Me.TableAlias = tablename
                    Me.ForceBinding = True
                End If

                Dim button As ButtonInfo
                Dim fieldLabel As FieldLabelInfo
                Dim fieldValue As FieldValueInfo
                For Each fieldValue In _fieldValues
                    ' The prefix test keeps fields that the query takes from other tables bound to
                    ' the query.
                    If fieldValue.TableAlias = queryname AndAlso fieldValue.FieldName.StartsWith(tablename & ".") Then
                        If Not fieldValue.FieldName = "" Then
                            fieldValue.FieldName = fieldValue.FieldName.Substring((tablename & ".").Length)
                        End If
                        If Not fieldValue.TableAlias = "" Then
                            fieldValue.TableAlias = tablename
                        End If
                        fieldValue.ForceBinding = True
                    End If
                Next

                For Each fieldLabel In _fieldLabels
                    If fieldLabel.TableAlias = queryname AndAlso fieldLabel.FieldName.StartsWith(tablename & ".") Then
                        If Not fieldLabel.FieldName = "" Then
                            fieldLabel.FieldName = fieldLabel.FieldName.Substring((tablename & ".").Length)
                        End If
                        If Not fieldLabel.TableAlias = "" Then
                            fieldLabel.TableAlias = tablename
                        End If
                        fieldLabel.ForceBinding = True
                    End If
                Next

                Dim filter As FilterInfo
                For Each filter In _filters
                    If filter.TableAlias = queryname AndAlso filter.FieldName.StartsWith(tablename & ".") Then
                        If Not filter.FieldName = "" Then
                            filter.FieldName = filter.FieldName.Substring((tablename & ".").Length)
                        End If
                        If Not filter.TableAlias = "" Then
                            filter.TableAlias = tablename
                        End If
                        filter.ForceBinding = True
                    End If
                Next

                For Each button In _buttons
                    ' Buttons have no field name to test, so every button on the query is moved
                    ' back to the table.
                    If button.TableAlias = queryname Then
                        If Not button.TableAlias = "" Then
                            button.TableAlias = tablename
                        End If
                        button.ForceBinding = True
                    End If
                Next

                Dim grandTotal As GrandTotalInfo
                Dim pageTotal As PageTotalInfo
                For Each search As SearchInfo In _searches
                    If search.TableAlias = queryname Then
                        For fieldIndex As Integer = 0 To search.Fields.Length - 1
                            ' Each search field is tested on its own, so a search mixing
                            ' "Orders.Name" and "Customers.City" keeps the second entry qualified
                            ' after its alias moves to the table.
                            If search.Fields(fieldIndex).StartsWith(tablename & ".") Then
                                If search.Fields(fieldIndex) <> "" Then
                                    search.Fields(fieldIndex) = search.Fields(fieldIndex).Substring((tablename & ".").Length)
                                End If
                            End If
                        Next
                        If Not search.TableAlias = "" Then
                            search.TableAlias = tablename
                        End If
                        search.ForceBinding = True
                    End If
                Next

                For Each pageTotal In _pageTotals
                    If pageTotal.TableAlias = queryname AndAlso pageTotal.FieldName.StartsWith(tablename & ".") Then
                        If Not pageTotal.FieldName = "" Then
                            pageTotal.FieldName = pageTotal.FieldName.Substring((tablename & ".").Length)
                        End If
                        If Not pageTotal.TableAlias = "" Then
                            pageTotal.TableAlias = tablename
                        End If
                        pageTotal.ForceBinding = True
                    End If
                Next

                For Each grandTotal In _grandTotals
                    If grandTotal.TableAlias = queryname AndAlso grandTotal.FieldName.StartsWith(tablename & ".") Then
                        If Not grandTotal.FieldName = "" Then
                            grandTotal.FieldName = grandTotal.FieldName.Substring((tablename & ".").Length)
                        End If
                        If Not grandTotal.TableAlias = "" Then
                            grandTotal.TableAlias = tablename
                        End If
                        grandTotal.ForceBinding = True
                    End If
                Next
            Finally
                _initializing = BackupInitializing
            End Try

        End Function
#End Region

        Private _secondarySortOrder As String

        ''' <summary>
        ''' Same change-detecting dirty rule as DefaultSortOrder.
        ''' </summary>
        Friend Property SecondarySortOrder() As String
            Get
                Return _secondarySortOrder
            End Get
            Set(ByVal Value As String)
                If Not _secondarySortOrder = Value Then Me.SetIsDirty()
                _secondarySortOrder = Value
            End Set
        End Property

        'used for gallery, page, table panels
        Private _panelType As String = ""
        ''' <summary>
        ''' Accepts a fixed set of panel type strings. Single-record and multi-record types, and "",
        ''' are stored only while no type is set, so a panel cannot switch between the two kinds
        ''' once it has one. "Information Display" overwrites any value, and any other string throws
        ''' ArgumentException. For example, a panel of type "Show One Record" keeps that type when
        ''' "Edit Multiple Records" is assigned.
        ''' </summary>
        Friend Property PanelType() As String
            Get
                Return _panelType
            End Get
            Set(ByVal Value As String)
                Select Case Value
                    Case "View Multiple Records"
                        If _panelType = "" Then
                            _panelType = Value
                        End If
                        ' The two "View ..." names are accepted but logged as an informational
                        ' event carrying the panel path. They too are stored only when no type is
                        ' set yet.
                        CommonUtils.LogEvent("Unexpected panel type " & Value, "Path:" & Me.PanelPath, "PageInfo.RecordInfo.PanelType", Nothing, EventLogEntryType.Information)
                    Case "View One Record"
                        If _panelType = "" Then
                            _panelType = Value
                        End If
                        CommonUtils.LogEvent("Unexpected panel type " & Value, "Path:" & Me.PanelPath, "PageInfo.RecordInfo.PanelType", Nothing, EventLogEntryType.Information)
                    Case "Add One Record", "Edit One Record", "Show One Record", "Show Multiple Records", "Edit Multiple Records", "Show Gallery", ""
                        'we don't allow the switching between Single Record<--->Multiple Record panels or vice versa
                        'at least in this release
                        If _panelType = "" Then
                            _panelType = Value
                        End If
                    Case "Information Display"
                        _panelType = Value
                    Case Else
                        Throw New ArgumentException("Invalid Panel Type:" & Value)
                End Select
            End Set
        End Property


        'used to record when the table within a panel has been converted from one to another.
        Private _tableNameWasChanged As Boolean = False
        Friend ReadOnly Property TableNameWasChanged() As Boolean
            Get
                Return _tableNameWasChanged
            End Get
        End Property

        'for all tables inside all items, update the table name 
        Friend Sub SetTableName(ByVal tablename As String)
            ' Moves the record to table tablename. When the record already had a table, the change
            ' is recorded in TableNameWasChanged and, for panels that can hold multiple records,
            ' every button bound to the old alias is retagged. Items other than buttons keep their
            ' aliases here.
            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                ' Returning from inside Try still runs Finally, so _initializing is restored on
                ' this early exit too.
                If tablename = Me.TableAlias Then
                    Return
                End If
                ' A record with no table yet takes the new name without being flagged as changed,
                ' which keeps the first assignment during setup from reading as a table switch.
                If Me.TableAlias <> "" Then
                    'only if there is a table and the table name is different
                    'from the current one, then we set TableNameWasChanged to true.
                    _tableNameWasChanged = True

                    If Me.CanHaveMultipleRecords Then
                        Dim index As Integer
                        ' Walks buttons by position and stops at the first index for which
                        ' GetButton returns Nothing. The bound of 9999 only caps the walk; it is
                        ' not a count of buttons.
                        For index = 0 To 9999
                            Dim button As ButtonInfo = Me.GetButton(index)
                            If IsNothing(button) Then
                                Exit For
                            End If
                            If button.TableAlias = Me.TableAlias Then
                                button.TableAlias = tablename
                            End If
                        Next
                    End If

                End If

                Me.TableAlias = tablename
            Finally
                _initializing = BackupInitializing
            End Try

        End Sub

        Private _titleItem As HTMLEditor.BaseItem
        ''' <summary>
        ''' Set-once: the first assignment sticks while the stored item is Nothing, and later
        ''' assignments are ignored.
        ''' </summary>
        Friend Property TitleItem() As HTMLEditor.BaseItem
            Get
                Return _titleItem
            End Get
            Set(ByVal Value As HTMLEditor.BaseItem)
                If IsNothing(_titleItem) Then
                    _titleItem = Value
                End If
            End Set
        End Property

        Private _titleName As String = ""
        ''' <summary>
        ''' Set-once in the same way, with "" as the unset state. Assigning "" keeps the property
        ''' open for a later real name.
        ''' </summary>
        Friend Property TitleName() As String
            Get
                Return _titleName
            End Get
            Set(ByVal Value As String)
                If _titleName = "" Then
                    _titleName = Value
                End If
            End Set
        End Property

        Private _originalPanelType As String
        ''' <summary>
        ''' Guarded setter that marks the record dirty when the value differs. The constructor seeds
        ''' it with the initial panel type, so it starts equal to PanelType.
        ''' </summary>
        Friend Property OriginalPanelType() As String
            Get
                Return _originalPanelType
            End Get
            Set(ByVal Value As String)
                If Me.InitializingCheck("Set OriginalPanelType") = False Then
                    Return
                End If
                If Me._originalPanelType <> Value Then
                    Me.SetIsDirty()
                End If
                _originalPanelType = Value
            End Set
        End Property

        Private _panelPath As String = ""
        ''' <summary>
        ''' Marks dirty on any change. The value is also copied into Template the first time that
        ''' property is read.
        ''' </summary>
        Friend Property PanelPath() As String
            Get
                Return _panelPath
            End Get
            Set(ByVal Value As String)
                If Me._panelPath <> Value Then
                    Me.SetIsDirty()
                End If
                _panelPath = Value
            End Set
        End Property

        Private _foreignKeyName As String = ""
        Friend Property ForeignKeyName() As String
            Get
                Return _foreignKeyName
            End Get
            Set(ByVal Value As String)
                If Me._foreignKeyName <> Value Then
                    Me.SetIsDirty()
                End If
                _foreignKeyName = Value
            End Set
        End Property

        Private _isPlaceHolder As Boolean = False
        ''' <summary>
        ''' Guarded setter; the constructor leaves it False.
        ''' </summary>
        Friend Property IsPlaceHolder() As Boolean
            Get
                Return _isPlaceHolder
            End Get
            Set(ByVal Value As Boolean)
                If Me.InitializingCheck("Set IsPlaceHolder") = False Then
                    Return
                End If
                _isPlaceHolder = Value
            End Set
        End Property


        ''' <summary>
        ''' Splits the stored panel types into table panels (multiple records or gallery) and
        ''' single-record panels, with "" counted as not a table. Any other stored value, including
        ''' "Information Display" or the two "View ..." names that PanelType accepts, throws
        ''' ArgumentException, so callers must check the type first.
        ''' </summary>
        Friend ReadOnly Property IsTablePanel() As Boolean
            Get
                Select Case _panelType
                    Case "Add One Record", "Edit One Record", "Show One Record"
                        Return False
                    Case "Show Multiple Records", "Edit Multiple Records", "Show Gallery"
                        Return True
                    Case ""
                        Return False
                    Case Else
                        Throw New ArgumentException("Invalid Panel Type:" & _panelType)
                End Select
            End Get
        End Property


        Private _numberOfColumns As Integer
        Friend Property NumberOfColumns() As Integer
            Get
                Return _numberOfColumns
            End Get
            Set(ByVal Value As Integer)
                _numberOfColumns = Value
            End Set
        End Property

        Private _fieldReorderingSupported As Boolean = True
        ''' <summary>
        ''' Defaults to True and can only be changed through the InitializingCheck guard.
        ''' </summary>
        Friend Property FieldReorderingSupported() As Boolean
            Get
                Return _fieldReorderingSupported
            End Get
            Set(ByVal Value As Boolean)
                If Me.InitializingCheck("Set FieldReorderingSupported") = False Then
                    Return
                End If
                _fieldReorderingSupported = Value
            End Set
        End Property

#Region "Field Value Foramt Convertion Properties"

        Private _fieldValueFormat As FieldValueOrientationType = FieldValueOrientationType.Unknown
        ''' <summary>
        ''' Tracks the original format as well as the current one. The first assignment, made while
        ''' the format is still Unknown, becomes the original without marking dirty. After that,
        ''' moving away from the original marks dirty. Example: Unknown to SideBySide sets the
        ''' original to SideBySide; SideBySide to SingleCell marks dirty; SingleCell back to
        ''' SideBySide calls SetIsDirty no further, because the current value was not the original
        ''' at that moment.
        ''' </summary>
        Friend Property FieldValueFormat() As FieldValueOrientationType
            Get
                Return _fieldValueFormat
            End Get
            Set(ByVal Value As FieldValueOrientationType)
                If _fieldValueFormat = FieldValueOrientationType.Unknown Then
                    _originalFieldValueFormat = Value
                ElseIf _fieldValueFormat = _originalFieldValueFormat Then
                    Me.SetIsDirty()
                End If
                _fieldValueFormat = Value
            End Set
        End Property

        Private _originalFieldValueFormat As FieldValueOrientationType = FieldValueOrientationType.Unknown
        ''' <summary>
        ''' Lets initialization code overwrite the recorded original directly, for example after the
        ''' first real format was captured by the FieldValueFormat setter.
        ''' </summary>
        Friend Property OriginalFieldValueFormat() As FieldValueOrientationType
            Get
                Return _originalFieldValueFormat
            End Get
            Set(ByVal Value As FieldValueOrientationType)
                If Me.InitializingCheck("Set OriginalFieldValueFormat") = False Then
                    Return
                End If
                _originalFieldValueFormat = Value
            End Set
        End Property

#End Region

#Region "Filter Convertion Properties"

        Private _filterFormat As FilterOrientationType = FilterOrientationType.Unknown
        ''' <summary>
        ''' Same original-capture and dirty rule as FieldValueFormat, but the whole setter sits
        ''' behind InitializingCheck.
        ''' </summary>
        Friend Property FilterFormat() As FilterOrientationType
            Get
                Return _filterFormat
            End Get
            Set(ByVal Value As FilterOrientationType)
                If Me.InitializingCheck("Set FilterFormat") = False Then
                    Return
                End If
                If _filterFormat = FilterOrientationType.Unknown Then
                    _originalFilterFormat = Value
                ElseIf _filterFormat = _originalFilterFormat Then
                    Me.SetIsDirty()
                End If
                _filterFormat = Value
            End Set
        End Property

        Private _originalFilterFormat As FilterOrientationType = FilterOrientationType.Unknown
        Friend Property OriginalFilterFormat() As FilterOrientationType
            Get
                Return _originalFilterFormat
            End Get
            Set(ByVal Value As FilterOrientationType)
                If Me.InitializingCheck("Set OriginalFilterFormat") = False Then
                    Return
                End If
                _originalFilterFormat = Value
            End Set
        End Property
#End Region

        'indicate if the specific pageinfo at the index has been changed from the
        'original file. if true, it is a newpanel/template (lazy on common), which
        'means that the first time we process them we will do a onetime update for the
        'entire panel/template
        'generally, if the list displaying items (gallery,pagingtable,listbox,checkbox)
        'are changed, the whole panel/template need to be changed. That can happen
        'with the change in the table (which decides the gallery items) 
        Private _isNewPanel As Boolean = False
        ''' <summary>
        ''' Fixed at construction and passed to every AddToMasterDictionary and
        ''' GetAutoGeneratedFilterName call the Create methods make for this record.
        ''' </summary>
        Friend ReadOnly Property IsNewPanel() As Boolean
            Get
                Return _isNewPanel
            End Get
        End Property

        'true if this is the first panel this pageinfo object has. if it has more than two
        'panels (panel template is more then 2), first is set to true and the rest to false
        Private _isFirstPanelOnPage As Boolean = False
        Friend ReadOnly Property IsFirstPanelOnPage() As Boolean
            Get
                Return _isFirstPanelOnPage
            End Get
        End Property

        'this PageInfo holds information about a table panel or record panel
        'RecordInfo means that this information represents
        'a table panel or record panel within a panel template 
        Private _tableDefinition As XmlTableDefinition = Nothing
        Friend Property TableDefinition() As XmlTableDefinition
            Get
                Return _tableDefinition
            End Get
            Set(ByVal Value As XmlTableDefinition)
                _tableDefinition = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets up an empty record for a panel. The panel type is stored straight into the field,
        ''' bypassing the PanelType setter's rules, and it also becomes the original panel type. All
        ''' item lists start empty with their counters at zero, the ID range starts as the single ID
        ''' startingID, and sort orders come from the optional arguments. When a component
        ''' definition is supplied, InsideControl and InsideItemTemplate are read from it.
        ''' </summary>
        Friend Sub New(ByRef parentPage As Designer.PageBuilder.PageInfo, ByVal recordName As String, ByVal panelType As String, _
                   ByVal panelPath As String, ByVal QueryDef As ComponentDefinitionTypes.QueryDefinition, _
                           ByVal startingID As String, ByRef item As HTMLEditor.BaseItem, ByVal index As Long, _
                                   ByVal isNewPanel As Boolean, ByVal isFirstPanelOnPage As Boolean, _
                                           ByVal cbf As ComponentDefinition, _
                                               Optional ByVal defaultSortOrder As String = "", Optional ByVal secondarySortOrder As String = "")

            'Maintain the Combined Panel 
            MyBase.New(recordName, item, index)

            ' Only the reference is kept. Although the parameter is ByRef, the record does not
            ' assign back to it.
            _parentPage = parentPage
            _panelType = panelType
            _panelPath = panelPath
            _isNewPanel = isNewPanel
            _isFirstPanelOnPage = isFirstPanelOnPage
            _originalPanelType = panelType
            _queryDef = QueryDef
            _dataSource = ""
            _dataSourceArg = ""

            _fieldValues = New ArrayList
            _fieldLabels = New ArrayList
            _filters = New ArrayList
            _searches = New ArrayList
            _buttons = New ArrayList
            _pageTotals = New ArrayList
            _grandTotals = New ArrayList
            _childTables = New ArrayList

            ' Panel buttons start enabled, while row selection, pagination and the dialog header
            ' start off.
            _selectRowCheckBox = False
            _panelPagination = False
            _selectAllRowCheckBox = False
            _DialogHeader = False
            _enablePanelButtons = True

            _lastFieldValueIndex = 0
            _lastFieldLabelIndex = 0
            _lastFilterIndex = 0
            _lastSearchIndex = 0
            _lastButtonIndex = 0
            _lastPageTotalsIndex = 0
            _lastGrandTotalsIndex = 0
            _lastChildTableIndex = 0

            _startingID = startingID
            ' The range starts with start and end equal, which satisfies the ordering that the
            ' StartingID and EndingID setters keep.
            _endingID = startingID

            _defaultSortOrder = defaultSortOrder
            _secondarySortOrder = secondarySortOrder
            ' A new record has no parent record. The dynamic-update Create methods then return
            ' Nothing, instead of delegating, for items whose alias differs from this record's.
            _parentRecord = Nothing
            _foreignKeyName = ""
            _canHaveMultipleRecords = False
            _wasConvertedToOrFromQuery = False
            _templateName = ""
            _aboveTableFilterButtonName = ""

            ' Without a component definition, InsideControl stays Nothing and InsideItemTemplate
            ' stays False.
            If IsNothing(cbf) = False Then
                SetInsideControlAndInsideItemTemplate(recordName, cbf)
            End If

        End Sub

        ''' <summary>
        ''' Reads two attributes from the compositor named after the record. InsideControl takes the
        ''' attribute text, or "" when the attribute is absent. InsideItemTemplate is True only when
        ''' its attribute, upper-cased invariantly, equals "TRUE". So "true" and "True" give True,
        ''' while "yes" or "1" give False. When no such compositor exists, neither property is
        ''' touched.
        ''' </summary>
        Private Sub SetInsideControlAndInsideItemTemplate(ByVal recordName As String, _
                        ByVal cbf As ComponentDefinition)
            'the reason for moving this block of code here (from yourcodeaddition.vb)
            'is to ensure the correct value comes back for InsideControl property when an On Common Initialize event
            'handler is defined for a record
            If cbf.IsCompositorExisting(recordName) Then
                Dim attributeGroup As ComponentAttributeGroup = cbf.GetCompositor(recordName, False)
                If attributeGroup.IsAttributePresent("InsideControl") Then
                    InsideControl = attributeGroup.GetAttribute("InsideControl", Nothing)
                Else
                    InsideControl = ""
                End If

                If attributeGroup.IsAttributePresent("InsideItemTemplate") Then
                    Dim insideItemTemplateString As String = attributeGroup.GetAttribute("InsideItemTemplate", Nothing)
                    ' Both sides go through the same invariant upper-casing, so the comparison
                    ' does not depend on the current culture.
                    If StringUtils.InvariantUCase(insideItemTemplateString).Equals(StringUtils.InvariantUCase(Boolean.TrueString)) Then
                        InsideItemTemplate = True
                    Else
                        InsideItemTemplate = False
                    End If
                Else
                    InsideItemTemplate = False
                End If
            End If
        End Sub

#Region "Create Data Related Items"

        ''' <summary>
        ''' Returns the field value for tableAlias and fieldName, creating it when absent; either
        ''' argument empty gives Nothing and nothing changes. A new item's name comes from the
        ''' parent page's generator and its editor item starts as Nothing. Found or new, the item is
        ''' registered with the master dictionary, rebound, given the next index and marked dirty.
        ''' For example, calls for A, B, then A again give indices 0, 1, then 3, moving A after B in
        ''' index order.
        ''' </summary>
        Friend Function CreateFieldValue(ByVal tableAlias As String, ByVal fieldName As String) As FieldValueInfo
            If tableAlias = "" OrElse fieldName = "" Then
                Return Nothing
            End If
            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                ' Lookup is by table and field, so one record holds at most one field value per
                ' column through this path.
                Dim current As FieldValueInfo = Me.GetFieldValue(tableAlias, fieldName)
                If IsNothing(current) Then
                    'use ParentPage's method to generate a name
                    Dim generatedName As String
                    generatedName = Me.ParentPage.GetAutoGeneratedFieldValueName(fieldName)
                    Dim item As HTMLEditor.BaseItem = Nothing
                    current = New FieldValueInfo(generatedName, item, _lastFieldValueIndex)
                    current._parentRecord = Me
                    Me._fieldValues.Add(current)
                End If

                ' Runs for reused items as well as new ones, so each call registers the name
                ' again.
                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastFieldValueIndex
                _lastFieldValueIndex += 1
                ' The item is marked dirty even when it was found and its binding did not change.
                current.SetIsDirty()
                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        ''' <summary>
        ''' Same find-or-create flow as CreateFieldValue, over field labels. The hyperlink flag is
        ''' overwritten on every call, so re-creating an existing label with the default False turns
        ''' its hyperlink off.
        ''' </summary>
        Friend Function CreateFieldLabel(ByVal tableAlias As String, ByVal fieldName As String, Optional ByVal isHyperlink As Boolean = False) As FieldLabelInfo
            If tableAlias = "" OrElse fieldName = "" Then
                Return Nothing
            End If
            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                Dim current As FieldLabelInfo = Me.GetFieldLabel(tableAlias, fieldName)
                If IsNothing(current) Then
                    'use ParentPage's method to generate a name
                    Dim generatedName As String
                    generatedName = Me.ParentPage.GetAutoGeneratedFieldLabelName(fieldName)
                    Dim item As HTMLEditor.BaseItem = Nothing
                    ' The constructor gets False and the real flag is applied below, so new and
                    ' reused labels go through the same assignment.
                    current = New FieldLabelInfo(generatedName, item, _lastFieldLabelIndex, False)
                    current._parentRecord = Me
                    Me._fieldLabels.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                current.Hyperlink = isHyperlink
                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastFieldLabelIndex
                _lastFieldLabelIndex += 1

                current.SetIsDirty()

                Return current
            Finally
                _initializing = BackupInitializing
            End Try
        End Function

        ''' <summary>
        ''' Find-or-create for a filter, keyed by table, field and format. Empty table or field is
        ''' allowed only when this record's own Name contains "PlaceholderFilter"; the name of the
        ''' filter being made is not what is tested here.
        ''' </summary>
        Friend Function CreateFilter(ByVal tableAlias As String, ByVal fieldName As String, ByVal format As FilterInfo.FilterFormatType) As FilterInfo
            If (tableAlias = "" OrElse fieldName = "") AndAlso Me.Name.IndexOf("PlaceholderFilter") < 0 Then
                'if tableAlias or fieldName is empty, only create the filter for the PlaceholderFilter
                Return Nothing
            End If

            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                ' Format is part of the key, so the same column can have one filter per format,
                ' such as one above the table and one of another format.
                Dim current As FilterInfo = Me.GetFilter(tableAlias, fieldName, format)
                If IsNothing(current) Then
                    'use ParentPage's method to generate a name
                    Dim generatedName As String
                    ' Unlike the field and total generators, the filter name generator is also
                    ' told whether the panel is new.
                    generatedName = Me.ParentPage.GetAutoGeneratedFilterName(fieldName, Me.IsNewPanel)
                    Dim item As HTMLEditor.BaseItem = Nothing
                    current = New FilterInfo(generatedName, item, format, _lastFilterIndex)
                    current._parentRecord = Me
                    Me._filters.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastFilterIndex
                _lastFilterIndex += 1

                current.SetIsDirty()

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        ''' <summary>
        ''' Each record holds a single search: the first entry of the list is reused whenever one
        ''' exists, and tableAlias, fields, operator and case sensitivity are all overwritten. There
        ''' is no empty-argument check, so an empty alias or field array is stored as given.
        ''' </summary>
        Friend Function CreateSearch(ByVal tableAlias As String, ByVal fieldNames As Array, ByVal [operator] As String, ByVal isCaseSensitive As Boolean) As SearchInfo
            Dim BackupInitializing As Boolean = _initializing

            Try
                _initializing = True

                Dim current As SearchInfo = Me.GetSearch()
                If IsNothing(current) Then
                    'use ParentPage's method to generate a name
                    Dim generatedName As String
                    generatedName = Me.ParentPage.GetAutoGeneratedSearchName(tableAlias)
                    Dim item As HTMLEditor.BaseItem = Nothing
                    current = New SearchInfo(generatedName, item, fieldNames, [operator], isCaseSensitive, _lastSearchIndex)
                    current._parentRecord = Me
                    Me._searches.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)


                current.TableAlias = tableAlias
                ' A search spans several fields, so its single FieldName is cleared and the
                ' columns live in Fields.
                current.FieldName = ""
                current.Fields = fieldNames
                current.Operator = [operator]
                current.IsCaseSensitive = isCaseSensitive

                current.Index = _lastSearchIndex
                _lastSearchIndex += 1

                current.SetIsDirty()

                Return current
            Finally
                _initializing = BackupInitializing
            End Try
        End Function

        ''' <summary>
        ''' Buttons are keyed by action type, so there is one button per action. buttonName is used
        ''' only when the button is created; an existing button keeps its name. A new button takes
        ''' the record's current TableAlias.
        ''' </summary>
        Friend Function CreateButton(ByVal buttonName As String, ByVal buttonAction As PanelTemplate.ButtonActionTypes) As ButtonInfo
            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                Dim current As ButtonInfo = Me.GetButton(buttonAction)
                If IsNothing(current) Then
                    Dim item As HTMLEditor.BaseItem = Nothing
                    current = New ButtonInfo(buttonName, buttonAction, item, _lastButtonIndex, True)
                    current._parentRecord = Me
                    current.TableAlias = TableAlias
                    Me._buttons.Add(current)
                Else
                    current.SetIsDirty()
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                current.Index = _lastButtonIndex
                _lastButtonIndex += 1

                current.SetIsDirty()

                Return current
            Finally
                _initializing = BackupInitializing
            End Try
        End Function

        ''' <summary>
        ''' Same find-or-create flow as CreateFieldValue, over page totals, with the page's
        ''' page-total name generator.
        ''' </summary>
        Friend Function CreatePageTotal(ByVal tableAlias As String, ByVal fieldName As String) As PageTotalInfo
            If tableAlias = "" OrElse fieldName = "" Then
                Return Nothing
            End If

            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                Dim current As PageTotalInfo = Me.GetPageTotal(tableAlias, fieldName)
                If IsNothing(current) Then
                    'use ParentPage's method to generate a name
                    Dim generatedName As String
                    generatedName = Me.ParentPage.GetAutoGeneratedPageTotalName(fieldName)
                    Dim item As HTMLEditor.BaseItem = Nothing
                    current = New PageTotalInfo(generatedName, item, _lastPageTotalsIndex)
                    current._parentRecord = Me
                    Me._pageTotals.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)


                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastPageTotalsIndex
                _lastPageTotalsIndex += 1

                current.SetIsDirty()

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        ''' <summary>
        ''' Same find-or-create flow again, over grand totals.
        ''' </summary>
        Friend Function CreateGrandTotal(ByVal tableAlias As String, ByVal fieldName As String) As GrandTotalInfo
            If tableAlias = "" OrElse fieldName = "" Then
                Return Nothing
            End If
            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                Dim current As GrandTotalInfo = Me.GetGrandTotal(tableAlias, fieldName)
                If IsNothing(current) Then
                    'use ParentPage's method to generate a name
                    Dim generatedName As String
                    generatedName = Me.ParentPage.GetAutoGeneratedGrandTotalName(fieldName)
                    Dim item As HTMLEditor.BaseItem = Nothing
                    current = New GrandTotalInfo(generatedName, item, _lastGrandTotalsIndex)
                    current._parentRecord = Me
                    Me._grandTotals.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastGrandTotalsIndex
                _lastGrandTotalsIndex += 1

                current.SetIsDirty()

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        ''' <summary>
        ''' Find-or-create keyed by foreign key, with the item named after the foreign key itself.
        ''' There is no empty check on tableAlias, and unlike the other creators of this family it
        ''' does not register the name with the master dictionary.
        ''' </summary>
        Friend Function CreateChildTable(ByVal foreignKeyName As String, ByVal tableAlias As String) As ChildTableInfo
            'don't do the check of tableAlias empty here
            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                Dim current As ChildTableInfo = Me.GetChildTable(foreignKeyName)
                If IsNothing(current) Then
                    'Name and ForeignKeyName should be the same
                    Dim childName As String = foreignKeyName
                    Dim tempName As String = childName
                    Dim fkName As String = foreignKeyName
                    Dim item As HTMLEditor.BaseItem = Nothing
                    current = New ChildTableInfo(tempName, fkName, item, _lastChildTableIndex)
                    current._parentRecord = Me
                    Me._childTables.Add(current)
                End If

                current.TableAlias = tableAlias
                current.FieldName = ""


                current.Index = _lastChildTableIndex
                _lastChildTableIndex += 1

                current.SetIsDirty()
                Return current
            Finally
                _initializing = BackupInitializing
            End Try
        End Function

        'used by searchprocessor for specific rule handling
        Friend ReadOnly Property FieldCreationRequiresPanelRebuild() As Boolean
            Get
                ' Returns False as soon as an existing field value (action None, Delete or Move)
                ' is bound to both a table and a field, which signals that a bound field already
                ' sits in the panel. With no such field, including an empty list or a list of only
                ' newly created fields, it returns True.
                Dim field As BaseDataInfo
                For Each field In Me._fieldValues
                    Select Case field.GetActionType()
                        Case ActionType.None, ActionType.Delete, ActionType.Move
                            If field.TableAlias <> "" AndAlso field.FieldName <> "" Then
                                Return False
                            End If
                    End Select
                Next

                Return True
            End Get
        End Property

        ''' <summary>
        ''' True when some button is pending creation and has no editor item to hold it yet; False
        ''' otherwise, including when there are no buttons.
        ''' </summary>
        Friend ReadOnly Property ButtonCreationRequiresPanelRebuild() As Boolean
            Get
                Dim button As ButtonInfo
                For Each button In Me._buttons
                    If button.GetActionType() = ActionType.Create AndAlso IsNothing(button.Item) Then
                        Return True
                    End If
                Next

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Looks only at the first button with the given action. It returns True when that button
        ''' is pending creation without an item, and False when it exists in any other state. When
        ''' no button has that action at all, it returns True.
        ''' </summary>
        Friend ReadOnly Property ButtonCreationRequiresPanelRebuild(ByVal buttonAction As PanelTemplate.ButtonActionTypes) As Boolean
            Get
                Dim button As ButtonInfo
                For Each button In Me._buttons
                    If button.ButtonActionType = buttonAction Then
                        If button.GetActionType() = ActionType.Create AndAlso IsNothing(button.Item) Then
                            Return True
                        End If
                        Return False
                    End If
                Next

                Return True

            End Get
        End Property

        'used by yourfilterprocessor for specific rule handling
        Friend ReadOnly Property FilterCreationRequiresPanelRebuild() As Boolean
            Get
                ' Looks only at filters above the table that are not pending creation. Any such
                ' filter that is a placeholder, or is bound to both a table and a field, gives
                ' False. Otherwise, including when every filter is new or of another format, the
                ' result is True.
                Dim Filter As FilterInfo
                For Each Filter In _filters
                    If Filter.GetActionType() <> ActionType.Create Then
                        If Filter.Format = FilterInfo.FilterFormatType.AboveTable Then
                            If Filter.Name.IndexOf("PlaceholderFilter") >= 0 Then
                                Return False
                            End If
                            If Filter.TableAlias <> "" AndAlso Filter.FieldName <> "" Then
                                Return False
                            End If
                        End If
                    End If
                Next
                Return True

            End Get
        End Property

        'used by yourfilterprocessor for specific rule handling
        Friend ReadOnly Property FilterDeletionRequiresPanelRebuild() As Boolean
            Get
                ' True when some filter not pending creation came from another filter: it has a
                ' FromFilterName, or "FromFilter" appears in its name after the first character.
                ' So "OrdersFromFilter" counts but a name that begins with "FromFilter" does not.
                Dim Filter As FilterInfo
                For Each Filter In _filters
                    If Filter.GetActionType() <> ActionType.Create Then
                        If Filter.FromFilterName <> "" OrElse Filter.Name.IndexOf("FromFilter") > 0 Then
                            Return True
                        End If
                    End If
                Next
                Return False
            End Get
        End Property

        'used by yours searchprocessor for specific rule handling
        Friend ReadOnly Property SearchCreationRequiresPanelRebuild() As Boolean
            Get
                ' A record with no search needs a rebuild. Otherwise only the first search is
                ' examined: an empty first field needs a rebuild, and a first search that is not
                ' pending creation does not. A search that is pending creation, or that has no
                ' fields, falls through to True.
                If (Me._searches.Count) = 0 Then
                    Return True
                End If

                If Me.GetSearch(0L).Fields.Length <> 0 Then
                    If Me.GetSearch(0L).Fields.GetValue(0).Equals("") Then
                        Return True
                    Else
                        If (Me.GetSearch(0L).GetActionType <> ActionType.Create) Then
                            Return False
                        End If
                    End If
                End If
                Return True
            End Get
        End Property

        'Maintain the Same Interface as with Combined Panel - Dynamic Update
        Friend Function CreateFieldValue(ByVal name As String, ByVal tableAlias As String, ByVal fieldName As String, ByRef item As HTMLEditor.BaseItem) As FieldValueInfo
            ' Variant used when an editor item already exists and the name is fixed. A request for
            ' another table is passed up to ParentRecord, or yields Nothing for a record without
            ' one. An item is required, and unlike the other creator family this one looks up by
            ' name and does not mark the item dirty.
            If tableAlias = "" OrElse fieldName = "" Then
                Return Nothing
            End If
            ' Items belonging to another table in the chain go to the record whose alias matches,
            ' one level up at each step.
            If Me.TableAlias <> tableAlias Then
                If IsNothing(ParentRecord) Then
                    Return Nothing
                End If
                Return ParentRecord.CreateFieldValue(name, tableAlias, fieldName, item)
            End If

            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                ' Thrown inside Try, so the saved _initializing value is still restored by
                ' Finally.
                If IsNothing(item) Then
                    Throw New Exception("Missing Item")
                End If

                ' Lookup is by name, so a name already in the list is rebound to the new table and
                ' field instead of being added twice.
                Dim current As FieldValueInfo = Me.GetFieldValue(name)
                If IsNothing(current) Then
                    current = New FieldValueInfo(name, item, _lastFieldValueIndex)
                    current._parentRecord = Me
                    Me._fieldValues.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastFieldValueIndex
                _lastFieldValueIndex += 1

                ' Runs while _initializing is still True, so it returns True at once without any
                ' dialog.
                If Me.InitializingCheck("CreateFieldValue") = False Then
                    Return Nothing
                End If

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        'Maintain the Same Interface as with Combined Panel - Dynamic Update
        Friend Function CreateFieldLabel(ByVal name As String, ByVal tableAlias As String, ByVal fieldName As String, ByRef item As HTMLEditor.BaseItem, ByVal hyperlink As Boolean) As FieldLabelInfo
            ' Dynamic-update label creator. It delegates to ParentRecord like CreateFieldValue,
            ' but finds an existing label by table and field and then renames it to the given
            ' name. The hyperlink flag is only ever raised here; an existing True is not cleared
            ' by a False argument.
            If tableAlias = "" OrElse fieldName = "" Then
                Return Nothing
            End If
            If Me.TableAlias <> tableAlias Then
                If IsNothing(ParentRecord) Then
                    Return Nothing
                End If
                Return ParentRecord.CreateFieldLabel(name, tableAlias, fieldName, item, hyperlink)
            End If

            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                If IsNothing(item) Then
                    Throw New Exception("Missing Item")
                End If
                Dim current As FieldLabelInfo = Me.GetFieldLabel(tableAlias, fieldName)
                If IsNothing(current) Then
                    current = New FieldLabelInfo(name, item, _lastFieldLabelIndex, hyperlink)
                    current._parentRecord = Me
                    Me._fieldLabels.Add(current)
                End If

                'Not sure this is created with the same name the actual object
                'is going to have
                current.Name = name
                ' The item's editor element is replaced with the one passed in; the IsNothing
                ' guard below is already met because of the throw above.
                current.TableAlias = tableAlias
                current.FieldName = fieldName

                If hyperlink Then
                    current._hyperlink = hyperlink
                End If

                current.Index = _lastFieldLabelIndex

                If Not IsNothing(item) Then
                    current.Item = item
                End If

                ' Registers the name argument, which at this point equals current.Name.
                Me.ParentPage.AddToMasterDictionary(name, Me.IsNewPanel)


                _lastFieldLabelIndex += 1

                If Me.InitializingCheck("CreateFieldLabel") = False Then
                    Return Nothing
                End If

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        'Maintain the Same Interface as with Combined Panel - Dynamic Update
        Friend Function CreateFilter(ByVal name As String, ByVal tableAlias As String, ByVal fieldName As String, ByVal format As FilterInfo.FilterFormatType, ByRef item As HTMLEditor.BaseItem) As FilterInfo
            ' Empty table or field is allowed only for filters whose own name contains
            ' "PlaceholderFilter", unlike the other CreateFilter, which tests the record's name.
            If (tableAlias = "" OrElse fieldName = "") AndAlso name.IndexOf("PlaceholderFilter") < 0 Then
                'if tableAlias or fieldName is empty, only create the filter for the PlaceholderFilter
                Return Nothing
            End If

            ' Only a name that starts with "PlaceholderFilter" skips delegation. A name containing
            ' it elsewhere with a foreign alias is still passed to ParentRecord.
            If name.StartsWith("PlaceholderFilter") = False AndAlso Me.TableAlias <> tableAlias Then
                If IsNothing(ParentRecord) Then
                    Return Nothing
                End If
                Return ParentRecord.CreateFilter(name, tableAlias, fieldName, format, item)
            End If

            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                Dim current As FilterInfo = Me.GetFilter(tableAlias, fieldName, format)
                If IsNothing(current) Then
                    ' No "Missing Item" check here, so a filter can be created with a Nothing
                    ' item.
                    current = New FilterInfo(name, item, format, _lastFilterIndex)
                    current._parentRecord = Me
                    Me._filters.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastFilterIndex

                ' Sets the shown flag of this record, not of the filter, whenever a placeholder
                ' filter is created.
                If name.StartsWith("PlaceholderFilter") Then
                    _isShown = True
                End If


                _lastFilterIndex += 1

                If Me.InitializingCheck("CreateFilter") = False Then
                    Return Nothing
                End If

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        'Maintain the Same Interface as with Combined Panel - Dynamic Update
        Friend Function CreateSearch(ByVal name As String, ByVal tableAlias As String, ByVal fieldNames As Array, ByVal [operator] As String, ByVal isCaseSensitive As Boolean, ByRef item As HTMLEditor.BaseItem) As SearchInfo
            'Note: tableAlias cannnot be used here, because one search is tied to
            'one table, so the tableAlias will always match the current table alias.
            'Dynamic update will handle calling this for each change of tableAlias

            If Me.TableAlias <> tableAlias AndAlso tableAlias <> "" Then
                ' Delegation happens only for a non-empty alias that differs from the record's. An
                ' empty alias is handled here and stored as empty.
                If IsNothing(ParentRecord) Then
                    Return Nothing
                End If
                Return ParentRecord.CreateSearch(name, tableAlias, fieldNames, [operator], isCaseSensitive, item)
            End If

            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                If IsNothing(item) Then
                    Throw New Exception("Missing Item")
                End If
                ' Returns the record's single existing search whatever name is passed in.
                Dim current As SearchInfo = Me.GetSearch(name)
                If IsNothing(current) Then
                    current = New SearchInfo(name, item, fieldNames, [operator], isCaseSensitive, _lastSearchIndex)
                    current._parentRecord = Me
                    Me._searches.Add(current)
                ElseIf (current.Name <> name) Then
                    ' An existing search under a different name is left unchanged and Nothing is
                    ' returned, so the record keeps its first search.
                    Return Nothing
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                ' Fields and OriginalFields both receive fieldNames, which records the starting
                ' field list for this dynamic pass.
                current.TableAlias = tableAlias
                current.FieldName = ""
                current.Fields = fieldNames
                current.OriginalFields = fieldNames
                current.Index = _lastSearchIndex
                current.UpdateShown(False)

                _lastSearchIndex += 1

                If Me.InitializingCheck("Set Search") = False Then
                    Return Nothing
                End If

                Return current
            Finally
                _initializing = BackupInitializing
            End Try
        End Function
        'Maintain the Same Interface as with Combined Panel - Dynamic Update
        Friend Function CreateButton(ByVal buttonName As String, ByVal buttonAction As PanelTemplate.ButtonActionTypes, ByRef item As HTMLEditor.BaseItem, ByVal shown As Boolean, Optional ByVal updateReferenceCount As Boolean = True) As ButtonInfo
            'Note: tableAlias cannnot be used here, because one button can be used in multiple
            'tables, so the tableAlias will not match. Dynamic update will handle all tmes


            Dim BackupInitializing As Boolean = _initializing
            ' Dynamic-update button creator keyed by action type. A new button records shown as
            ' its original visibility. An existing button with a different name is left alone and
            ' Nothing is returned. WasOriginallyShown can only go from False to shown, so once
            ' True it stays True.
            Try
                _initializing = True

                Dim current As ButtonInfo = Me.GetButton(buttonAction)
                If IsNothing(current) Then
                    current = New ButtonInfo(buttonName, buttonAction, item, _lastButtonIndex, shown)
                    current._parentRecord = Me
                    current.TableAlias = TableAlias
                    Me._buttons.Add(current)
                    current.WasOriginallyShown = shown

                ElseIf (current.Name <> buttonName) Then
                    Return Nothing
                ElseIf (current.WasOriginallyShown = False) Then
                    current.WasOriginallyShown = shown
                End If

                'if the button was missing (and not replaced by an existing button) then the new button takes the old name
                If shown Then
                    ' Because a differing name returned early above, this only confirms the name
                    ' of a new or same-named button.
                    current.Name = buttonName
                End If

                current.Index = _lastButtonIndex
                _lastButtonIndex += 1

                ' Row-level actions are never registered with the master dictionary here. Other
                ' actions are registered only when updateReferenceCount is True, which lets
                ' callers create a button without adding a reference.
                Select Case buttonAction
                    Case PanelTemplate.ButtonActionTypes.RowDeleteButton, _
                        PanelTemplate.ButtonActionTypes.RowEditButton, _
                        PanelTemplate.ButtonActionTypes.RowNewButton, _
                        PanelTemplate.ButtonActionTypes.RowViewButton, _
                        PanelTemplate.ButtonActionTypes.RowExpandCollapseRowButton, _
                        PanelTemplate.ButtonActionTypes.RowUpdatePanelsButton
                        'Do not set references for these
                        '(dynamic update will have given us the info 
                        'we need to clear out the references for the
                        'other button types
                    Case Else
                        If updateReferenceCount Then
                            ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)
                        End If
                End Select

                If Me.InitializingCheck("CreateButton") = False Then
                    Return Nothing
                End If

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function
        'Maintain the Same Interface as with Combined Panel - Dynamic Update
        Friend Function CreatePageTotal(ByVal name As String, ByVal tableAlias As String, ByVal fieldName As String, ByRef item As HTMLEditor.BaseItem) As PageTotalInfo
            ' Dynamic-update page total, with the same delegation and item rules as
            ' CreateFieldValue and lookup by name.
            If tableAlias = "" OrElse fieldName = "" Then
                Return Nothing
            End If
            If Me.TableAlias <> tableAlias Then
                If IsNothing(ParentRecord) Then
                    Return Nothing
                End If
                Return ParentRecord.CreatePageTotal(name, tableAlias, fieldName, item)
            End If

            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                If IsNothing(item) Then
                    Throw New Exception("Missing Item")
                End If
                Dim current As PageTotalInfo = Me.GetPageTotal(name)
                If IsNothing(current) Then
                    current = New PageTotalInfo(name, item, _lastPageTotalsIndex)
                    current._parentRecord = Me
                    Me._pageTotals.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)


                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastPageTotalsIndex

                _lastPageTotalsIndex += 1

                If Me.InitializingCheck("CreatePageTotal") = False Then
                    Return Nothing
                End If

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        'Maintain the Same Interface as with Combined Panel - Dynamic Update
        Friend Function CreateGrandTotal(ByVal name As String, ByVal tableAlias As String, ByVal fieldName As String, ByRef item As HTMLEditor.BaseItem) As GrandTotalInfo
            ' Dynamic-update grand total, with the same rules as the page total creator.
            If tableAlias = "" OrElse fieldName = "" Then
                Return Nothing
            End If

            If Me.TableAlias <> tableAlias Then
                If IsNothing(ParentRecord) Then
                    Return Nothing
                End If
                Return ParentRecord.CreateGrandTotal(name, tableAlias, fieldName, item)
            End If

            Dim BackupInitializing As Boolean = _initializing
            Try
                _initializing = True

                If IsNothing(item) Then
                    Throw New Exception("Missing Item")
                End If

                Dim current As GrandTotalInfo = Me.GetGrandTotal(name)
                If IsNothing(current) Then
                    current = New GrandTotalInfo(name, item, _lastGrandTotalsIndex)
                    current._parentRecord = Me
                    Me._grandTotals.Add(current)
                End If

                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)



                current.TableAlias = tableAlias
                current.FieldName = fieldName

                current.Index = _lastGrandTotalsIndex

                _lastGrandTotalsIndex += 1

                If Me.InitializingCheck("CreateGrandTotal") = False Then
                    Return Nothing
                End If

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function

        'Maintain the Same Interface as with Combined Panel - Dynamic Update
        Friend Function CreateChildTable(ByVal foreignKeyName As String, ByVal tableAlias As String, ByRef item As HTMLEditor.BaseItem) As ChildTableInfo
            'don't do the check of tableAlias empty here
            Dim BackupInitializing As Boolean = _initializing
            ' Dynamic-update child table keyed by foreign key. A new one gets a temporary name
            ' from the parent page, because its final name is only known after page generation,
            ' and that temporary name is what gets registered. tableAlias may be empty.
            Try
                _initializing = True

                Dim current As ChildTableInfo = Me.GetChildTable(foreignKeyName)
                If IsNothing(current) Then
                    'Use ParentPage's method to generate a temporary name
                    Dim temporaryName As String
                    temporaryName = Me.ParentPage.GetTemporaryAutoGeneratedName(foreignKeyName)
                    current = New ChildTableInfo(temporaryName, foreignKeyName, item, _lastChildTableIndex)
                    current._parentRecord = Me
                    Me._childTables.Add(current)
                End If
                'the name with which the page is created is not available until the
                'page generation happens. We need to update the references after that work is done
                ParentPage.AddToMasterDictionary(current.Name, Me.IsNewPanel)

                current.TableAlias = tableAlias
                current.FieldName = ""


                current.Index = _lastChildTableIndex
                _lastChildTableIndex += 1

                If Me.InitializingCheck("CreateChildTable") = False Then
                    Return Nothing
                End If

                Return current
            Finally
                _initializing = BackupInitializing
            End Try

        End Function


        Private _canHaveMultipleRecords As Boolean
        ''' <summary>
        ''' Guarded setter that also keeps the panel type in step: turning multiple records on for a
        ''' single-record type assigns "Edit Multiple Records", and turning it off for a table or
        ''' gallery type assigns "Show One Record". OriginalPanelType receives the same value, which
        ''' marks the record dirty when it differs.
        ''' </summary>
        Friend Property CanHaveMultipleRecords() As Boolean
            Get
                Return _canHaveMultipleRecords
            End Get
            Set(ByVal Value As Boolean)
                If Me.InitializingCheck("Set CanHaveMultipleRecords") = False Then
                    Return
                End If

                _canHaveMultipleRecords = Value
                If CanHaveMultipleRecords Then
                    Select Case PanelType
                        Case "Add One Record", "Edit One Record", "Show One Record"
                            PanelType = "Edit Multiple Records"
                            OriginalPanelType = "Edit Multiple Records"
                    End Select
                Else
                    Select Case PanelType
                        Case "Show Multiple Records", "Edit Multiple Records", "Show Gallery"
                            PanelType = "Show One Record"
                            OriginalPanelType = "Show One Record"
                    End Select
                End If
            End Set
        End Property
#End Region

#Region "Data Clean up"

        'reset all the object IDs so that WorkflowProcessor can avoid duplicates
        'if the user presses Back and redoes the wizard
        Friend Sub PrepareForWizard()
            ' Zeroes the per-list counters so that items created in the next wizard pass are
            ' numbered again from 0. The child table counter is not reset.
            _lastFieldValueIndex = 0
            _lastFieldLabelIndex = 0
            _lastFilterIndex = 0
            _lastSearchIndex = 0
            _lastButtonIndex = 0
            _lastPageTotalsIndex = 0
            _lastGrandTotalsIndex = 0
        End Sub

#End Region

#Region "Get Data Related Items"
        ''' <summary>
        ''' The three overloads per list find an item by table and field, by name, or by position
        ''' through the base class GetItem.
        ''' </summary>
        Friend Function GetFieldValue(ByVal tableAlias As String, ByVal fieldName As String) As FieldValueInfo
            Return CType(Me.GetItem(_fieldValues, tableAlias, fieldName), FieldValueInfo)
        End Function
        Friend Function GetFieldValue(ByVal name As String) As FieldValueInfo
            Return CType(Me.GetItem(_fieldValues, name), FieldValueInfo)
        End Function
        Friend Function GetFieldValue(ByVal index As Long) As FieldValueInfo
            Return CType(Me.GetItem(_fieldValues, index), FieldValueInfo)
        End Function
        ''' <summary>
        ''' Finds the item at position index among field values not pending deletion, counting up
        ''' from the smallest such Index. Indices are matched exactly, not ranked. Example: live
        ''' indices 3, 4 and 6 give 3 for position 0, 4 for position 1 and Nothing for position 2,
        ''' because Index 5 does not exist. With no live items, min stays Integer.MaxValue and the
        ''' result is Nothing.
        ''' </summary>
        Friend Function GetFieldValueByOrder(ByVal index As Long) As FieldValueInfo
            Dim item As FieldValueInfo
            Dim min As Integer = Integer.MaxValue

            For Each item In Me._fieldValues
                If item.GetActionType() <> ActionType.Delete Then
                    If item.Index < min Then
                        min = CInt(item.Index)
                    End If
                End If
            Next

            For Each item In Me._fieldValues
                If item.GetActionType() <> ActionType.Delete Then
                    If item.Index = min + index Then
                        Return item
                    End If
                End If
            Next

            Return Nothing
        End Function

        Friend Function GetFieldLabel(ByVal tableAlias As String, ByVal fieldName As String) As FieldLabelInfo
            Return CType(Me.GetItem(_fieldLabels, tableAlias, fieldName), FieldLabelInfo)
        End Function
        Friend Function GetFieldLabel(ByVal name As String) As FieldLabelInfo
            Return CType(Me.GetItem(_fieldLabels, name), FieldLabelInfo)
        End Function
        Friend Function GetFieldLabel(ByVal index As Long) As FieldLabelInfo
            Return CType(Me.GetItem(_fieldLabels, index), FieldLabelInfo)
        End Function

        ''' <summary>
        ''' Returns the first label whose Index equals index, including labels pending deletion.
        ''' </summary>
        Friend Function GetFieldLabelByIndex(ByVal index As Long) As FieldLabelInfo
            Dim item As FieldLabelInfo
            For Each item In Me._fieldLabels
                If item.Index = index Then
                    Return item
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same exact-Index search over field values, also without skipping deleted ones.
        ''' </summary>
        Friend Function GetFieldValueByIndex(ByVal index As Long) As FieldValueInfo
            Dim item As FieldValueInfo
            For Each item In Me._fieldValues
                If item.Index = index Then
                    Return item
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Matches name and format together, so equal names under different formats are separate
        ''' filters.
        ''' </summary>
        Friend Function GetFilter(ByVal name As String, ByVal format As FilterInfo.FilterFormatType) As FilterInfo
            Dim item As FilterInfo
            For Each item In Me._filters
                If item.Format = format AndAlso item.Name = name Then
                    Return item
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Key used by both CreateFilter methods; all three parts must match exactly.
        ''' </summary>
        Friend Function GetFilter(ByVal tableAlias As String, ByVal fieldName As String, ByVal format As FilterInfo.FilterFormatType) As FilterInfo
            Dim item As FilterInfo
            For Each item In Me._filters
                If item.Format = format AndAlso item.TableAlias = tableAlias AndAlso item.FieldName = fieldName Then
                    Return item
                End If
            Next
            Return Nothing
        End Function
        Friend Function GetFilter(ByVal index As Long) As FilterInfo
            Return CType(Me.GetItem(_filters, index), FilterInfo)
        End Function

        ''' <summary>
        ''' Treats a missing list and an empty list alike, returning 0.
        ''' </summary>
        Friend Function GetFilterCount() As Integer
            If IsNothing(_filters) OrElse _filters.Count < 1 Then
                Return 0
            Else
                Return _filters.Count
            End If
        End Function

        ''' <summary>
        ''' Counts filters whose format is AboveTable by comparing the upper-cased enum member name
        ''' with "ABOVETABLE", so the count depends on that member keeping its name.
        ''' </summary>
        Friend Function GetTableFilterCount() As Integer
            Dim count As Integer
            Dim filter As FilterInfo
            For Each filter In _filters
                If String.Equals(StringUtils.InvariantUCase(filter.Format.ToString), "ABOVETABLE") Then
                    count += 1
                End If
            Next
            Return count
        End Function

        ''' <summary>
        ''' Empties the search list only. Counters and master dictionary entries are left as they
        ''' were.
        ''' </summary>
        Friend Sub DeleteSearch()
            If _searches.Count > 0 Then
                _searches.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Returns the live search list, not a copy.
        ''' </summary>
        Friend Function GetSearches() As ArrayList
            Return _searches
        End Function
        ''' <summary>
        ''' First search, or Nothing when there is none; the creators use this as the record's
        ''' single search.
        ''' </summary>
        Friend Function GetSearch() As SearchInfo

            If _searches.Count = 0 Then
                Return Nothing
            End If

            Return CType(_searches(0), SearchInfo)

        End Function
        ''' <summary>
        ''' Returns the first search that can cover fieldName: its alias is empty or equals
        ''' tableAlias, and its Fields array contains fieldName exactly.
        ''' </summary>
        Friend Function GetSearch(ByVal tableAlias As String, ByVal fieldName As String) As SearchInfo
            If _searches.Count = 0 Then
                Return Nothing
            End If

            Dim s As SearchInfo
            For Each s In _searches
                If s.TableAlias = "" OrElse s.TableAlias = tableAlias Then
                    If Array.IndexOf(s.Fields, fieldName) >= 0 Then
                        Return s
                    End If
                End If
            Next
            Return Nothing
        End Function

        Friend Function GetSearch(ByVal name As String) As SearchInfo
            If _searches.Count = 0 Then
                Return Nothing
            End If
            Return CType(_searches(0), SearchInfo)
        End Function
        Friend Function GetSearch(ByVal index As Long) As SearchInfo
            Return CType(Me.GetItem(_searches, index), SearchInfo)
        End Function
        ''' <summary>
        ''' First button with the given action, matching the one-per-action rule the creators keep.
        ''' </summary>
        Friend Function GetButton(ByVal buttonActionType As PanelTemplate.ButtonActionTypes) As ButtonInfo
            Dim item As BaseInfo
            For Each item In Me._buttons
                Dim button As ButtonInfo = CType(item, ButtonInfo)
                If button.ButtonActionType = buttonActionType Then
                    Return CType(item, ButtonInfo)
                End If
            Next
            Return Nothing
        End Function
        Friend Function GetButton(ByVal tableAlias As String, ByVal fieldName As String) As ButtonInfo
            Return CType(Me.GetItem(_buttons, Me.Name), ButtonInfo)
        End Function
        Friend Function GetButton(ByVal name As String) As ButtonInfo
            Return CType(Me.GetItem(_buttons, name), ButtonInfo)
        End Function
        Friend Function GetButton(ByVal index As Long) As ButtonInfo
            Return CType(Me.GetItem(_buttons, index), ButtonInfo)
        End Function

        Friend Function GetPageTotal(ByVal tableAlias As String, ByVal fieldName As String) As PageTotalInfo
            Return CType(Me.GetItem(_pageTotals, tableAlias, fieldName), PageTotalInfo)
        End Function
        Friend Function GetPageTotal(ByVal name As String) As PageTotalInfo
            Return CType(Me.GetItem(_pageTotals, name), PageTotalInfo)
        End Function
        Friend Function GetPageTotal(ByVal index As Long) As PageTotalInfo
            Return CType(Me.GetItem(_pageTotals, index), PageTotalInfo)
        End Function
        Friend Function GetGrandTotal(ByVal tableAlias As String, ByVal fieldName As String) As GrandTotalInfo
            Return CType(Me.GetItem(_grandTotals, tableAlias, fieldName), GrandTotalInfo)
        End Function
        Friend Function GetGrandTotal(ByVal name As String) As GrandTotalInfo
            Return CType(Me.GetItem(_grandTotals, name), GrandTotalInfo)
        End Function
        Friend Function GetGrandTotal(ByVal index As Long) As GrandTotalInfo
            Return CType(Me.GetItem(_grandTotals, index), GrandTotalInfo)
        End Function

        ''' <summary>
        ''' First child table whose ForeignKeyName matches, which is the key both CreateChildTable
        ''' methods use.
        ''' </summary>
        Friend Function GetChildTable(ByVal foreignKeyName As String) As ChildTableInfo
            Dim item As ChildTableInfo
            For Each item In Me._childTables
                If item.ForeignKeyName = foreignKeyName Then
                    Return item
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Counts every child table, whatever its pending action.
        ''' </summary>
        Friend Function GetChildTableCount() As Integer
            Return _childTables.Count
        End Function
        Friend Function GetChildTable(ByVal index As Long) As ChildTableInfo
            Return CType(Me.GetItem(_childTables, index), ChildTableInfo)
        End Function

#End Region

#Region "Need data related operations"
        ''' <summary>
        ''' True when any field value is pending creation, meaning fields still have to be added to
        ''' the panel.
        ''' </summary>
        Friend ReadOnly Property NeedToAddFields() As Boolean
            Get
                Dim item As BaseDataInfo
                For Each item In Me._fieldValues
                    If item.GetActionType() = ActionType.Create Then
                        Return True
                    End If
                Next
                Return False

            End Get
        End Property
        ''' <summary>
        ''' True when any field value carries ForceBinding, which the Convert methods set on every
        ''' item they rebind.
        ''' </summary>
        Friend ReadOnly Property NeedToBindFields() As Boolean
            Get
                Dim item As BaseDataInfo
                For Each item In Me._fieldValues
                    If item.ForceBinding Then
                        Return True
                    End If
                Next
                Return False

            End Get
        End Property
        ''' <summary>
        ''' True when any button is pending creation.
        ''' </summary>
        Friend ReadOnly Property NeedToAddButtons() As Boolean
            Get
                Dim item As BaseInfo
                For Each item In Me._buttons
                    If item.GetActionType() = ActionType.Create Then
                        Return True
                    End If
                Next
                Return False

            End Get
        End Property
        ''' <summary>
        ''' True when a filter of the given format is pending creation; filters of other formats are
        ''' ignored.
        ''' </summary>
        Friend ReadOnly Property NeedToAddFilters(ByVal format As FilterInfo.FilterFormatType) As Boolean
            Get
                Dim item As FilterInfo
                For Each item In Me._filters
                    If item.GetActionType() = ActionType.Create AndAlso item.Format = format Then
                        Return True
                    End If
                Next
                Return False

            End Get
        End Property
        ''' <summary>
        ''' Only filters pending deletion that came from another filter count, with the same
        ''' FromFilter name rule as FilterDeletionRequiresPanelRebuild.
        ''' </summary>
        Friend ReadOnly Property NeedToDeleteFilters() As Boolean
            Get
                Dim item As FilterInfo
                For Each item In Me._filters
                    If item.GetActionType() = ActionType.Delete Then
                        'only if it is greater than zero then it a noAction / nothing to delete
                        If (item.FromFilterName <> "") OrElse (item.Name.IndexOf("FromFilter") > 0) Then
                            Return True
                        End If
                    End If
                Next
                Return False

            End Get
        End Property
        ''' <summary>
        ''' True when any search is pending creation.
        ''' </summary>
        Friend ReadOnly Property NeedToAddSearches() As Boolean
            Get
                Dim item As BaseDataInfo
                For Each item In Me._searches
                    If item.GetActionType() = ActionType.Create Then
                        Return True
                    End If
                Next
                Return False

            End Get
        End Property

        ''' <summary>
        ''' True when any page total is pending creation.
        ''' </summary>
        Friend ReadOnly Property NeedToAddPageTotals() As Boolean
            Get
                Dim item As BaseInfo
                For Each item In Me._pageTotals
                    If item.GetActionType() = ActionType.Create Then
                        Return True
                    End If
                Next
                Return False

            End Get
        End Property

        ''' <summary>
        ''' True when any grand total is pending creation.
        ''' </summary>
        Friend ReadOnly Property NeedToAddGrandTotals() As Boolean
            Get
                Dim item As BaseInfo
                For Each item In Me._grandTotals
                    If item.GetActionType() = ActionType.Create Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

#End Region

#Region "Getting arrays for interest of objects"

        ''' <summary>
        ''' These functions return the record's own lists, so callers see later changes and their
        ''' edits land in the record.
        ''' </summary>
        Friend Function GetFieldLabelsArray() As ArrayList
            Return _fieldLabels
        End Function

        Friend Function GetFieldValuesArray() As ArrayList
            Return _fieldValues
        End Function

        Friend Function GetPageTotalsArray() As ArrayList
            Return _pageTotals
        End Function
        Friend Function GetGrandTotalsArray() As ArrayList
            Return _grandTotals
        End Function
        Friend Function GetChildTablesArray() As ArrayList
            Return _childTables
        End Function
        Friend Function GetButtonsArray() As ArrayList
            Return _buttons
        End Function
        Friend Function GetFiltersArray() As ArrayList
            Return _filters
        End Function
#End Region
    End Class
End Namespace
