' Describes a query join for XML serialization. JoinType gives the join's position and the table
' to join, and points to a left and a right JoinContentType. Each JoinContentType names a table,
' an optional alias and a field on one side of the join.
#Region " Imports "
Imports System.Xml.Serialization
#End Region

Namespace Designer
<System.Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), System.ComponentModel.DesignerCategory("code")> _
Public Class JoinType
    Private positionField As String
    Private tableToJoinField As String
    Private leftJoinContentField As JoinContentType
    Private rightJoinContentField As JoinContentType

    ''' <summary>
    ''' No field is initialized, so LeftJoinContent and RightJoinContent stay Nothing until a caller
    ''' assigns both sides.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' The position is kept as text but serialized with the nonNegativeInteger schema type.
    ''' </summary>
    <XmlElement(DataType:="nonNegativeInteger")> _
    Public Property Position() As String
        Get
            Return Me.positionField
        End Get
		Set
            Me.positionField = Value
        End Set
    End Property

    Public Property TableToJoin() As String
        Get
            Return Me.tableToJoinField
        End Get
        Set
            Me.tableToJoinField = Value
        End Set
    End Property

    Public Property LeftJoinContent() As JoinContentType
        Get
            Return Me.leftJoinContentField
        End Get
        Set
            Me.leftJoinContentField = Value
        End Set
    End Property

    Public Property RightJoinContent() As JoinContentType
        Get
            Return Me.rightJoinContentField
        End Get
        Set
            Me.rightJoinContentField = Value
        End Set
    End Property
	
End Class

<System.Serializable(), System.CodeDom.Compiler.GeneratedCode("xsd", "2.0.50727.42"), System.ComponentModel.DesignerCategory("code")> _
Public Class JoinContentType
    Private tableField As String
    ''' <summary>
    ''' Starting the alias at "" matches the DefaultValue("") below, so XmlSerializer omits an alias
    ''' that was never set.
    ''' </summary>
    Private tableAliasField As String = ""
    Private fieldField As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property Table() As String
        Get
            Return Me.tableField
        End Get
        Set
            Me.tableField = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValue("")> _
    Public Property TableAlias() As String
        Get
            Return Me.tableAliasField
        End Get
        Set
            Me.tableAliasField = Value
        End Set
    End Property

    Public Property Field() As String
        Get
            Return Me.fieldField
        End Get
        Set
            Me.fieldField = Value
        End Set
    End Property
	
End Class

End Namespace
