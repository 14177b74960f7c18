' Carries one change notice: the kind of entity that changed, what happened to it, its name, and
' whether receivers should put off refreshing. The constructor fills the fields and the read-only
' properties return them. The Friend fields stay writable inside the assembly, and handled starts
' False.
Option Strict On

Namespace DesignerUI
Friend Class EntityChangeEventArgs
    Inherits EventArgs

#Region "Member Variables"

    Friend changedType As EntityType
    Friend changeAction As EntityAction
    Friend entityName As String
    Friend handled As Boolean

    Private _defer As Boolean

    ''' <summary>
    ''' defer asks the receivers to leave their refresh until they are shown.
    ''' </summary>
    Friend Sub New(ByVal type As EntityType, ByVal action As EntityAction, Optional ByVal name As String = "", Optional ByVal defer As Boolean = False)
        changedType = type
        changeAction = action
        ' An omitted name arrives as "", so Name returns Nothing only when a caller passes Nothing
        ' explicitly.
        entityName = name
        _defer = defer
    End Sub

    Friend ReadOnly Property Type() As EntityType
        Get
            Return changedType
        End Get
    End Property

    Friend ReadOnly Property Action() As EntityAction
        Get
            Return changeAction
        End Get
    End Property

    Friend ReadOnly Property Name() As String
        Get
            Return entityName
        End Get
    End Property

    Friend ReadOnly Property Defer() As Boolean
        Get
            Return _defer
        End Get
    End Property

#End Region

#Region "Enums"

    Friend Enum EntityAction
        Added
        Deleted
        Changed
        Renamed
        Selected
    End Enum

    Friend Enum EntityType
        BuildOptions
        DBServer
        DBConnection
        Table
        ASPXFile
        Menu
        StartPage
        PageBindings
        PageLayout
        Theme
        ''' <summary>
        ''' All sits among the specific types rather than at the end, so its value is 10 and
        ''' Culture, SelectorControl and CalculatedFields are 11 to 13.
        ''' </summary>
        All
        Culture
        SelectorControl
        CalculatedFields
    End Enum

#End Region
End Class
End Namespace
