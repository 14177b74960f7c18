' Carries a query's where clauses and table aliases as two arrays for XML serialization; both
' start as Nothing, so readers must check before iterating.
Imports System.Xml.Serialization

Namespace Designer
    <System.Serializable(), _
     System.ComponentModel.DesignerCategory("code"), _
     System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42")> _
     Public Class QueryDefinitionType 

        Private whereClauseField() As WhereClauseType

        Private tableAliasesField() As AliasType

        ''' <summary>
        ''' XmlElement writes each clause as a repeated WhereClause element directly inside the
        ''' parent with no wrapper, whereas TableAliases uses a wrapper element holding Alias items.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("WhereClause")> _
         Public Property WhereClause() As WhereClauseType()
            Get
                Return Me.whereClauseField
            End Get
            Set
                Me.whereClauseField = value
            End Set
        End Property

        <System.Xml.Serialization.XmlArrayItemAttribute("Alias", IsNullable:=false)> _
        Public Property TableAliases() As AliasType()
            Get
                Return Me.tableAliasesField
            End Get
            Set
                Me.tableAliasesField = value
            End Set
        End Property
    End Class
End Namespace
