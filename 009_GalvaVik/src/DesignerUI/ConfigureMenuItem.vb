' Holds one user-configured menu entry: page text, redirect URL, component base name, required
' roles, and the item and highlighted control names. The constructor leaves both names Nothing so
' MenuTransformCodeGen can generate unique ones.
Namespace DesignerUI

Class ConfigureMenuItem
    Friend Property PageName() As String
        Get
            Return _PageName
        End Get
        Set(ByVal Value As String)
            _PageName = Value
        End Set
    End Property
    Dim _PageName As String

    Friend Property PageRedirectURL() As String
        Get
            Return _PageRedirectURL
        End Get
        Set(ByVal Value As String)
            _PageRedirectURL = Value
        End Set
    End Property
    Dim _PageRedirectURL As String

    ''' <summary>
    ''' Base name from which a missing MenuItemName is generated, with a number appended if that
    ''' name is already taken.
    ''' </summary>
    Friend Property MenuComponent() As String
        Get
            Return _MenuComponent
        End Get
        Set(ByVal Value As String)
            _MenuComponent = Value
        End Set
    End Property
    Dim _MenuComponent As String

    ''' <summary>
    ''' Expected to end in "MenuItem", because MenuTransformCodeGen strips those eight characters to
    ''' register the prefix.
    ''' </summary>
    Friend Property MenuItemName() As String
        Get
            Return _MenuItemName
        End Get
        Set(ByVal Value As String)
            _MenuItemName = Value
        End Set
    End Property
    Dim _MenuItemName As String


    Friend Property MenuItemHilitedName() As String
        Get
            Return _MenuItemHilitedName
        End Get
        Set(ByVal Value As String)
            _MenuItemHilitedName = Value
        End Set
    End Property
    Dim _MenuItemHilitedName As String

    Friend Property RequiredRoles() As String
        Get
            Return _RequiredRoles
        End Get
        Set(ByVal Value As String)
            _RequiredRoles = Value
        End Set
    End Property
    Dim _RequiredRoles As String

    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Friend ReadOnly Property IsReadonly() As Boolean
        Get
            Dim readOnlyFlag As Boolean = False

            Return readOnlyFlag
        End Get
    End Property

    ''' <summary>
    ''' RequiredRoles defaults to "", which GetRequireRoles treats the same as a missing value.
    ''' </summary>
    Friend Sub New(ByVal Pagename As String, ByVal PageRedirectURL As String, ByVal MenuComponent As String, Optional ByVal RequiredRoles As String = "")
        Me._PageName = Pagename
        Me._PageRedirectURL = PageRedirectURL
        Me._MenuComponent = MenuComponent
        Me._MenuItemName = Nothing
        Me._MenuItemHilitedName = Nothing
        Me.RequiredRoles = RequiredRoles
    End Sub
End Class
End Namespace
