' Describes one field's display settings as a name, a caption and an enabled flag. Each is a
' get/set property over a Friend backing field, stored without validation.
Option Strict Off
Option Explicit On 

Namespace DesignerUI
    Friend Class FieldSetting
        Friend Property Name() As String
            Get
                Return NameValue
            End Get
            Set(ByVal Value As String)
                NameValue = Value

            End Set
        End Property
        Friend NameValue As String

        Friend Property Caption() As String
            Get
                Return CaptionValue
            End Get
            Set(ByVal Value As String)
                CaptionValue = Value
            End Set
        End Property
        Friend CaptionValue As String

        ''' <summary>
        ''' IsEnabledValue is a Boolean field, so a new instance reports False until this is set.
        ''' </summary>
        Friend Property IsEnabled() As Boolean
            Get
                Return IsEnabledValue
            End Get
            Set(ByVal Value As Boolean)
                IsEnabledValue = Value
            End Set
        End Property
        Friend IsEnabledValue As Boolean

    End Class
End Namespace
