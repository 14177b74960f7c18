Option Strict On

Namespace DesignerUI
Friend Class EntityChangeEventArgs
    Inherits EventArgs

#Region "Member Variables"

    ''' <summary>
    ''' Fields keep their defaults until set; handled starts False.
    ''' </summary>
    Friend changedType As EntityType
    Friend changeAction As EntityAction
    Friend entityName As String
    Friend handled As Boolean
    Friend deferRefresh As Boolean

    Friend Sub New(ByVal type As EntityType, ByVal action As EntityAction, ByVal name As String, ByVal defer As Boolean)
        Me.changedType = type
        Me.changeAction = action
        Me.entityName = name
        Me.deferRefresh = defer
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

    ''' <summary>
    ''' True when the listener may put the refresh off until its view is shown.
    ''' </summary>
    Friend ReadOnly Property Defer() As Boolean
        Get
            Return deferRefresh
        End Get
    End Property

#End Region

#Region "Enums"

    ''' <summary>
    ''' Implicit values from Added as 0, so reordering changes what a stored number means.
    ''' </summary>
    Friend Enum EntityAction
        Added
        Deleted
        Changed
        Renamed
        Selected
    End Enum

    ''' <summary>
    ''' All is a member like any other, not a combination of flags.
    ''' </summary>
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
        All
        Culture
        SelectorControl
        CalculatedFields
    End Enum

#End Region
End Class
End Namespace
