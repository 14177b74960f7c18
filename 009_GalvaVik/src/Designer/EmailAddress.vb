' Holds one mail address with an optional display name, plus stored settings saying whether each
' part is a fixed value or comes from a named control and field value. The two formatting
' functions read only Email and DisplayName. Both fall back to the bare address whenever the
' display name is null or empty.
Namespace Designer

Friend Class EmailAddress
    ''' <summary>
    ''' By default the address is treated as fixed and the display name is not. The flags are only
    ''' stored here; nothing in this class reads them.
    ''' </summary>
    Private _isEmailAddressConstant As Boolean = True
    Private _emailAddressControlName As String
    Private _emailAddressFieldValue As String
    Private _isDisplayNameConstant As Boolean = False
    Private _displayNameControlName As String
    Private _displayNameFieldValue As String

    ''' <summary>
    ''' Placeholder used until a caller sets Email or passes an address to the constructor.
    ''' </summary>
    Private _email As String = "somebody@company.com"
    Private _displayName As String = Nothing

    Friend Sub New()

    End Sub
    ''' <summary>
    ''' Replaces only the address. DisplayName stays Nothing, so both formatters return this address
    ''' until a name is set.
    ''' </summary>
    Friend Sub New(ByVal address As String)
        _email = address
    End Sub

    Friend Property IsEmailAddressConstant() As Boolean
        Get
            Return _isEmailAddressConstant
        End Get
        Set(ByVal Value As Boolean)
            _isEmailAddressConstant = Value
        End Set
    End Property
    Friend Property EmailAddressControlName() As String
        Get
            Return _emailAddressControlName
        End Get
        Set(ByVal Value As String)
            _emailAddressControlName = Value
        End Set
    End Property
    Friend Property EmailAddressFieldValue() As String
        Get
            Return _emailAddressFieldValue
        End Get
        Set(ByVal Value As String)
            _emailAddressFieldValue = Value
        End Set
    End Property

    Friend Property IsDisplayNameConstant() As Boolean
        Get
            Return _isDisplayNameConstant
        End Get
        Set(ByVal Value As Boolean)
            _isDisplayNameConstant = Value
        End Set
    End Property
    Friend Property DisplayNameControlName() As String
        Get
            Return _displayNameControlName
        End Get
        Set(ByVal Value As String)
            _displayNameControlName = Value
        End Set
    End Property
    Friend Property DisplayNameFieldValue() As String
        Get
            Return _displayNameFieldValue
        End Get
        Set(ByVal Value As String)
            _displayNameFieldValue = Value
        End Set
    End Property

    Friend Property Email() As String
        Get
            Return _email
        End Get
        Set(ByVal Value As String)
            _email = Value
        End Set
    End Property
    Friend Property DisplayName() As String
        Get
            Return _displayName
        End Get
        Set(ByVal Value As String)
            _displayName = Value
        End Set
    End Property

    ''' <summary>
    ''' Short label: DisplayName "Sales" gives "Sales", while a Nothing or empty DisplayName gives
    ''' Email.
    ''' </summary>
    Friend Function GetDisplayString() As String
        If DisplayName Is Nothing OrElse DisplayName = "" Then
            Return Email
        Else
            Return DisplayName
        End If
    End Function

    ''' <summary>
    ''' With DisplayName "Sales" and Email E this yields "Sales &lt;E&gt;". Without a display name
    ''' it returns E alone, with no angle brackets.
    ''' </summary>
    Friend Function GetFormatedAddressString() As String
        If DisplayName Is Nothing OrElse DisplayName = "" Then
            Return Email
        Else
            Return DisplayName + " <" + Email + ">"
        End If
    End Function
End Class

End Namespace
