Namespace DesignerUI
Partial Friend Class SecurityIntroStep
    Inherits TSWizards.BaseStep

    Private _isListUpdating As Boolean = False
    Private _currentPasswordField As String = ""
    Private Shared _toAsk As Boolean = True
    Private _showToEditNote As Boolean = False

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Does no setup and skips the base handler; the page only shows its picture, then Step0.
    ''' </summary>
    Protected Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)
        Return

    End Sub

    Private Sub initWhereClauses()
        Return
    End Sub

End Class
End Namespace
