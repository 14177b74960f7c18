Option Strict On

Namespace DesignerUI
Friend Class EntityChangedEventArgs
    Inherits EventArgs

#Region "Member Variables"

    ''' <summary>
    ''' Fields keep their defaults until set; handled starts False.
    ''' </summary>
    Friend changedType As EntityType
    Friend changeAction As EntityAction
    Friend entityName As String
    Friend handled As Boolean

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
    End Enum

#End Region
End Class
End Namespace
