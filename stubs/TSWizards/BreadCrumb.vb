' Stand-in for TSWizards.BreadCrumb: the crumb of one step in the wizard's bread crumb panel, a
' flat button with the step's image above its text. An enabled crumb jumps to its step when
' clicked; a disabled one shows the disabled image and does nothing. The current step's crumb is
' drawn in bold.

Public Class BreadCrumb
    Inherits Button

    Private ReadOnly _wizard As BaseWizard
    Private ReadOnly _step As BaseStep
    Private ReadOnly _image As Image
    Private ReadOnly _disabledImage As Image

    Friend Sub New(ByVal wizard As BaseWizard, ByVal crumbStep As BaseStep, ByVal image As Image, ByVal disabledImage As Image, ByVal text As String)
        _wizard = wizard
        _step = crumbStep
        _image = image
        _disabledImage = If(disabledImage, image)
        Me.Text = text
        Name = crumbStep.Name & "Crumb"
        FlatStyle = FlatStyle.Flat
        FlatAppearance.BorderSize = 0
        TextImageRelation = TextImageRelation.ImageAboveText
        Size = New Size(72, 62)
        TabStop = False
    End Sub

    ''' <summary>Turns the crumb on or off; only an enabled crumb can be clicked.</summary>
    Public Sub SetEnabled(ByVal enabled As Boolean)
        Me.Enabled = enabled
        Image = If(enabled, _image, _disabledImage)
    End Sub

    Friend Sub SetCurrent(ByVal current As Boolean)
        Font = New Font(Font, If(current, FontStyle.Bold, FontStyle.Regular))
    End Sub

    Protected Overrides Sub OnClick(ByVal e As EventArgs)
        MyBase.OnClick(e)
        If Enabled AndAlso _wizard.CurrentStep IsNot _step Then _wizard.JumpToStep(_step)
    End Sub

End Class
