' Captures an owner control, a title and a message at construction, and exposes ShowErrorSub as a
' parameterless delegate so the stored error can be shown later through WizardUtils.ShowError.
Namespace DesignerUI
Class BuildErrorDialog

    Private _owner As Control
    Private _title As String
    Private _errMsg As String

    Friend Sub New(ByVal owner As Control, ByVal title As String, ByVal errMsg As String)
        _owner = owner
        _title = title
        _errMsg = errMsg
    End Sub

    Public Delegate Sub ShowErrorDelegate()
    ''' <summary>
    ''' Each read returns a delegate bound to this instance; invoking it shows the stored error.
    ''' </summary>
    Friend ReadOnly Property ShowError() As ShowErrorDelegate
        Get
            Return AddressOf ShowErrorSub
        End Get
    End Property

    Friend Sub ShowErrorSub()
        Designer.WizardUtils.ShowError(_owner, _title, _errMsg)
    End Sub
End Class
End Namespace
