Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Namespace Cdf

    ''' <summary>
    ''' A component definition file (CDF): the generated ComponentDefinition read from and written to
    ''' its XML, with access to the Self attributes and the contained components (compositors) by
    ''' name. Self attributes are the properties of Generated.SelfType, read and written as text.
    ''' </summary>
    Public Class ComponentDefinition

        Private Shared ReadOnly Serializer As New XmlSerializer(GetType(Generated.ComponentDefinition))

        Private _definition As Generated.ComponentDefinition
        Private _cdfPath As String

        Public Sub New()
            _definition = New Generated.ComponentDefinition
            _definition.Self = New Generated.SelfType
        End Sub

        ''' <summary>
        ''' Reads the definition from the file; a missing file throws FileNotFoundException.
        ''' </summary>
        Public Sub New(ByVal filePath As String)
            Me.New()
            FromStrXml(File.ReadAllText(filePath))
            _cdfPath = filePath
        End Sub

        Public Shared Function FromFile(ByVal filePath As String) As ComponentDefinition
            Return New ComponentDefinition(filePath)
        End Function

        Public Shared Function GetCompDefFromXMLStr(ByVal xml As String) As ComponentDefinition
            Dim cdf As New ComponentDefinition
            cdf.FromStrXml(xml)
            Return cdf
        End Function

        ''' <summary>
        ''' True when the file exists and reads as a component definition.
        ''' </summary>
        Public Shared Function IsFileOK(ByVal file As FileInfo) As Boolean
            If file Is Nothing OrElse Not file.Exists Then Return False
            Try
                Using reader As XmlReader = XmlReader.Create(file.FullName)
                    Return Serializer.CanDeserialize(reader) AndAlso New ComponentDefinition(file.FullName) IsNot Nothing
                End Using
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub FromStrXml(ByVal xml As String)
            Using reader As New StringReader(xml)
                _definition = CType(Serializer.Deserialize(reader), Generated.ComponentDefinition)
            End Using
            If _definition.Self Is Nothing Then _definition.Self = New Generated.SelfType
        End Sub

        Public Function ToStrXml() As String
            Using writer As New Utf8StringWriter
                Serializer.Serialize(writer, _definition)
                Return writer.ToString()
            End Using
        End Function

        ''' <summary>
        ''' Writes the definition to the file, which from then on is this definition's path.
        ''' </summary>
        Public Sub PrintToFile(ByVal filePath As String)
            File.WriteAllText(filePath, ToStrXml(), Text.Encoding.UTF8)
            _cdfPath = filePath
        End Sub

        Public Function GetCdfPath() As String
            Return _cdfPath
        End Function

        Public Function Clone() As ComponentDefinition
            Dim copy As ComponentDefinition = GetCompDefFromXMLStr(ToStrXml())
            copy._cdfPath = _cdfPath
            Return copy
        End Function

