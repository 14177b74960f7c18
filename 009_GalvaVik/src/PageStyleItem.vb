' Each instance is one tile in a theme picker, showing a theme name and thumbnail and reporting
' clicks and navigation keys to whatever holds it. Clicking the label or image raises
' StyleSelected and focuses the tile, and double-clicking raises StyleSelectedAndDoubleClicked.
' Key downs and key presses on the tile and its child controls are swallowed, so navigation acts
' only on key up. ThemeName translates two internal names to display text in both directions.
' ThemeImage loads the thumbnail and, when the path runs through a Thumbnails folder, sets a
' description tooltip from a file beside that folder.
Imports GalvaVik.Designer
Imports System.IO

Partial Friend Class PageStyleItem

    Friend Delegate Sub PageSelectedEventHandler(ByVal pageItem As PageStyleItem)
    Friend Event PageSelected As PageSelectedEventHandler

    Friend Delegate Sub PageSelectedDoubleClickEventHandler(ByVal pageItem As PageStyleItem)
    Friend Event PageSelectedDoubleClick As PageSelectedDoubleClickEventHandler

    Friend Delegate Sub PageUpKeyEventHandler(ByVal sender As PageStyleItem)
    Friend Event PageUpKey As PageUpKeyEventHandler

    Friend Delegate Sub PageDownKeyEventHandler(ByVal sender As PageStyleItem)
    Friend Event PageDownKey As PageDownKeyEventHandler

    Friend Delegate Sub MoveUpKeyEventHandler(ByVal sender As PageStyleItem)
    Friend Event MoveUpKey As MoveUpKeyEventHandler

    Friend Delegate Sub MoveDownKeyEventHandler(ByVal sender As PageStyleItem)
    Friend Event MoveDownKey As MoveDownKeyEventHandler

    Friend Delegate Sub MoveRightKeyEventHandler(ByVal sender As PageStyleItem)
    Friend Event MoveRightKey As MoveRightKeyEventHandler

    Friend Delegate Sub MoveLeftKeyEventHandler(ByVal sender As PageStyleItem)
    Friend Event MoveLeftKey As MoveLeftKeyEventHandler

    Friend Delegate Sub HomeKeyEventHandler(ByVal sender As PageStyleItem)
    Friend Event HomeKey As HomeKeyEventHandler

    Friend Delegate Sub EndKeyEventHandler(ByVal sender As PageStyleItem)
    Friend Event EndKey As EndKeyEventHandler

    ''' <summary>
    ''' Receives the original key arguments, so a handler can read KeyCode and the modifier flags
    ''' itself.
    ''' </summary>
    Friend Delegate Sub GenericKeyEventHandler(ByVal sender As PageStyleItem, ByVal key As System.Windows.Forms.KeyEventArgs)
    Friend Event GenericKey As GenericKeyEventHandler

#Region "Declarations and Initializations"

    ' default value is false
    Private _selected As Boolean = False
    ' if there is no image, then this value stays empty
    Private _imageLocation As String = ""
    ' tooltip that shows the color scheme description, created on first use
    Private _descriptionTip As ToolTip

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The edition badge starts hidden, and focus starts on the thumbnail.
        Me.imgFreeEdition.Visible = False
        Me.pbxThemeImage.Focus()
    End Sub

#End Region

