' Describes one above-the-column filter that can be dragged from the designer's tree into a page
' layout, and turns its filter style into control names and GEN tag prototypes. The style string
' given at construction ("DropDownList", "ListBox", "TextBox", "OrderSort" or "ShowFilter")
' decides three things: which names the constructors derive, which names Names reports and which
' tags GetGenTagPrototype emits. A FiltersPayload, when present, carries the target table and
' joins. CanDrop reads the current page and layout from the main form instance before falling back
' on the flag given at construction, and Clone rebuilds the object through the first constructor.
Option Strict Off
Option Explicit On
Namespace DesignerUI
Partial Class AboveColumnFiltersTreeObject
    Inherits DragNDropObject

#Region "Constructors"

    ''' <summary>
    ''' When a payload is given, the table name and code name come from its target table and the
    ''' tableName and tableCodeName arguments are ignored. Without a payload those arguments are
    ''' used and the payload stays Nothing.
    ''' </summary>
    Public Sub New(ByVal pl As BlockEditor.FiltersPayload, ByVal tableAliasName As String, ByVal tableName As String, ByVal tableCodeName As String, ByVal filterName As String, ByVal fieldName As String, ByVal filterType As String, Optional ByVal canDrop As Boolean = False)
        If Not IsNothing(pl) Then
            _pPayload = pl
            _tableName = pl.TargetTable.TableName
            _tableCodename = pl.TargetTable.TableCodeName
        Else
            _tableName = tableName
            _tableCodename = tableCodeName
        End If

        _tableAliasName = tableAliasName
        _fieldName = fieldName
        _name = filterName
        _filterStyle = filterType
        _canDrop = canDrop

        ' Derived names go through the Name property, so an empty filterName falls back to the
        ' field name. For example, with filterName "" and fieldName "Qty" as a DropDownList, Name
        ' becomes "Qty" and FilterName is GetVbName("Qty") & "Filter". Styles not listed here
        ' leave every derived name unset.
        Select Case _filterStyle
            Case "DropDownList"
                FilterName = BaseClasses.Data.BaseColumn.GetVbName(Name) & "Filter"
                ButtonName = "FilterButton"
            Case "ListBox"
                FilterName = BaseClasses.Data.BaseColumn.GetVbName(Name) & "Filter"
                ButtonName = "FilterButton"
            ' OrderSort ignores filterName and uses the fixed names OrderSort and SortByLabel. The
            ' label takes the DateRangeLabelName slot, which GetGenTagPrototype emits as a
            ' GEN:LABEL.
            Case "OrderSort"
                _name = "OrderSort"
                _filterStyle = FilterStyle
                _canDrop = canDrop
                Me.DateRangeLabelName = "SortByLabel"
                Me.FilterName = "OrderSort"
                ButtonName = "FilterButton"
            Case "TextBox"
                FilterName = BaseClasses.Data.BaseColumn.GetVbName(Name) & "FromFilter"
                FilterToName = BaseClasses.Data.BaseColumn.GetVbName(Name) & "ToFilter"
                ' The range label is named after the field, not the filter name, so two range
                ' filters on the same field get the same label name.
                DateRangeLabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "RangeFilterText"
                ButtonName = "FilterButton"
            ' ShowFilter keeps filterName exactly as given, without GetVbName, and sets no button
            ' name.
            Case "ShowFilter"
                Me.FilterName = filterName
        End Select

    End Sub


    ''' <summary>
    ''' Builds a new FiltersPayload from the join list, field and table definition rather than
    ''' reading names from one, so the given tableName and tableCodeName are kept. Its Select
    ''' handles only DropDownList, ListBox and TextBox; any other style leaves FilterName and
    ''' ButtonName Nothing.
    ''' </summary>
    Public Sub New(ByVal joinList As List(Of BlockEditor.Join), ByVal tableAliasName As String, ByVal table As GalvaVik.Designer.SchemaManagement.XmlTableDefinition, ByVal tableName As String, ByVal tableCodeName As String, ByVal filterName As String, ByVal fieldName As String, ByVal filterType As String, ByVal canDrop As Boolean)

        _canDrop = canDrop
        _fieldName = fieldName
        _tableName = tableName
        _tableCodename = tableCodeName
        _tableAliasName = tableAliasName
        _name = filterName
        _filterStyle = filterType

        _pPayload = New BlockEditor.FiltersPayload()
        _pPayload.AddJoinList(joinList)
        _pPayload.TargetField = fieldName
        _pPayload.TargetTable = table

        Select Case _filterStyle

            Case "DropDownList"
                Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Name) & "Filter"
                ButtonName = "FilterButton"
            Case "ListBox"
                Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Name) & "Filter"
                ButtonName = "FilterButton"
            Case "TextBox"
                Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Name) & "FromFilter"
                FilterToName = BaseClasses.Data.BaseColumn.GetVbName(Name) & "ToFilter"
                DateRangeLabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "RangeFilterText"
                ButtonName = "FilterButton"
        End Select

    End Sub


#End Region

#Region "Properties"


    Public Overrides ReadOnly Property TableName() As String
        Get
            Return _tableName
        End Get
    End Property
    ''' <summary>
    ''' The code name of the table
    ''' </summary>
    ''' <returns>
    ''' _tableCodename
    ''' </returns>
    Friend ReadOnly Property TableCodename() As String
        Get
            Return _tableCodename
        End Get
    End Property


    Friend ReadOnly Property FilterStyle() As String
        Get
            Return _filterStyle
        End Get
    End Property

    ''' <summary>
    ''' Reading Name while it is Nothing or blank stores FieldName into _name, so the fallback
    ''' persists after the first read.
    ''' </summary>
    Friend Property Name() As String
        Get
            If _name Is Nothing OrElse _name.Trim = "" Then
                _name = FieldName
            End If
            Return _name
        End Get

        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Lists the control names the filter adds to the page, in the same order as its tags; for
    ''' TextBox that is from filter, range label, to filter and button. DropDownList and ShowFilter
    ''' give only FilterName, while OrderSort and unknown styles give Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Names() As String()
        Get
            If _filterStyle = "TextBox" Then
                Return New String() {FilterName, DateRangeLabelName, FilterToName, ButtonName}
            ElseIf _filterStyle = "DropDownList" Then
                Return New String() {FilterName}
            ElseIf _filterStyle = "ListBox" Then
                Return New String() {FilterName, ButtonName}
            ElseIf _filterStyle = "ShowFilter" Then
                Return New String() {FilterName}
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Refuses any drop inside an item template. For blank-panel layouts this is judged by the
    ''' page-wide check, and otherwise by the given section of the current layout. A ShowFilter is
    ''' also refused when the current panel already has a show-selected-filter group in the
    ''' component definition, so a second one cannot be dropped there. In all other cases the
    ''' constructor's canDrop flag decides.
    ''' </summary>
    Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
        Dim myMainForm As GalvaVik.DesignerUI.Main.MainForm = GalvaVik.DesignerUI.Main.MainForm.Instance
        Dim pPage As DesignAndPreviewPage = myMainForm.CurrentDesignAndPreviewPage
        Dim dataLayout As Designer.DataLayout = pPage.blockEditor.CurrentDataLayout
        Dim insideitemTemplate As Boolean
        If dataLayout.Type = Designer.LayoutType.Blank_Panel_Layout Then
            insideitemTemplate = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
        Else
            insideitemTemplate = pPage.GetInsideitemTemplateOfCurrentLayout(sectionName)
        End If
        If insideitemTemplate = True Then
            Return False
        End If
        If Me.FilterStyle = "ShowFilter" Then
            Dim paneltable As String = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName
            Dim c As GalvaVik.Designer.Cdf.ComponentDefinition = GalvaVik.DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
            Dim pg As GalvaVik.Designer.Cdf.ComponentAttributeGroup = c.GetShowSelectedFilter(paneltable)
            If IsNothing(pg) = False Then
                Return False
            End If
        End If
        Return Me._canDrop
    End Function


    Public Overrides ReadOnly Property ObjectType() As String
        Get
            Return "AboveColumnFilters"
        End Get
    End Property

    ''' <summary>
    ''' Each style yields one string holding all its tags, separated by spaces. TextBox places the
    ''' range label's GEN:TEXT, wrapped in a span with class rft, between the from and to filters.
    ''' Unknown styles give a single empty string.
    ''' </summary>
    Public Overrides ReadOnly Property GetGenTagPrototype() As String()
        Get
            Select Case _filterStyle
                Case "DropDownList"

                    Return New String() {"<GEN:FIELDFILTER NAME=""" + FilterName + """ /> "}
                Case "OrderSort"

                    Return New String() {"<GEN:LABEL NAME=""" + DateRangeLabelName + """/> " + "<GEN:ORDERSORT NAME=""" + FilterName + """/> "}
                Case "ListBox"
                    Return New String() {"<GEN:FIELDFILTER NAME=""" + FilterName + """ /> " + "<GEN:BUTTON NAME=""" + ButtonName + """/>"}
                Case "TextBox"
                    Return New String() {"<GEN:FIELDFILTER NAME=""" + FilterName + """ /> " + "<span class=""rft""><GEN:TEXT NAME=""" + DateRangeLabelName + """ /></span> " + "<GEN:FIELDFILTER NAME=""" + FilterToName + """ /> " + "<GEN:BUTTON NAME=""" + ButtonName + """/>"}
                Case "ShowFilter"
                    Return New String() {"<GEN:SELECTION NAME=""" + FilterName + """ />"}
                Case Else
                    Return New String() {""}
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Accessor for the filter control name to be used in the gen tag for this tree object
    ''' </summary>
    ''' <returns>The name</returns>
    ''' <remarks>Should either be FilterName or FilterName_From or FilterName_From If Daterange</remarks>
    Friend Property FilterName() As String
        Get
            Return _filterName
        End Get
        Set(ByVal Value As String)
            _filterName = Value
        End Set
    End Property
    ''' <summary>
    ''' Accessor for the gen tag name to be used in the <GEN:BUTTON> tag
    ''' </summary>
    ''' <returns>The GEN:BUTTON name</returns>
    Friend Property ButtonName() As String
        Get
            Return _buttonName
        End Get
        Set(ByVal Value As String)
            _buttonName = Value
        End Set
    End Property
    Private _dateRangeLableName As String = ""
    ''' <summary>
    ''' Accessor for the gen tag name 
    ''' </summary>
    Friend Property DateRangeLabelName() As String
        Get
            Return _dateRangeLableName
        End Get
        Set(ByVal Value As String)
            _dateRangeLableName = Value
        End Set
    End Property
    Private _filterToName As String = ""
    ''' <summary>
    ''' Accessor for the to filter control name to be used in the gen tag for this tree object
    ''' </summary>
    ''' <returns>The name</returns>
    ''' <remarks>
    ''' Only used for DateRanges
    ''' </remarks>
    Friend Property FilterToName() As String
        Get
            Return _filterToName
        End Get
        Set(ByVal Value As String)
            _filterToName = Value
        End Set
    End Property
    ''' <summary>
    ''' A missing or blank field name returns the literal "FieldName", which Name then copies into
    ''' _name, so derived control names are built from that text.
    ''' </summary>
    Public Overrides ReadOnly Property FieldName() As String
        Get
            If _fieldName Is Nothing OrElse _fieldName.Trim = "" Then
                Return "FieldName"
            Else
                Return _fieldName
            End If
        End Get
    End Property
    Friend Property DatabaseTable() As GalvaVik.Designer.DatabaseTable
        Get
            Return _databaseTable
        End Get
        Set(ByVal Value As GalvaVik.Designer.DatabaseTable)
            _databaseTable = Value
        End Set
    End Property
    Private _pPayload As BlockEditor.FiltersPayload = Nothing

    Public Property Payload() As BlockEditor.FiltersPayload
        Get
            Return _pPayload
        End Get
        Set(ByVal Value As BlockEditor.FiltersPayload)
            _pPayload = Value
        End Set
    End Property
    Public Overrides ReadOnly Property TableAliasName() As String
        Get
            Return _tableAliasName
        End Get
    End Property

