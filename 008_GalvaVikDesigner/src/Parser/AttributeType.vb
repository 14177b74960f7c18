Imports System.Collections
Imports System.Xml.Serialization

Namespace Global.GalvaVik.Parser

    ''' <summary>
    ''' One HTML attribute of a layout table, row or cell (Name="AttributeValue"), with the shared
    ''' helpers that read and change an attribute array. Names compare without case; the helpers
    ''' that change an array hand back the new array and also store it in the one passed.
    ''' </summary>
    <Serializable()> _
    Public Class AttributeType
        Private _name As String
        Private _attributeValue As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As String)
            _name = name
            _attributeValue = value
        End Sub

        <XmlAttribute()> _
        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        <XmlText()> _
        Public Property AttributeValue() As String
            Get
                Return _attributeValue
            End Get
            Set(ByVal value As String)
                _attributeValue = value
            End Set
        End Property

        Private Shared Function IndexOf(ByVal attrs() As AttributeType, ByVal name As String) As Integer
            If attrs Is Nothing Then Return -1
            For i As Integer = 0 To attrs.Length - 1
                If Not attrs(i) Is Nothing AndAlso String.Compare(attrs(i).Name, name, True) = 0 Then Return i
            Next
            Return -1
        End Function

        Public Shared Function HasAttribute(ByVal attrs() As AttributeType, ByVal name As String) As Boolean
            Return IndexOf(attrs, name) >= 0
        End Function

        ''' <summary>The value of the attribute, or "" when there is none.</summary>
        Public Shared Function GetAttributeValue(ByVal attrs() As AttributeType, ByVal name As String) As String
            Dim i As Integer = IndexOf(attrs, name)
            If i < 0 OrElse attrs(i).AttributeValue Is Nothing Then Return ""
            Return attrs(i).AttributeValue
        End Function

        ''' <summary>The value as a whole number, or defaultValue when missing or not a number.</summary>
        Public Shared Function GetAttributeIntValue(ByVal attrs() As AttributeType, ByVal name As String, ByVal defaultValue As Integer) As Integer
            Dim result As Integer
            If Integer.TryParse(GetAttributeValue(attrs, name).Trim(), result) Then Return result
            Return defaultValue
        End Function

        Public Shared Function AddOrUpdateAttribute(ByRef attrs() As AttributeType, ByVal name As String, ByVal value As String) As AttributeType()
            Dim i As Integer = IndexOf(attrs, name)
            If i >= 0 Then
                attrs(i).AttributeValue = value
            Else
                Dim list As New ArrayList
                If Not attrs Is Nothing Then list.AddRange(attrs)
                list.Add(New AttributeType(name, value))
                attrs = CType(list.ToArray(GetType(AttributeType)), AttributeType())
            End If
            Return attrs
        End Function

        Public Shared Function RemoveAttribute(ByRef attrs() As AttributeType, ByVal name As String) As AttributeType()
            Dim i As Integer = IndexOf(attrs, name)
            If i >= 0 Then
                Dim list As New ArrayList(attrs)
                list.RemoveAt(i)
                attrs = CType(list.ToArray(GetType(AttributeType)), AttributeType())
            End If
            Return attrs
        End Function

        ''' <summary>A deep copy; Nothing gives an empty array.</summary>
        Public Shared Function Clone(ByVal attrs() As AttributeType) As AttributeType()
            If attrs Is Nothing Then Return New AttributeType() {}
            Dim copy(attrs.Length - 1) As AttributeType
            For i As Integer = 0 To attrs.Length - 1
                If Not attrs(i) Is Nothing Then copy(i) = New AttributeType(attrs(i).Name, attrs(i).AttributeValue)
            Next
            Return copy
        End Function
    End Class

End Namespace
