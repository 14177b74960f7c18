' Declares the layout designer control's state: string layout-type identifiers, drag-and-drop
' tracking, the loaded layout document and page, the selected table and fields, twelve event-bound
' tab pages, and status flags. Nested classes model charts. A ChartJoin links a primary table
' field to a foreign one, while the aggregate, grouping and full chart definition each carry a
' list of join lists plus a table and field. PageTemplateNames gathers template and control type
' identifiers as string constants.
Namespace DesignerUI

    Partial Friend Class LayoutDesignerControl

        ''' <summary>
        ''' Each value equals the constant's name without the Type prefix; changing a value changes
        ''' the identifier text while code using the constant still compiles.
        ''' </summary>
        Friend Const TypeShowRecord As String = "ShowRecord"
        Friend Const TypeShowTable As String = "ShowTable"
        Friend Const TypeEditRecord As String = "EditRecord"
        Friend Const TypeEditTable As String = "EditTable"
        Friend Const TypeButton As String = "Button"
        Friend Const TypePageButton As String = "PageButton"
        Friend Const TypePagination As String = "Pagination"
        Friend Const TypeThirdParty As String = "ThirdParty"
        Friend Const TypeRowSelectCheckbox As String = "RowSelectCheckbox"
        Friend Const TypeSelectAllCheckbox As String = "SelectAllCheckbox"
        Friend Const TypeGoButton As String = "GoButton"
        Friend Const TypeBlankPanelWithoutHeader As String = "BlankPanelWithoutHeader"
        Friend Const TypeBlankPanelWithHeader As String = "BlankPanelWithHeader"
        Friend Const TypeTabWithBlankPanel As String = "TabWithBlankPanel"

        ''' <summary>
        ''' An untyped ArrayList, so dragged items come back as Object and need casting.
        ''' </summary>
        Friend _draggedItems As System.Collections.ArrayList
        Friend _isDragging As Boolean
        Friend _mouseIsDown As Boolean
        ''' <summary>
        ''' Hit-test result of the DataGridView type, which records the row, column and hit type at
        ''' a point.
        ''' </summary>
        Friend _hitTestInfo As System.Windows.Forms.DataGridView.HitTestInfo
        Friend _dragBoxFromMouseDown As System.Drawing.Rectangle
        Friend _layoutType As GalvaVik.Designer.LayoutType
        Friend _selectedName As String
        Friend _layoutName As String
        Friend _pageName As String
        Friend _tableName As String
        Friend _sourceFileName As String
        ''' <summary>
        ''' Shared, so one value covers every LayoutDesignerControl instance; the same holds for
        ''' _lastSelectedFolder and _showWizard below.
        ''' </summary>
        Friend Shared _isInitialized As Boolean
        Friend _layoutDocument As GalvaVik.Designer.LayoutDocument
        Friend _pageInfo As GalvaVik.Designer.W.PageInfo
        ''' <summary>
        ''' Array of layout items; unlike the ArrayList fields, its element type is fixed.
        ''' </summary>
        Friend _layoutItems As GalvaVik.Designer.LayoutItem()
        ''' <summary>
        ''' Hashtable keys and values are Object, so lookups need casts, and a missing key yields
        ''' Nothing rather than an exception.
        ''' </summary>
        Friend _layoutMap As System.Collections.Hashtable
        Friend _panelLayoutHelper As PanelLayoutHelper
        Friend _layoutGenerator As LayoutGenerator
        Friend _tableList As System.Collections.ArrayList
        Friend _isDirty As Boolean
        Friend _databaseConnection As BaseClasses.Configuration.DatabaseConnection
        Friend _connectionName As String
        Friend _selectedTable As GalvaVik.Designer.W.TableInfo
        Friend _selectedTableName As String
        Friend _selectedFields As System.Collections.ArrayList
        Friend Shared _lastSelectedFolder As String
        Friend _currentFolder As String
        Friend _dataLayout As GalvaVik.Designer.DataLayout
        Friend _panelName As String
        Friend _panelMap As System.Collections.Hashtable
        Friend _panelControl As GalvaVik.Designer.PanelControl
        ''' <summary>
        ''' WithEvents tab pages let Handles clauses bind their events; assigning a new page to one
        ''' of these fields unhooks the handlers from the old page and hooks them to the new one.
        ''' </summary>
        Friend WithEvents FTab As FieldsTabPage
        Friend WithEvents FBTab As FieldButtonsTabPage
        Friend WithEvents PTab As PanelsTabPage
        Friend WithEvents GTab As GridTabPage
        Friend WithEvents VTab As ViewTabPage
        Friend WithEvents Ntab As NavigationTabPage
        Friend WithEvents FilterTab As FilterTabPage
        Friend WithEvents BTab As ButtonsTabPage
        Friend WithEvents RTab As RecordsTabPage
        Friend WithEvents AboveFilterTab As AboveFilterTabPage
        Friend WithEvents PBTab As PageButtonsTabPage
        Friend WithEvents CTab As ChartTabPage
        ''' <summary>
        ''' These status flags default to False until set.
        ''' </summary>
        Friend _isLoading As Boolean
        Friend _isRefreshing As Boolean
        Friend Shared _showWizard As Boolean
        Friend _isChart As Boolean
        Friend _isTab As Boolean
        Friend _isCancelled As Boolean

        ''' <summary>
        ''' One join step: the primary table and field match the foreign table and field, with a
        ''' display field and caption alongside.
        ''' </summary>
        Friend Class ChartJoin
            Friend PrimaryTable As GalvaVik.Designer.W.TableInfo
            Friend PrimaryField As String
            Friend ForeignTable As GalvaVik.Designer.W.TableInfo
            Friend ForeignField As String
            Friend DisplayField As String
            Friend Caption As String
        End Class

        Friend Class ChartAggregate
            ''' <summary>
            ''' A list of join lists, so several join chains can be held, each keeping its joins in
            ''' order.
            ''' </summary>
            Friend Joins As System.Collections.Generic.List(Of System.Collections.Generic.List(Of LayoutDesignerControl.ChartJoin))
            Friend Table As GalvaVik.Designer.W.TableInfo
            Friend FieldName As String
            Friend Action As LayoutDesignerControl.ChartAggregate.Actions
            Friend Index As Integer

            ''' <summary>
            ''' Values count from zero: Sum 0, Count 1, Average 2, Min 3, Max 4.
            ''' </summary>
            Friend Enum Actions
                Sum
                Count
                Average
                Min
                Max
            End Enum
        End Class

        ''' <summary>
        ''' Same join, table, field and index shape as ChartAggregate, but with no aggregate action.
        ''' </summary>
        Friend Class ChartGrouping
            Friend Joins As System.Collections.Generic.List(Of System.Collections.Generic.List(Of LayoutDesignerControl.ChartJoin))
            Friend Table As GalvaVik.Designer.W.TableInfo
            Friend FieldName As String
            Friend Index As Integer
        End Class

        ''' <summary>
        ''' Reuses ChartAggregate.Actions for its Action, so changing that enum changes the choices
        ''' here as well; the category and value sides each name their own table and field.
        ''' </summary>
        Friend Class ChartDefinition
            Friend Joins As System.Collections.Generic.List(Of System.Collections.Generic.List(Of LayoutDesignerControl.ChartJoin))
            Friend CategoryTable As GalvaVik.Designer.W.TableInfo
            Friend CategoryField As String
            Friend ValueTable As GalvaVik.Designer.W.TableInfo
            Friend ValueField As String
            Friend SeriesIndex As Integer
            Friend ChartProperties As SpecialChartProperties
            Friend Action As LayoutDesignerControl.ChartAggregate.Actions
        End Class

        ''' <summary>
        ''' Each constant's value equals its name; thirty of them form fifteen Related and UnRelated
        ''' pairs, and BlankPanel, BlankFrame and PanelTitle stand alone.
        ''' </summary>
        Friend Class PageTemplateNames
            Friend Const ShowTableRelated As String = "ShowTableRelated"
            Friend Const EditTableRelated As String = "EditTableRelated"
            Friend Const AddTableRelated As String = "AddTableRelated"
            Friend Const ShowRecordRelated As String = "ShowRecordRelated"
            Friend Const EditRecordRelated As String = "EditRecordRelated"
            Friend Const ShowTableUnRelated As String = "ShowTableUnRelated"
            Friend Const EditTableUnRelated As String = "EditTableUnRelated"
            Friend Const AddTableUnRelated As String = "AddTableUnRelated"
            Friend Const ShowRecordUnRelated As String = "ShowRecordUnRelated"
            Friend Const EditRecordUnRelated As String = "EditRecordUnRelated"
            Friend Const SearchShowRecordUnRelated As String = "SearchShowRecordUnRelated"
            Friend Const SearchEditRecordUnRelated As String = "SearchEditRecordUnRelated"
            Friend Const SelectShowRecordUnRelated As String = "SelectShowRecordUnRelated"
            Friend Const SelectEditRecordUnRelated As String = "SelectEditRecordUnRelated"
            Friend Const SearchShowRecordRelated As String = "SearchShowRecordRelated"
            Friend Const SearchEditRecordRelated As String = "SearchEditRecordRelated"
            Friend Const SelectShowRecordRelated As String = "SelectShowRecordRelated"
            Friend Const SelectEditRecordRelated As String = "SelectEditRecordRelated"
            Friend Const AddRecordUnRelated As String = "AddRecordUnRelated"
            Friend Const AddRecordRelated As String = "AddRecordRelated"
            Friend Const EmailRecordUnRelated As String = "EmailRecordUnRelated"
            Friend Const EmailRecordRelated As String = "EmailRecordRelated"
            Friend Const PrintRecordUnRelated As String = "PrintRecordUnRelated"
            Friend Const PrintRecordRelated As String = "PrintRecordRelated"
            Friend Const EmailTableUnRelated As String = "EmailTableUnRelated"
            Friend Const EmailTableRelated As String = "EmailTableRelated"
            Friend Const PrintTableUnRelated As String = "PrintTableUnRelated"
            Friend Const PrintTableRelated As String = "PrintTableRelated"
            Friend Const WebReportUnRelated As String = "WebReportUnRelated"
            Friend Const WebReportRelated As String = "WebReportRelated"
            Friend Const BlankPanel As String = "BlankPanel"
            Friend Const BlankFrame As String = "BlankFrame"
            Friend Const PanelTitle As String = "PanelTitle"

            ''' <summary>
            ''' Nested inside PageTemplateNames, so it is reached as
            ''' LayoutDesignerControl.PageTemplateNames.ControlTypeNames; both values equal their
            ''' names.
            ''' </summary>
            Friend Class ControlTypeNames
                Friend Const TableControl As String = "TableControl"
                Friend Const RecordControl As String = "RecordControl"
            End Class
        End Class

    End Class

End Namespace
