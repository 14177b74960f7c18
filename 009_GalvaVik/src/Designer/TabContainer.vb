' Describes a tab container for XML serialization: its name, the control it sits inside, whether
' it lies in an item template, and an array of name/value custom properties that
' CreateOrUpdateCustomProperty edits in place, overwriting a matching entry or appending a new
' one.
Imports System.Xml.Serialization
Imports BaseClasses.Utils

Namespace Designer
    <System.Serializable(), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
     System.ComponentModel.DesignerCategory("code")> _
    Public Class TabContainer

        Private nameField As String = ""

        Private insideControlField As String = ""

        Private insideItemTemplateField As Boolean = False

        ''' <summary>
        ''' Starts as Nothing, not an empty array; CreateOrUpdateCustomProperty treats that as the
        ''' empty case.
        ''' </summary>
        Private customPropertiesField() As CustomPropertyType

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set
                Me.nameField = value
            End Set
        End Property

        Public Property InsideControl() As String
            Get
                Return Me.insideControlField
            End Get
            Set
                Me.insideControlField = value
            End Set
        End Property

        Public Property InsideItemTemplate() As Boolean
            Get
                Return Me.insideItemTemplateField
            End Get
            Set
                Me.insideItemTemplateField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("CustomProperty", IsNullable:=False)> _
         Public Property CustomProperties() As CustomPropertyType()
            Get
                Return Me.customPropertiesField
            End Get
            Set
                Me.customPropertiesField = value
            End Set
        End Property

        ' Update or create if not present.
        Friend Sub CreateOrUpdateCustomProperty(ByVal name As String, ByVal value As String)
            ' ReDim with upper bound 0 makes a one-element array, so the first property always
            ' lands at index 0.
            If CustomProperties Is Nothing Then
                ReDim CustomProperties(0)
                CustomProperties(0) = New CustomPropertyType
                CustomProperties(0).Name = name
                CustomProperties(0).Value = value
            Else
                For Each customProp As CustomPropertyType In CustomProperties
                    ' The first entry that StringUtils.InvariantEquals reports as matching gets
                    ' the new value and the method returns, so no duplicate is appended and any
                    ' later match is left alone.
                    If StringUtils.InvariantEquals(name, customProp.Name, True) Then
                        ' Update existing entry.
                        customProp.Value = value
                        Return
                    End If
                Next

                ' Create a new entry
                ReDim Preserve CustomProperties(CustomProperties.Length)
                ' The ReDim Preserve above kept existing entries and raised the upper bound to the
                ' old Length, so a length of 3 becomes 4 and Length - 1 is the new empty slot at
                ' index 3.
                CustomProperties(CustomProperties.Length - 1) = New CustomPropertyType
                CustomProperties(CustomProperties.Length - 1).Name = name
                CustomProperties(CustomProperties.Length - 1).Value = value
            End If
        End Sub
    End Class
End Namespace
