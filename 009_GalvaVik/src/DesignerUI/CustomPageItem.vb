Imports GalvaVik.Designer

Namespace DesignerUI
''' <summary>
''' One page template in the Add Custom Page dialog: the template's name over its thumbnail. A
''' click selects it, a double click selects it and confirms, and navigation keys are reported to
''' the dialog, which moves the selection. The template is kept in Tag.
''' </summary>
Friend Class CustomPageItem
    Inherits UserControl

    Friend Delegate Sub PageSelectedEventHandler(ByVal pageItem As CustomPageItem)
    Friend Event PageSelected As PageSelectedEventHandler
    Friend Event PageSelectedDoubleClick As PageSelectedEventHandler

    Friend Delegate Sub KeyEventHandler(ByVal sender As CustomPageItem)
    Friend Event PageUpKey As KeyEventHandler
    Friend Event PageDownKey As KeyEventHandler
    Friend Event MoveUpKey As KeyEventHandler
    Friend Event MoveDownKey As KeyEventHandler
    Friend Event MoveRightKey As KeyEventHandler
    Friend Event MoveLeftKey As KeyEventHandler
    Friend Event HomeKey As KeyEventHandler
    Friend Event EndKey As KeyEventHandler

    Friend Delegate Sub GenericKeyEventHandler(ByVal sender As CustomPageItem, ByVal key As System.Windows.Forms.KeyEventArgs)
    Friend Event GenericKey As GenericKeyEventHandler

    Friend WithEvents lblTemplateName As Label
    Friend WithEvents pbxTemplateImage As PictureBox

    Private _selected As Boolean = False

    ''' <summary>
    ''' template may be Nothing (an item made only to read the size). The thumbnail is the
    ''' template's thumbnail for the given theme; showDescription puts the template's description
    ''' in a tooltip.
    ''' </summary>
    Friend Sub New(ByVal template As PanelTemplate, ByVal theme As String, ByVal showDescription As Boolean)
        MyBase.New()
        lblTemplateName = New Label()
        pbxTemplateImage = New PictureBox()
        SuspendLayout()
        lblTemplateName.Location = New Point(2, 2)
        lblTemplateName.Size = New Size(150, 20)
        lblTemplateName.TextAlign = ContentAlignment.MiddleLeft
        lblTemplateName.BackColor = SystemColors.Control
        pbxTemplateImage.Location = New Point(2, 22)
        pbxTemplateImage.Size = New Size(150, 110)
        pbxTemplateImage.SizeMode = PictureBoxSizeMode.Zoom
        pbxTemplateImage.BackColor = SystemColors.Control
        Controls.Add(lblTemplateName)
        Controls.Add(pbxTemplateImage)
        Size = New Size(154, 134)
        BackColor = SystemColors.Control
        ResumeLayout(False)

        If template IsNot Nothing Then
            Tag = template
            lblTemplateName.Text = template.DisplayName
            pbxTemplateImage.Image = PanelTemplateManager.GetTemplateThumbnail(template.FilePath, theme)
            If showDescription AndAlso Not String.IsNullOrEmpty(template.Description) Then
                Dim descriptionTip As New ToolTip()
                descriptionTip.SetToolTip(pbxTemplateImage, template.Description)
            End If
        End If
    End Sub

    ''' <summary>A selected item shows a dark green frame and a bold name, and takes the focus.</summary>
    Friend Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                lblTemplateName.Font = New Font(lblTemplateName.Font, FontStyle.Bold)
                Me.BackColor = Color.DarkGreen
                Me.Focus()
            Else
                lblTemplateName.Font = New Font(lblTemplateName.Font, FontStyle.Regular)
                Me.BackColor = SystemColors.Control
            End If
            _selected = Value
        End Set
    End Property

    Private Sub Item_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblTemplateName.Click, pbxTemplateImage.Click, MyBase.Click
        RaiseEvent PageSelected(Me)
        Me.Focus()
    End Sub

    Private Sub Item_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblTemplateName.DoubleClick, pbxTemplateImage.DoubleClick, MyBase.DoubleClick
        RaiseEvent PageSelectedDoubleClick(Me)
    End Sub

    Private Sub Keyboard_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, lblTemplateName.KeyDown, pbxTemplateImage.KeyDown
        e.Handled = True
    End Sub

    ''' <summary>Navigation keys go to the dialog on key up; other keys (the letters that jump to a template) when neither Alt nor Ctrl is down.</summary>
    Private Sub Keyboard_Up(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp, lblTemplateName.KeyUp, pbxTemplateImage.KeyUp
        Select Case e.KeyCode
            Case Keys.PageDown
                e.Handled = True
                RaiseEvent PageDownKey(Me)
            Case Keys.PageUp
                e.Handled = True
                RaiseEvent PageUpKey(Me)
            Case Keys.Down
                e.Handled = True
                RaiseEvent MoveDownKey(Me)
            Case Keys.Up
                e.Handled = True
                RaiseEvent MoveUpKey(Me)
            Case Keys.Left
                e.Handled = True
                RaiseEvent MoveLeftKey(Me)
            Case Keys.Right
                e.Handled = True
                RaiseEvent MoveRightKey(Me)
            Case Keys.Home
                e.Handled = True
                RaiseEvent HomeKey(Me)
            Case Keys.End
                e.Handled = True
                RaiseEvent EndKey(Me)
            Case Else
                If e.Alt = False AndAlso e.Control = False Then
                    RaiseEvent GenericKey(Me, e)
                End If
        End Select
    End Sub

    ''' <summary>Arrow keys reach KeyUp instead of moving the focus between controls.</summary>
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        Select Case keyData And Keys.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                Return True
        End Select
        Return MyBase.IsInputKey(keyData)
    End Function

End Class
End Namespace
