' Holds one page layout as a tree that XmlSerializer can write and read: a DataLayout owns its
' RowControl array, each row owns its ColumnControl array, and table, row and cell attributes are
' AttributeType arrays edited only through AttributeType's shared helpers. Measure places the rows
' as an HTML table would, and the GetNumOfBlock methods use it to count grid rows or columns for
' the whole table, for one section or for one row. DataLayout copies itself by a round trip
' through XML, while RowControl and ColumnControl copy member by member. LayoutManager hands the
' layout to a BaseLayout, which the editor asks for sections and defaults.
Imports System.IO
Imports System.Xml.Serialization
Imports GalvaVik.Parser

''' <summary>Text kept before or after a layout's table (Prolog, Epilog).</summary>
<Serializable()> _
Public Class LayoutText
    Private _value As String = ""

    ''' <summary>
    ''' XmlText writes the string as the element's own content, as in
    ''' &lt;Prolog&gt;text&lt;/Prolog&gt;, not as a child element.
    ''' </summary>
    <XmlText()> _
    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property
End Class

''' <summary>
''' One layout of a page: an HTML table of rows and cells, each row in a section (RowSectionType),
''' each cell holding its markup in Value and its colspan/rowspan among its attributes.
''' </summary>
<Serializable()> _
Public Class DataLayout
    Private _name As String
    Private _type As LayoutType
    Private _panelControlName As String
    Private _prolog As LayoutText
    Private _epilog As LayoutText
    Private _tableAttributes() As AttributeType
    Private _row() As RowControl

    ''' <summary>
    ''' Name, Type and PanelControlName are written as attributes of the DataLayout element;
    ''' XmlSerializer writes the LayoutType value by its member name.
    ''' </summary>
    <XmlAttribute()> _
    Public Property Name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property Type() As LayoutType
        Get
            Return _type
        End Get
        Set(ByVal value As LayoutType)
            _type = value
        End Set
    End Property

    <XmlAttribute()> _
    Public Property PanelControlName() As String
        Get
            Return _panelControlName
        End Get
        Set(ByVal value As String)
            _panelControlName = value
        End Set
    End Property

    Public Property Prolog() As LayoutText
        Get
            Return _prolog
        End Get
        Set(ByVal value As LayoutText)
            _prolog = value
        End Set
    End Property

    Public Property Epilog() As LayoutText
        Get
            Return _epilog
        End Get
        Set(ByVal value As LayoutText)
            _epilog = value
        End Set
    End Property

    ''' <summary>
    ''' Written inside a TableAttributes element, with one Attribute element per entry.
    ''' </summary>
    <XmlArrayItem("Attribute")> _
    Public Property TableAttributes() As AttributeType()
        Get
            Return _tableAttributes
        End Get
        Set(ByVal value As AttributeType())
            _tableAttributes = value
        End Set
    End Property

    ''' <summary>
    ''' Rows are written as repeated Row elements with no wrapper, in array order; that order is the
    ''' table's row order that Measure walks.
    ''' </summary>
    <XmlElement("Row")> _
    Public Property Row() As RowControl()
        Get
            Return _row
        End Get
        Set(ByVal value As RowControl())
            _row = value
        End Set
    End Property

    Public Sub AddAttribute(ByVal name As String, ByVal value As String)
        AttributeType.AddOrUpdateAttribute(_tableAttributes, name, value)
    End Sub

    ''' <summary>Removes the table attribute name when its value is value (any case).</summary>
    Public Sub RemoveAttribute(ByVal name As String, ByVal value As String)
        ' The values compare without case, so with class="Grid" a call of ("class", "grid")
        ' removes it, while ("class", "List") leaves it in place.
        If String.Compare(AttributeType.GetAttributeValue(_tableAttributes, name), value, True) = 0 Then
            AttributeType.RemoveAttribute(_tableAttributes, name)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new array with the old rows first; a Nothing _row counts as empty. rows must not be
    ''' Nothing, because List.AddRange rejects it.
    ''' </summary>
    Public Sub AddRows(ByVal rows() As RowControl)
        Dim list As New List(Of RowControl)
        If Not _row Is Nothing Then list.AddRange(_row)
        list.AddRange(rows)
        _row = list.ToArray()
    End Sub

    ''' <summary>
    ''' Keeps table order and gives an empty array, never Nothing, when there are no rows or none in
    ''' the section; BaseLayout relies on this when it tests rows.Length.
    ''' </summary>
    Public Function GetRowsByType(ByVal sectionType As RowSectionType) As RowControl()
        Dim list As New List(Of RowControl)
        If Not _row Is Nothing Then
            For Each r As RowControl In _row
                If r.Type = sectionType Then list.Add(r)
            Next
        End If
        Return list.ToArray()
    End Function

    ''' <summary>
    ''' Lays the rows out as an HTML table does (each cell in the next free slot of its row,
    ''' rowspans reserving slots below) and returns the number of grid rows and columns used.
    ''' </summary>
    Private Shared Function Measure(ByVal rows() As RowControl) As System.Drawing.Size
        ' Holds every grid slot already used, keyed "row,col", including slots that rowspans from
        ' rows above reserve in later rows.
        Dim taken As New HashSet(Of String)
        Dim width As Integer = 0
        Dim height As Integer = 0
        If rows Is Nothing Then Return System.Drawing.Size.Empty
        For r As Integer = 0 To rows.Length - 1
            Dim c As Integer = 0
            ' A row counts toward the height even when it has no cells.
            height = Math.Max(height, r + 1)
            If rows(r).Cell Is Nothing Then Continue For
            For Each cell As ColumnControl In rows(r).Cell
                ' Moves past slots that a rowspan from above already holds, as HTML does. Example:
                ' row 0 has A with rowspan=2 and then B, and row 1 has C. A takes (0,0) and (1,0),
                ' B takes (0,1), and C skips (1,0) and lands at (1,1), so the result is 2 wide and
                ' 2 high.
                While taken.Contains(r & "," & c)
                    c += 1
                End While
                For i As Integer = r To r + cell.RowSpan - 1
                    For j As Integer = c To c + cell.CellSpan - 1
                        taken.Add(i & "," & j)
                    Next
                Next
                ' A rowspan that reaches past the last row still adds to the height, so one row
                ' with rowspan=3 measures 3 high.
                height = Math.Max(height, r + cell.RowSpan)
                c += cell.CellSpan
                width = Math.Max(width, c)
            Next
        Next
        Return New System.Drawing.Size(width, height)
    End Function

    ''' <summary>The number of grid rows the layout's table takes.</summary>
    Public Function GetNumOfBlockInRow() As Integer
        ' Measures all rows together, so a rowspan that crosses from one section into the next is
        ' counted.
        Return Measure(_row).Height
    End Function

    Public Function GetNumOfBlockInRowForSection(ByVal sectionType As RowSectionType) As Integer
        ' Measures the section's rows as if they were the whole table, so rowspans from rows of
        ' other sections are not taken into account.
        Return Measure(GetRowsByType(sectionType)).Height
    End Function

    ''' <summary>The number of grid columns of row, or of the whole table when row is Nothing.</summary>
    Public Function GetNumOfBlockInCol(ByVal row As RowControl) As Integer
        ' A single row is measured alone, so its width is the sum of its cells' colspans, for
        ' example 2 + 1 = 3, whatever rowspans from rows above would reserve.
        If row Is Nothing Then Return Measure(_row).Width
        Return Measure(New RowControl() {row}).Width
    End Function

    ''' <summary>A gallery row is one repeated item: its columns are the spans of its own cells.</summary>
    Public Function GetNumOfBlockInColForGallery(ByVal row As RowControl) As Integer
        ' Gives the same result as GetNumOfBlockInCol; a Nothing row gives the width of the whole
        ' table.
        Return GetNumOfBlockInCol(row)
    End Function

    Public Function GetXMLString() As String
        ' StringWriter reports UTF-16, so the XML declaration names utf-16 whatever encoding the
        ' text is later saved in.
        Dim writer As New StringWriter()
        Dim serializer As New XmlSerializer(GetType(DataLayout))
        serializer.Serialize(writer, Me)
        Return writer.ToString()
    End Function

    Public Shared Function FromXMLString(ByVal xml As String) As DataLayout
        Dim serializer As New XmlSerializer(GetType(DataLayout))
        ' xml must hold a DataLayout element; RowSpan and CellSpan are not stored and come back
        ' from the colspan and rowspan attributes.
        Return CType(serializer.Deserialize(New StringReader(xml)), DataLayout)
    End Function

    ''' <summary>A deep copy.</summary>
    Public Function Clone() As DataLayout
        ' The XML round trip copies every serialised property into new row, cell and attribute
        ' objects.
        Return FromXMLString(GetXMLString())
    End Function

    ''' <summary>The manager that tells the layout editor this layout's sections and defaults.</summary>
    Public Function LayoutManager(ByVal isMaster As Boolean, ByVal location As BaseLayout.LayoutLocationType, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As BaseLayout
        ' The constructor takes no master flag, so IsMaster is set afterwards; each call gives a
        ' fresh manager bound to this layout.
        Dim manager As New BaseLayout(Me, location, deviceSize)
        manager.IsMaster = isMaster
        Return manager
    End Function
End Class

''' <summary>One row of a layout table.</summary>
<Serializable()> _
Public Class RowControl
    Private _type As RowSectionType
    Private _rowAttributes() As AttributeType
    Private _cell() As ColumnControl

    <XmlAttribute()> _
    Public Property Type() As RowSectionType
        Get
            Return _type
        End Get
        Set(ByVal value As RowSectionType)
            _type = value
        End Set
    End Property

    <XmlArrayItem("Attribute")> _
    Public Property RowAttributes() As AttributeType()
        Get
            Return _rowAttributes
        End Get
        Set(ByVal value As AttributeType())
            _rowAttributes = value
        End Set
    End Property

    <XmlElement("Cell")> _
    Public Property Cell() As ColumnControl()
        Get
            Return _cell
        End Get
        Set(ByVal value As ColumnControl())
            _cell = value
        End Set
    End Property

    Public Function ClonnedAttributes() As AttributeType()
        Return AttributeType.Clone(_rowAttributes)
    End Function

    Public Sub AddAttribute(ByVal name As String, ByVal value As String)
        AttributeType.AddOrUpdateAttribute(_rowAttributes, name, value)
    End Sub

    ''' <summary>
    ''' Nothing gives an empty array; Nothing entries stay Nothing at the same positions.
    ''' </summary>
    Public Shared Function Clone(ByVal rows() As RowControl) As RowControl()
        If rows Is Nothing Then Return New RowControl() {}
        Dim copy(rows.Length - 1) As RowControl
        For i As Integer = 0 To rows.Length - 1
            If Not rows(i) Is Nothing Then copy(i) = rows(i).Clone()
        Next
        Return copy
    End Function

    Public Function Clone() As RowControl
        Dim copy As New RowControl
        copy.Type = _type
        copy.RowAttributes = ClonnedAttributes()
        If Not _cell Is Nothing Then
            ' A Nothing cell array stays Nothing in the copy rather than becoming empty.
            copy.Cell = New ColumnControl(_cell.Length - 1) {}
            For i As Integer = 0 To _cell.Length - 1
                If Not _cell(i) Is Nothing Then copy.Cell(i) = _cell(i).Clone()
            Next
        End If
        Return copy
    End Function
End Class

''' <summary>One cell of a layout row: its markup and its attributes.</summary>
<Serializable()> _
Public Class ColumnControl
    Private _cellAttributes() As AttributeType
    Private _value As String

    <XmlArrayItem("Attribute")> _
    Public Property CellAttributes() As AttributeType()
        Get
            Return _cellAttributes
        End Get
        Set(ByVal value As AttributeType())
            _cellAttributes = value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal value As String)
            _value = value
        End Set
    End Property

    ''' <summary>
    ''' RowSpan and CellSpan are derived from the attributes and are left out of the XML.
    ''' </summary>
    <XmlIgnore()> _
    Public ReadOnly Property RowSpan() As Integer
        Get
            ' A missing attribute gives 1, and Math.Max turns 0 or a negative value into 1, so
            ' each cell takes at least one slot and Measure always moves forward.
            Return Math.Max(1, AttributeType.GetAttributeIntValue(_cellAttributes, "rowspan", 1))
        End Get
    End Property

    <XmlIgnore()> _
    Public ReadOnly Property CellSpan() As Integer
        Get
            Return Math.Max(1, AttributeType.GetAttributeIntValue(_cellAttributes, "colspan", 1))
        End Get
    End Property

    Public Function GetAttributeValue(ByVal name As String) As String
        Return AttributeType.GetAttributeValue(_cellAttributes, name)
    End Function

    ''' <summary>
    ''' AddAttribute, AddOrUpdateAttribute and UpdateAttribute all make the same call, so none of
    ''' them behaves differently from the others.
    ''' </summary>
    Public Sub AddAttribute(ByVal name As String, ByVal value As String)
        AttributeType.AddOrUpdateAttribute(_cellAttributes, name, value)
    End Sub

    Public Sub AddOrUpdateAttribute(ByVal name As String, ByVal value As String)
        AttributeType.AddOrUpdateAttribute(_cellAttributes, name, value)
    End Sub

    Public Sub UpdateAttribute(ByVal name As String, ByVal value As String)
        AttributeType.AddOrUpdateAttribute(_cellAttributes, name, value)
    End Sub

    Public Sub RemoveAttribute(ByVal name As String)
        AttributeType.RemoveAttribute(_cellAttributes, name)
    End Sub

    ''' <summary>
    ''' Cells of a cloned row go through here; the markup string is shared between copies, since
    ''' strings cannot change.
    ''' </summary>
    Public Function Clone() As ColumnControl
        Dim copy As New ColumnControl
        copy.CellAttributes = AttributeType.Clone(_cellAttributes)
        copy.Value = _value
        Return copy
    End Function
End Class
