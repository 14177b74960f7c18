' Provides a see-through panel that lies over an ActiveX web browser control to catch
' drag-and-drop onto it, along with the event arguments it raises. When the panel is built with a
' browser, it takes the browser's size and position and then follows the browser's SizeChanged and
' LocationChanged events. A drop is converted to panel coordinates and the dragged text, then
' raised as NodeDropped with a NodeDroppedArgs. After a drop, or after a mouse move without the
' left button, the panel sends itself behind its siblings so it does not stay on top.
#Region " Includes "
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.VisualBasic.Compatibility
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
#End Region

#Region " Custom Designer Controls Docs "
#End Region

Friend Class TransparentDropPanel
    Inherits System.Windows.Forms.UserControl

#Region " Initialization "
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' AllowDrop must be set, or DragEnter and DragDrop never fire and the panel receives no
        ' drops.
        AllowDrop = True
    End Sub

    Friend Sub New(ByVal browser As AxSHDocVw.AxWebBrowser)
        ' Chaining to the parameterless constructor runs InitializeComponent and enables dropping
        ' before the browser is attached.
        Me.New()
        ' Assigning through the property sets the WithEvents field, which hooks the SizeChanged
        ' and LocationChanged handlers below. A Nothing browser leaves the panel at its designer
        ' size and position.
        Me.WebBrowserControl = browser
        If Not WebBrowserControl Is Nothing Then
            Me.Size = New Size(WebBrowserControl.Size.Width, WebBrowserControl.Size.Height)
            Me.Location = New Point(WebBrowserControl.Location.X, WebBrowserControl.Location.Y)
        End If
    End Sub
#End Region

#Region " Private members "
    Private WithEvents _webBrowserControl As AxSHDocVw.AxWebBrowser
#End Region

#Region " Internal members "

    Friend Property WebBrowserControl() As AxSHDocVw.AxWebBrowser
        Get
            Return Me._webBrowserControl
        End Get
        Set(ByVal Value As AxSHDocVw.AxWebBrowser)
            Me._webBrowserControl = Value
        End Set
    End Property

#End Region

#Region " Constants "
#End Region

#Region " Properties "
    Protected Overrides ReadOnly Property CreateParams() As CreateParams
        Get
            Const WS_EX_TRANSPARENT As Integer = &H20
            Dim cp As CreateParams = MyBase.CreateParams
            ' WS_EX_TRANSPARENT lets the windows beneath paint first. Together with the empty
            ' OnPaintBackground, this keeps the browser underneath visible through the panel.
            cp.ExStyle = cp.ExStyle Or WS_EX_TRANSPARENT
            Return cp
        End Get
    End Property
#End Region

#Region " Methods "
    Protected Sub InvavlidateEx()
        If Parent Is Nothing Then Return
        ' Location and Size are in the parent's client coordinates, so this rectangle is exactly
        ' the area the panel covers. Passing True also repaints the child controls in that area.
        Dim rc As Rectangle = New Rectangle(Location, Size)
        Parent.Invalidate(rc, True)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal pea As PaintEventArgs)
        ' Don't allow the background to paint
    End Sub

#End Region

#Region " Control Events "
    ' to declare the event handler (delegate)
    Friend Delegate Sub NodeDroppedEventHandler( _
    ByVal sender As Object, ByVal nda As NodeDroppedArgs)

    'to declare the event itself
    Friend Event NodeDropped As NodeDroppedEventHandler

    Private Sub TransparentDropPanel_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        ' Every drag that enters is accepted as a copy, whatever data it carries; the format is
        ' only looked at on drop.
        e.Effect = DragDropEffects.Copy
    End Sub


    Private Sub TransparentDropPanel_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        ' DragEventArgs X and Y are screen coordinates. For example, a drop at screen (500, 300)
        ' on a panel whose client origin is at screen (400, 200) gives pt = (100, 100).
        Dim pt As Point = Me.PointToClient(New Point(e.X, e.Y))
        ' CStr yields Nothing when the drag carries no text, and that Nothing is passed on as the
        ' event text.
        OnNodeDropped(pt.X, pt.Y, CStr(e.Data.GetData(DataFormats.Text)))
        ' This runs after the NodeDropped handlers return, so the panel is still in front while
        ' they run.
        Me.SendToBack()
    End Sub


    Private Sub TransparentDropPanel_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button <> MouseButtons.Left Then
            ' A move without the left button held means no drag is in progress, so the panel steps
            ' behind its siblings.
            Me.SendToBack()
        End If
    End Sub
    'raises the event; inheritors of the control can override this
    Friend Overridable Sub OnNodeDropped(ByVal xLoc As Integer, ByVal yLoc As Integer, ByVal text As String)
        Dim nda As New NodeDroppedArgs(xLoc, yLoc, text)
        RaiseEvent NodeDropped(Me, nda)
    End Sub

    Private Sub TransparentDropPanel_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DragLeave
        'Do nothing here.  
        'We need to figure out if the mouse has left the DropPanel or mearley moved over the webBrowserControl.
        'Does not appear that we can do this at this time.
    End Sub

    Private Sub _webBrowserControl_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _webBrowserControl.SizeChanged
        ' Copies the browser's new size so the panel keeps covering it exactly.
        Me.Size = New Size(WebBrowserControl.Size.Width, WebBrowserControl.Size.Height)
    End Sub

    Private Sub _webBrowserControl_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _webBrowserControl.LocationChanged
        ' Copies the browser's new position for the same reason.
        Me.Location = New Point(WebBrowserControl.Location.X, WebBrowserControl.Location.Y)
    End Sub
#End Region

End Class

''' <summary>
''' Carries a drop point in panel client coordinates and the dropped text; all three values are
''' fixed at construction.
''' </summary>
Friend Class NodeDroppedArgs
    Inherits CancelEventArgs


    Private _X As Integer
    Private _Y As Integer
    Private _text As String

    Friend ReadOnly Property X() As Integer
        Get
            Return _X
        End Get
    End Property

    Friend ReadOnly Property Y() As Integer
        Get
            Return _Y
        End Get
    End Property

    Friend ReadOnly Property Text() As String
        Get
            Return _text
        End Get
    End Property

    Friend Sub New(ByVal xLoc As Integer, ByVal yLoc As Integer, ByVal text As String)
        _X = xLoc
        _Y = yLoc
        _text = text
    End Sub
End Class