#Region "Public Members"

    ''' <summary>
    ''' The getter and setter are inverses: setting "Inherited" shows "SharePoint 2007", and reading
    ''' it back returns "Inherited" again. Any other value passes through unchanged, so a theme
    ''' actually named "SharePoint 2007" would also read back as "Inherited".
    ''' </summary>
    Friend Property ThemeName() As String
        Get
            If Me.lblThemeName.Text = "SharePoint 2007" Then
                Return "Inherited"
            ElseIf Me.lblThemeName.Text = "SharePoint 2010" Then
                Return "Inherited2010"
            Else
                Return Me.lblThemeName.Text
            End If
        End Get
        Set(ByVal Value As String)
            If Value = "Inherited" Then
                Me.lblThemeName.Text = "SharePoint 2007"
            ElseIf Value = "Inherited2010" Then
                Me.lblThemeName.Text = "SharePoint 2010"
            Else
                Me.lblThemeName.Text = Value
            End If
        End Set
    End Property

    Friend Property ThemeImage() As String
        Get
            Return _imageLocation
        End Get
        Set(ByVal Value As String)
            ' A path that does not exist is ignored entirely, leaving the previous image, location
            ' and tooltip in place.
            If File.Exists(Value) Then
                Dim oldImage As Image = pbxThemeImage.Image
                ' The loaded image is copied into a new Bitmap and then disposed, so the picture
                ' box does not rely on a file-backed image.
                Using loadedImage As Image = Bitmap.FromFile(Value)
                    pbxThemeImage.Image = New Bitmap(loadedImage)
                End Using
                ' The old image is disposed only after the new one is assigned, so the picture box
                ' never holds a disposed image.
                If oldImage IsNot Nothing Then oldImage.Dispose()
                _imageLocation = Value

                'When a color scheme is selected, show its description as a tooltip
                Dim description As String = Value
                ' The uppercased path is searched, so the folder name matches in any case. For
                ' example, C:\Themes\Blue\thumbnails\a.png gives an index at "\thumbnails\" and a
                ' description path of C:\Themes\Blue\Description.txt.
                Dim indexOfThumbnails As Integer = description.ToUpper(System.Globalization.CultureInfo.InvariantCulture).IndexOf("\THUMBNAILS\", StringComparison.InvariantCulture)
                If indexOfThumbnails >= 0 Then
                    description = description.Substring(0, indexOfThumbnails) + "\Description.txt"
                    If File.Exists(description) Then
                        Dim descriptionText As String = CommonUtils.ReadTextFile(description)
                        ' One tooltip is created and then reused. If a later image has no
                        ' description file, the tooltip keeps the text from the earlier image.
                        If _descriptionTip Is Nothing Then _descriptionTip = New ToolTip()
                        _descriptionTip.SetToolTip(pbxThemeImage, descriptionText) 'Tooltips give more info for the selected color scheme
                    End If
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' The setter always applies the styling, even when the value is unchanged. Selection means
    ''' bold text, a dark green tile background and keyboard focus.
    ''' </summary>
    Friend Property Selected() As Boolean
        Get
            Return _selected
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                ' A new Font is built from the current one, so only the style changes and the
                ' family and size are kept.
                lblThemeName.Font = New Font(lblThemeName.Font, FontStyle.Bold)
                Me.BackColor = Color.DarkGreen
                Me.Focus()  ' this is to show the focus
            Else
                lblThemeName.Font = New Font(lblThemeName.Font, FontStyle.Regular)
                Me.BackColor = SystemColors.Control
            End If
            ' The inner panel and badge are reset to the control colour in both cases, so the
            ' green shows only around them.
            Me.pnlImages.BackColor = SystemColors.Control
            Me.imgFreeEdition.BackColor = SystemColors.Control
            _selected = Value
        End Set
    End Property

    ''' <summary>
    ''' Plain stored values with no validation or side effects.
    ''' </summary>
    Dim _Available As Boolean
    Friend Property Available() As Boolean
        Get
            Return _Available
        End Get
        Set(ByVal Value As Boolean)
            _Available = Value
        End Set
    End Property

    Dim _Edition As String
    Friend Property Edition() As String
        Get
            Return _Edition
        End Get
        Set(ByVal Value As String)
            _Edition = Value
        End Set
    End Property

    Dim _Modern As String
    Friend Property Modern() As String
        Get
            Return _Modern
        End Get
        Set(ByVal Value As String)
            _Modern = Value
        End Set
    End Property

    Friend Delegate Sub StyleSelectedEventHandler(ByVal item As PageStyleItem)
    Friend Event StyleSelected As StyleSelectedEventHandler

    Friend Delegate Sub StyleSelectedAndDoubleClickedEventHandler(ByVal item As PageStyleItem)
    Friend Event StyleSelectedAndDoubleClicked As StyleSelectedAndDoubleClickedEventHandler

    Friend Delegate Sub EnterKeyDownEventHandler(ByVal item As PageStyleItem)
    Friend Event EnterKeyDown As EnterKeyDownEventHandler

#End Region

#Region "Event Handling Code"

    'this is called when the label has been clicked on
    Private Sub lblThemeName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblThemeName.Click
        Dim CV As System.Windows.Forms.Panel = Me.Parent

        ' Selection is reported first and focus is taken afterwards, so keyboard events from then
        ' on come from this tile.
        RaiseEvent StyleSelected(Me)

        Me.Focus()
    End Sub

    Private Sub pbxThemeImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbxThemeImage.Click
        Dim CV As System.Windows.Forms.Panel = Me.Parent

        RaiseEvent StyleSelected(Me)

        Me.Focus()
    End Sub

    'this is called when the label has been double clicked
    Private Sub lblThemeName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblThemeName.DoubleClick
        RaiseEvent StyleSelectedAndDoubleClicked(Me)
    End Sub

    Private Sub pbxThemeImage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbxThemeImage.DoubleClick
        RaiseEvent StyleSelectedAndDoubleClicked(Me)
    End Sub

#End Region

#Region "Keyboard Events"

    ''' <summary>
    ''' Every key down on the tile or its children is marked handled. All keyboard behaviour is
    ''' driven from the key-up handler instead.
    ''' </summary>
    Private Sub Keyboard_Down(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown, lblThemeName.KeyDown, pbxThemeImage.KeyDown, lblFiller.KeyDown, pnlTheme.KeyDown
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Each key release raises at most one event, so holding an arrow key moves only once, when it
    ''' is released.
    ''' </summary>
    Private Sub Keyboard_Up(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp, lblThemeName.KeyUp, pbxThemeImage.KeyUp, lblFiller.KeyUp, pnlTheme.KeyUp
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
                'fall through
                If (e.Alt = False AndAlso e.Control = True AndAlso e.Shift = False) Then
                    RaiseEvent GenericKey(Me, e)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Typed characters are swallowed, so they never reach the label or other child controls.
    ''' </summary>
    Private Sub Keyboard_Press(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress, lblThemeName.KeyPress, pbxThemeImage.KeyPress, lblFiller.KeyPress, pnlTheme.KeyPress
        e.Handled = True
    End Sub

#End Region

End Class
