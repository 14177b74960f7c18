' Holds one table alias as a pair of strings for XML serialization; QueryStep.MapTableAliasFromCBF
' builds one per entry of a query definition's alias list, taking the key as AliasName and the
' value as TableName.
Imports System.Xml.Serialization

Namespace Designer
    <System.Serializable(),  _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), _
     System.ComponentModel.DesignerCategory("code")> _
     Public Class AliasType

        Private aliasNameField As String = ""

        Private tableNameField As String = ""

        Public Property AliasName() As String
            Get
                Return Me.aliasNameField
            End Get
            Set
                Me.aliasNameField = value
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return Me.tableNameField
            End Get
            Set
                Me.tableNameField = value
            End Set
        End Property
    End Class
End Namespace
