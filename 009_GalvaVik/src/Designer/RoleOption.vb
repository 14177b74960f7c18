Namespace Designer
    ''' <summary>
    ''' An access level offered in the security settings: the role value and the text shown.
    ''' </summary>
    Friend Class RoleOption
        Inherits OptionValuePair

        Friend Sub New(ByVal value As String, ByVal display As String)
            MyBase.New(value, display)
        End Sub
    End Class
End Namespace
