Imports GalvaVik.Parser

''' <summary>
''' Tells the layout editor how a data layout is laid out: its row sections in order, the
''' header text of each, the attributes new rows and cells take, and the prototype to start from
''' when the layout is empty. The sections are those of the layout's rows; an empty layout of a
''' table panel has a header and a body, any other one section of untyped rows (None).
''' </summary>
Public Class BaseLayout

    Public Enum LayoutLocationType
        None = 0
        SingleRecordPanel
        TablePanel
        WorkflowData
    End Enum

    Private _dataLayout As DataLayout
    Private _parentDataLayout As DataLayout
    Private ReadOnly _location As LayoutLocationType
    Private ReadOnly _deviceSize As Cdf.Constants.DeviceSizeEnum
    Private _isMaster As Boolean

    Public Sub New(ByVal dataLayout As DataLayout, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
        Me.New(dataLayout, LayoutLocationType.None, deviceSize)
    End Sub

    Public Sub New(ByVal dataLayout As DataLayout, ByVal location As LayoutLocationType, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
        _dataLayout = dataLayout
        _location = location
        _deviceSize = deviceSize
    End Sub

    Public Property DataLayout() As DataLayout
        Get
            Return _dataLayout
        End Get
        Set(ByVal value As DataLayout)
            _dataLayout = value
        End Set
    End Property

    ''' <summary>The layout that holds this one, for look-ups.</summary>
    Public Property ParentDataLayout() As DataLayout
        Get
            Return _parentDataLayout
        End Get
        Set(ByVal value As DataLayout)
            _parentDataLayout = value
        End Set
    End Property

    Public ReadOnly Property LayoutLocation() As LayoutLocationType
        Get
            Return _location
        End Get
    End Property

    ''' <summary>True for a layout of a master page.</summary>
    Public Property IsMaster() As Boolean
        Get
            Return _isMaster
        End Get
        Set(ByVal value As Boolean)
            _isMaster = value
        End Set
    End Property

    ''' <summary>
    ''' The names of the toolbox tabs whose objects can be dropped into this layout, in the order
    ''' the block editor shows them, no two with the same text. A master page takes headers,
    ''' footers, menus and other controls. A panel's search and filter section takes filters and
    ''' filter buttons, its button section buttons, its page buttons section page buttons. A page
    ''' outside any panel takes panels (reports and forms), headers, footers and menus; a record or
    ''' table panel takes its fields, panels and charts, a table panel also column filters and row
    ''' buttons; a workflow's data panel fields and page buttons. Every layout but a master's ends
    ''' with other controls.
    ''' </summary>
    Public Overridable ReadOnly Property TabsList() As ArrayList
        Get
            Dim tabs As New ArrayList
            If _isMaster Then
                tabs.Add("Header, Footer && Menu")
                tabs.Add("ASPX && Other Controls")
                Return tabs
            End If
            Dim type As LayoutType = LayoutType.Unspecified
            If Not _dataLayout Is Nothing Then type = _dataLayout.Type
            Select Case type
                Case LayoutType.SearchAndFilterSection
                    tabs.AddRange(New String() {"Filters", "FilterButtons"})
                Case LayoutType.ButtonSection
                    tabs.Add("Buttons")
                Case LayoutType.PageButtonsLayout
                    tabs.Add("PageButtons")
                Case Else
                    Select Case _location
                        Case LayoutLocationType.None
                            tabs.AddRange(New String() {"Reports && Forms", "Header, Footer && Menu"})
                        Case LayoutLocationType.SingleRecordPanel
                            tabs.AddRange(New String() {"Fields, Labels, Sums && Counts", "Reports && Forms", "Charts"})
                        Case LayoutLocationType.TablePanel
                            tabs.AddRange(New String() {"Fields, Labels, Sums && Counts", "AboveColumnFilters", "RowButtons", "Reports && Forms", "Charts"})
                        Case LayoutLocationType.WorkflowData
                            tabs.AddRange(New String() {"Fields, Labels, Sums && Counts", "PageButtons"})
                    End Select
            End Select
            tabs.Add("ASPX && Other Controls")
            Return tabs
        End Get
    End Property

    Public Overridable ReadOnly Property RowSections() As RowSectionType()
        Get
            Dim list As New List(Of RowSectionType)
            If Not _dataLayout Is Nothing AndAlso Not _dataLayout.Row Is Nothing Then
                For Each r As RowControl In _dataLayout.Row
                    If Not list.Contains(r.Type) Then list.Add(r.Type)
                Next
            End If
            If list.Count = 0 Then
                If _location = LayoutLocationType.TablePanel Then list.Add(RowSectionType.HEADER)
                list.Add(RowSectionType.None)
            End If
            Return list.ToArray()
        End Get
    End Property

    ''' <summary>A layout with several sections heads each with its name; a single section has no header.</summary>
    Public Overridable Function GetSectionHeaderText(ByVal sectionType As RowSectionType, ByVal layout As DataLayout) As String
        If RowSections.Length <= 1 Then Return ""
        Return sectionType.ToString()
    End Function

    ''' <summary>The attributes of the section's first row in the layout, copied.</summary>
    Public Overridable Function GetRowAttribute(ByVal sectionType As RowSectionType) As AttributeType()
        If Not _dataLayout Is Nothing Then
            Dim rows() As RowControl = _dataLayout.GetRowsByType(sectionType)
            If rows.Length > 0 Then Return rows(0).ClonnedAttributes()
        End If
        Return New AttributeType() {}
    End Function

    ''' <summary>The attributes of the cell over column columnIndex in the section's first row, copied.</summary>
    Public Overridable Function GetCellAttribute(ByVal columnIndex As Integer, ByVal sectionType As RowSectionType) As AttributeType()
        If Not _dataLayout Is Nothing Then
            Dim rows() As RowControl = _dataLayout.GetRowsByType(sectionType)
            If rows.Length > 0 AndAlso Not rows(0).Cell Is Nothing Then
                Dim col As Integer = 0
                For Each cell As ColumnControl In rows(0).Cell
                    If columnIndex < col + cell.CellSpan Then
                        Dim attrs() As AttributeType = AttributeType.Clone(cell.CellAttributes)
                        AttributeType.RemoveAttribute(attrs, "colspan")
                        AttributeType.RemoveAttribute(attrs, "rowspan")
                        Return attrs
                    End If
                    col += cell.CellSpan
                Next
            End If
        End If
        Return New AttributeType() {}
    End Function

    Public Overridable Function GetDefaultSelectedColumnIndex() As Integer
        Return 0
    End Function

    ''' <summary>The layout to start from: this one's name, type and texts with one empty cell per section.</summary>
    Public Overridable Function GetPrototype() As DataLayout
        Dim proto As New DataLayout
        If Not _dataLayout Is Nothing Then
            proto.Name = _dataLayout.Name
            proto.Type = _dataLayout.Type
            proto.PanelControlName = _dataLayout.PanelControlName
            proto.Prolog = _dataLayout.Prolog
            proto.Epilog = _dataLayout.Epilog
        End If
        Dim rows As New List(Of RowControl)
        For Each section As RowSectionType In RowSections
            Dim r As New RowControl
            r.Type = section
            r.RowAttributes = GetRowAttribute(section)
            Dim c As New ColumnControl
            c.CellAttributes = GetCellAttribute(0, section)
            r.Cell = New ColumnControl() {c}
            rows.Add(r)
        Next
        proto.Row = rows.ToArray()
        Return proto
    End Function
End Class