#Region " Version "

        ''' <summary>
        ''' The designer version that wrote the file; a file without one counts as 0.0.
        ''' </summary>
        Public Function GetVersion() As Version
            Dim v As Version = Nothing
            If Version.TryParse(_definition.Version, v) Then Return v
            Return New Version(0, 0)
        End Function

        Public Function GetVersionInString() As String
            Dim v As Version = GetVersion()
            Return v.Major & "." & v.Minor & "." & Math.Max(v.Build, 0)
        End Function

        Public Sub SetVersion(ByVal ver As Version)
            _definition.Version = ver.ToString()
        End Sub

#End Region

#Region " Self attributes "

        Private Shared Function SelfProperty(ByVal name As String) As Reflection.PropertyInfo
            Return GetType(Generated.SelfType).GetProperty(name, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
        End Function

        ''' <summary>
        ''' The attribute's text, or defaultValue when the Self element does not hold it.
        ''' </summary>
        Public Function GetSelfAttribute(ByVal name As String, Optional ByVal defaultValue As String = "") As String
            If Not IsSelfAttributeExisting(name) Then Return defaultValue
            Return SelfProperty(name).GetValue(_definition.Self, Nothing).ToString()
        End Function

        Public Function IsSelfAttributeExisting(ByVal name As String) As Boolean
            Dim pi As Reflection.PropertyInfo = SelfProperty(name)
            Return pi IsNot Nothing AndAlso pi.GetValue(_definition.Self, Nothing) IsNot Nothing
        End Function

        ''' <summary>
        ''' Sets the attribute from its text: enum attributes by member name, Boolean ones as
        ''' True/False. An unknown name throws ArgumentException.
        ''' </summary>
        Public Sub CreateOrUpdateSelfAttribute(ByVal name As String, ByVal value As String)
            Dim pi As Reflection.PropertyInfo = SelfProperty(name)
            If pi Is Nothing Then Throw New ArgumentException("Unknown Self attribute: " & name)
            Dim typed As Object = value
            If pi.PropertyType.IsEnum Then
                typed = [Enum].Parse(pi.PropertyType, value, True)
            ElseIf pi.PropertyType Is GetType(Boolean) Then
                typed = Boolean.Parse(value)
            End If
            pi.SetValue(_definition.Self, typed, Nothing)
        End Sub

        ''' <summary>
        ''' Changes an attribute the Self element already holds; False when it holds none.
        ''' </summary>
        Public Function UpdateSelfAttribute(ByVal name As String, ByVal value As String) As Boolean
            If Not IsSelfAttributeExisting(name) Then Return False
            CreateOrUpdateSelfAttribute(name, value)
            Return True
        End Function

        Public Sub RemoveSelfAttribute(ByVal name As String)
            Dim pi As Reflection.PropertyInfo = SelfProperty(name)
            If pi IsNot Nothing AndAlso Not pi.PropertyType.IsValueType Then pi.SetValue(_definition.Self, Nothing, Nothing)
        End Sub

        Public Function GetMasterLayout() As String
            Return _definition.Self.MasterLayout
        End Function

        Public Function GetLayoutPath() As String
            Return _definition.Self.Layout
        End Function

        Public Function GetDeviceSize() As String
            Return _definition.Self.DeviceSize
        End Function

#End Region

#Region " Layout and page definitions "

        Public Function GetLayoutDefinition() As String
            Return _definition.LayoutDefinition
        End Function

        ''' <summary>
        ''' Replaces the layout definition. The callers' second argument does not change what is
        ''' stored.
        ''' </summary>
        Public Sub SetLayoutDefinition(ByVal layoutDefinition As String, Optional ByVal changed As Boolean = True)
            _definition.LayoutDefinition = layoutDefinition
        End Sub

        Public Function GetPageDefinition() As String
            Return _definition.PageDefinition
        End Function

        Public Sub SetPageDefinition(ByVal pageDefinition As String, Optional ByVal changed As Boolean = True)
            _definition.PageDefinition = pageDefinition
        End Sub

#End Region

#Region " Contained components "

        Private Function FindContained(ByVal name As String) As Generated.ContainedComponentType
            If _definition.ComposedOf Is Nothing Then Return Nothing
            For Each component As Generated.ContainedComponentType In _definition.ComposedOf
                If String.Equals(component.Name, name, StringComparison.OrdinalIgnoreCase) Then Return component
            Next
            Return Nothing
        End Function

        Public Function IsCompositorExisting(ByVal name As String) As Boolean
            Return FindContained(name) IsNot Nothing
        End Function

        ''' <summary>
        ''' Removes the named component; with includeChildren, also those whose ParentControlName
        ''' names it. False when there is no such component.
        ''' </summary>
        Public Function RemoveCompositor(ByVal name As String, ByVal includeChildren As Boolean) As Boolean
            If Not IsCompositorExisting(name) Then Return False
            Dim kept As New List(Of Generated.ContainedComponentType)
            For Each component As Generated.ContainedComponentType In _definition.ComposedOf
                Dim isTarget As Boolean = String.Equals(component.Name, name, StringComparison.OrdinalIgnoreCase)
                Dim isChild As Boolean = includeChildren AndAlso String.Equals(component.ParentControlName, name, StringComparison.OrdinalIgnoreCase)
                If Not isTarget AndAlso Not isChild Then kept.Add(component)
            Next
            _definition.ComposedOf = kept.ToArray()
            Return True
        End Function

        ''' <summary>
        ''' The query of the named component as a QueryDefinition: its table aliases, where clauses
        ''' (keyed by position, with the attribute names the query editors use; the operator as its
        ''' XML text) and the operators between them. Nothing when the component has no query.
        ''' </summary>
        Public Function GetQueryDefinition(ByVal name As String) As ComponentDefinitionTypes.QueryDefinition
            Dim component As Generated.ContainedComponentType = FindContained(name)
            If component Is Nothing OrElse component.QueryDefinition Is Nothing Then Return Nothing
            Dim source As Generated.QueryDefinitionType = component.QueryDefinition
            Dim query As New ComponentDefinitionTypes.QueryDefinition
            query.Description = source.Description
            If source.TableAliases IsNot Nothing Then
                For Each tableAlias As Generated.AliasType In source.TableAliases
                    query.AddTableAlias(tableAlias.AliasName, tableAlias.TableName)
                Next
            End If
            If source.WhereClause IsNot Nothing Then
                For Each clause As Generated.WhereClauseType In source.WhereClause
                    Dim attributes As New Hashtable
                    If clause.Field IsNot Nothing Then attributes("Field") = clause.Field
                    If clause.Position IsNot Nothing Then attributes("Position") = clause.Position
                    attributes("Operator") = XmlText(clause.Operator)
                    If clause.TableAlias IsNot Nothing Then attributes("TableAlias") = clause.TableAlias
                    If clause.Operand IsNot Nothing Then
                        attributes("Operand.Type") = clause.Operand.Type.ToString()
                        attributes("Operand.Value") = clause.Operand.Value
                    End If
                    If clause.ForeignKey IsNot Nothing Then attributes("ForeignKey") = clause.ForeignKey
                    attributes("CompareDFKA") = clause.CompareDFKA.ToString()
                    attributes("IgnoreBlankString") = clause.IgnoreBlankString.ToString()
                    query.AddWhereClause(Int32.Parse(clause.Position), attributes, True)
                Next
            End If
            If source.Operators IsNot Nothing Then
                For Each op As Generated.OperatorsType In source.Operators
                    query.AddOperator(Int32.Parse(op.Position), op.Operatr)
                Next
            End If
            query.UpdateSortedList()
            Return query
        End Function

        ''' <summary>
        ''' An enum member's text in the XML: its XmlEnum name where it has one.
        ''' </summary>
        Private Shared Function XmlText(ByVal value As [Enum]) As String
            Dim field As Reflection.FieldInfo = value.GetType().GetField(value.ToString())
            Dim xmlEnum() As Object = field.GetCustomAttributes(GetType(XmlEnumAttribute), False)
            If xmlEnum.Length > 0 Then Return CType(xmlEnum(0), XmlEnumAttribute).Name
            Return value.ToString()
        End Function

#End Region

        ''' <summary>
        ''' A StringWriter that declares UTF-8, the encoding PrintToFile writes.
        ''' </summary>
        Private Class Utf8StringWriter
            Inherits StringWriter

            Public Overrides ReadOnly Property Encoding() As Text.Encoding
                Get
                    Return Text.Encoding.UTF8
                End Get
            End Property
        End Class

    End Class

End Namespace