#End Region

    ''' <summary>
    ''' ShowFilter and OrderSort clones get no payload, so they keep this object's table names. The
    ''' others get a cloned payload, and the constructor reads table name and code name again from
    ''' its target table. The clone re-derives its control names from Name and the style. Names set
    ''' later through FilterName, ButtonName, DateRangeLabelName or FilterToName are therefore not
    ''' carried over, and neither is DatabaseTable.
    ''' </summary>
    Friend Function Clone() As AboveColumnFiltersTreeObject
        Dim returnTreeObject As AboveColumnFiltersTreeObject
        Select Case _filterStyle
            Case "ShowFilter"
                returnTreeObject = New AboveColumnFiltersTreeObject(Nothing, Me.TableAliasName, Me.TableName, Me.TableCodename, Me.Name, Me.FieldName, _filterStyle, _canDrop)

            Case "OrderSort"
                returnTreeObject = New AboveColumnFiltersTreeObject(Nothing, Me.TableAliasName, Me.TableName, Me.TableCodename, Me.Name, Me.FieldName, _filterStyle, _canDrop)
            Case Else
                returnTreeObject = New AboveColumnFiltersTreeObject(_pPayload.Clone, Me.TableAliasName, Me.TableName, Me.TableCodename, Me.Name, Me.FieldName, _filterStyle, _canDrop)
        End Select


        Return returnTreeObject
    End Function
#Region "Private Members"
    Private _tableCodename As String
    Private _name As String
    Private _filterStyle As String
    Private _filterName As String
    Private _canDrop As Boolean
    Private _buttonName As String
    Private _fieldName As String
    Private _tableName As String
    Private _tableAliasName As String
    Private _databaseTable As GalvaVik.Designer.DatabaseTable
#End Region
End Class

End Namespace
