Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace Designer

    ''' <summary>
    ''' The layout definition of a component: its data layouts (page, panels, sections), stored as
    ''' XML in the component definition file and read and written through XmlSerializer.
    ''' </summary>
    <Serializable(), XmlRoot("LayoutDefinition")> _
    Public Class LayoutDefinition

        Private _layout() As DataLayout

        <XmlElement("Layout")> _
        Public Property Layout() As DataLayout()
            Get
                Return _layout
            End Get
            Set(ByVal value As DataLayout())
                _layout = value
            End Set
        End Property

        ''' <summary>The definition held in xml; Nothing for an empty string.</summary>
        Public Shared Function GetLayoutFromString(ByVal xml As String) As LayoutDefinition
            If xml Is Nothing OrElse xml.Trim() = "" Then
                Return Nothing
            End If
            Dim serializer As New XmlSerializer(GetType(LayoutDefinition))
            Using reader As New StringReader(xml)
                Return CType(serializer.Deserialize(reader), LayoutDefinition)
            End Using
        End Function

        ''' <summary>The definition as XML with no declaration, the form component definitions keep.</summary>
        Public Function GetXMLstring() As String
            Dim settings As New XmlWriterSettings()
            settings.OmitXmlDeclaration = True
            settings.Indent = True
            Dim ns As New XmlSerializerNamespaces()
            ns.Add("", "")
            Dim text As New StringWriter()
            Using writer As XmlWriter = XmlWriter.Create(text, settings)
                Dim serializer As New XmlSerializer(GetType(LayoutDefinition))
                serializer.Serialize(writer, Me, ns)
            End Using
            Return text.ToString()
        End Function

        Public Shared Sub SaveToXML(ByVal filePath As String, ByVal layoutDef As LayoutDefinition)
            File.WriteAllText(filePath, layoutDef.GetXMLstring())
        End Sub

        ''' <summary>A new layout cell holding value.</summary>
        Public Shared Function CreateCell(ByVal value As String) As ColumnControl
            Dim cell As New ColumnControl()
            cell.Value = value
            Return cell
        End Function

        ''' <summary>Every cell of every row of every layout, in document order.</summary>
        Public Function GetAllCell() As ArrayList
            Dim cells As New ArrayList()
            If _layout Is Nothing Then
                Return cells
            End If
            For Each dl As DataLayout In _layout
                If dl.Row Is Nothing Then
                    Continue For
                End If
                For Each row As RowControl In dl.Row
                    If Not row.Cell Is Nothing Then
                        cells.AddRange(row.Cell)
                    End If
                Next
            Next
            Return cells
        End Function

        ''' <summary>The first layout of this type whose name or panel control name is name.</summary>
        Public Function GetDataLayout(ByVal name As String, ByVal type As LayoutType) As DataLayout
            If _layout Is Nothing Then
                Return Nothing
            End If
            For Each dl As DataLayout In _layout
                If dl.Type = type AndAlso (String.Compare(dl.Name, name, True) = 0 OrElse String.Compare(dl.PanelControlName, name, True) = 0) Then
                    Return dl
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>The first layout of this type.</summary>
        Public Function GetLayoutByType(ByVal type As LayoutType) As DataLayout
            If _layout Is Nothing Then
                Return Nothing
            End If
            For Each dl As DataLayout In _layout
                If dl.Type = type Then
                    Return dl
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Removes every layout of this type.</summary>
        Public Sub RemoveLayoutByType(ByVal type As LayoutType)
            If _layout Is Nothing Then
                Return
            End If
            Dim kept As New List(Of DataLayout)
            For Each dl As DataLayout In _layout
                If dl.Type <> type Then
                    kept.Add(dl)
                End If
            Next
            _layout = kept.ToArray()
        End Sub

        ''' <summary>The layout of a named part of a panel (column header, repeater, totals, pagination).</summary>
        Public Function GetLayoutSection(ByVal section As SectionNameType) As DataLayout
            If _layout Is Nothing Then
                Return Nothing
            End If
            For Each dl As DataLayout In _layout
                If String.Compare(dl.Name, section.ToString(), True) = 0 Then
                    Return dl
                End If
            Next
            Return Nothing
        End Function

    End Class

End Namespace
