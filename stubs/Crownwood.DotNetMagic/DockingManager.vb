' Stand-in for Crownwood.DotNetMagic.Docking.DockingManager: docks contents (controls with a
' title) at the sides of a host control, between its InnerControl and its OuterControl, or floats
' them in tool windows. Each content sits in a WindowContent (caption with close and auto-hide
' buttons) inside a Zone (a panel docked at one side with a splitter, or filling a floating form).
' Contents are shown and hidden with events (ContentHiding can cancel), the caption's context menu
' is offered to the ContextMenu event first, and the layout is saved to and loaded from an XML file.

Imports System.Xml
Imports Crownwood.DotNetMagic.Common

Namespace Docking

    Public Delegate Sub ContentHandler(ByVal c As Content, ByVal e As EventArgs)
    Public Delegate Sub ContentHidingHandler(ByVal c As Content, ByVal cea As CancelEventArgs)
    Public Delegate Sub ContextMenuHandler(ByVal cc As ContentCollection, ByVal cms As ContextMenuStrip, ByVal cea As CancelEventArgs)

    Public Class DockingManager

        Private ReadOnly _host As ScrollableControl
        Private ReadOnly _contents As New ContentCollection()
        Private ReadOnly _zones As New List(Of Zone)
        Private _innerControl As Control
        Private _outerControl As Control
        Private _captionFont As Font = Control.DefaultFont
        Private _inactiveTextColor As Color = SystemColors.ControlText
        Private _autoResize As Boolean = True

        Public Event ContentShown As ContentHandler
        Public Event ContentHidden As ContentHandler
        Public Event ContentHiding As ContentHidingHandler
        Public Event ContextMenu As ContextMenuHandler

        ''' <summary>
        ''' The style argument is ignored in this stub, unlike DotNetMagic, where the VisualStyle
        ''' decides how captions, tabs and zones are drawn.
        ''' </summary>
        Public Sub New(ByVal host As ScrollableControl, ByVal style As VisualStyle)
            _host = host
        End Sub

        Public ReadOnly Property Contents() As ContentCollection
            Get
                Return _contents
            End Get
        End Property

        ''' <summary>The control docked zones leave alone (it fills what they leave over).</summary>
        Public Property InnerControl() As Control
            Get
                Return _innerControl
            End Get
            Set(ByVal value As Control)
                _innerControl = value
            End Set
        End Property

        ''' <summary>The control docked zones stay inside of.</summary>
        Public Property OuterControl() As Control
            Get
                Return _outerControl
            End Get
            Set(ByVal value As Control)
                _outerControl = value
            End Set
        End Property

        Public Property CaptionFont() As Font
            Get
                Return _captionFont
            End Get
            Set(ByVal value As Font)
                _captionFont = value
                For Each z As Zone In _zones
                    z.UpdateCaptions()
                Next
            End Set
        End Property

        Public Property InactiveTextColor() As Color
            Get
                Return _inactiveTextColor
            End Get
            Set(ByVal value As Color)
                _inactiveTextColor = value
                For Each z As Zone In _zones
                    z.UpdateCaptions()
                Next
            End Set
        End Property

        ''' <summary>Whether zones follow the size of the host; kept as given.</summary>
        Public Property AutoResize() As Boolean
            Get
                Return _autoResize
            End Get
            Set(ByVal value As Boolean)
                _autoResize = value
            End Set
        End Property

#Region "Placing contents"

        ''' <summary>Puts a content in a new zone of the given state and shows it.</summary>
        Public Function AddContentWithState(ByVal c As Content, ByVal state As State) As WindowContent
            Detach(c)
            Dim z As New Zone(state)
            _zones.Add(z)
            PlaceZone(z, c)
            Return AddToZone(c, z, 0)
        End Function

        ''' <summary>Puts a content in an existing zone at a position and shows it.</summary>
        Public Function AddContentToZone(ByVal c As Content, ByVal zone As Zone, ByVal index As Integer) As WindowContent
            Detach(c)
            Return AddToZone(c, zone, index)
        End Function

        Private Function AddToZone(ByVal c As Content, ByVal z As Zone, ByVal index As Integer) As WindowContent
            Dim w As New WindowContent(Me, c)
            c.Window = w
            c.State = z.State
            c.IsVisible = True
            z.AddWindow(w, index)
            z.UpdateVisibility()
            Return w
        End Function

        ''' <summary>Takes a content out of its window; a zone left empty goes too.</summary>
        Private Sub Detach(ByVal c As Content)
            If c.Window Is Nothing Then Return
            Dim z As Zone = c.Window.ParentZone
            c.Window.Release()
            c.Window = Nothing
            c.AutoHidden = False
            If z IsNot Nothing AndAlso z.Windows.Count = 0 Then
                _zones.Remove(z)
                z.RemoveFromHost()
            ElseIf z IsNot Nothing Then
                z.UpdateVisibility()
            End If
        End Sub

        ''' <summary>Docks a new zone in the host between the inner and the outer control, or floats it.</summary>
        Private Sub PlaceZone(ByVal z As Zone, ByVal first As Content)
            If z.State = State.Floating Then
                Dim form As New FloatingForm(Me, z)
                form.ClientSize = first.FloatingSize
                Dim owner As Form = _host.FindForm()
                If owner IsNot Nothing AndAlso owner IsNot form Then form.Owner = owner
                Return
            End If
            z.ApplySize(first.DisplaySize)
            _host.Controls.Add(z)
            _host.Controls.Add(z.Splitter)
            If _innerControl IsNot Nothing AndAlso _innerControl.Parent Is _host Then
                ' Docking runs from the back of the z-order: outer control, zone, splitter, inner control.
                Dim innerIndex As Integer = _host.Controls.GetChildIndex(_innerControl)
                _host.Controls.SetChildIndex(z, innerIndex + 1)
                _host.Controls.SetChildIndex(z.Splitter, innerIndex + 1)
            End If
        End Sub

#End Region

#Region "Showing and hiding"

        Public Sub ShowContent(ByVal c As Content)
            If c Is Nothing OrElse (c.IsVisible AndAlso c.Window IsNot Nothing) Then Return
            If c.Window Is Nothing Then
                AddContentWithState(c, If(c.DockingRestore Is Nothing, c.State, c.DockingRestore.State))
            Else
                c.IsVisible = True
                c.Window.ParentZone.UpdateVisibility()
            End If
            RaiseEvent ContentShown(c, EventArgs.Empty)
        End Sub

        ''' <summary>Hides a content unless a ContentHiding handler cancels.</summary>
        Public Sub HideContent(ByVal c As Content)
            If c Is Nothing OrElse Not c.IsVisible Then Return
            Dim cea As New CancelEventArgs()
            RaiseEvent ContentHiding(c, cea)
            If cea.Cancel Then Return
            c.IsVisible = False
            If c.Window IsNot Nothing Then c.Window.ParentZone.UpdateVisibility()
            RaiseEvent ContentHidden(c, EventArgs.Empty)
        End Sub

        Public Sub ShowAllContents()
            For Each c As Content In _contents
                ShowContent(c)
            Next
        End Sub

        Public Sub HideAllContents()
            For Each c As Content In _contents
                HideContent(c)
            Next
        End Sub

        ''' <summary>An auto-hidden content keeps only its caption in its zone; toggling brings it back.</summary>
        Public Sub ToggleContentAutoHide(ByVal c As Content)
            ' In this stub an auto-hidden content only shrinks to its caption inside its own zone,
            ' unlike DotNetMagic, which moves it to a tab on the edge of the host and slides it
            ' out when the tab is pointed at.
            If c Is Nothing OrElse c.Window Is Nothing Then Return
            c.AutoHidden = Not c.AutoHidden
            c.Window.ParentZone.UpdateVisibility()
        End Sub

        ''' <summary>The caption's menu: one entry per content, Show All and Hide All; ContextMenu handlers may change or cancel it.</summary>
        Friend Sub ShowContextMenu(ByVal source As Control, ByVal location As Point)
            Dim cms As New ContextMenuStrip()
            For Each c As Content In _contents
                Dim item As New ToolStripMenuItem(c.Title)
                item.Checked = c.IsVisible
                Dim target As Content = c
                AddHandler item.Click, Sub(sender, e) If target.IsVisible Then HideContent(target) Else ShowContent(target)
                cms.Items.Add(item)
            Next
            cms.Items.Add(New ToolStripSeparator())
            cms.Items.Add("Show All", Nothing, Sub(sender, e) ShowAllContents())
            cms.Items.Add("Hide All", Nothing, Sub(sender, e) HideAllContents())
            Dim cea As New CancelEventArgs()
            RaiseEvent ContextMenu(_contents, cms, cea)
            If Not cea.Cancel AndAlso cms.Enabled Then cms.Show(source, location)
        End Sub

#End Region

#Region "Saving and loading the layout"

        ''' <summary>Writes each placed content's zone, position, state, size and visibility.</summary>
        Public Sub SaveConfigToFile(ByVal filename As String)
            Dim doc As New XmlDocument()
            Dim root As XmlElement = doc.CreateElement("DockingConfig")
            doc.AppendChild(root)
            For Each c As Content In _contents
                If c.Window Is Nothing Then Continue For
                Dim z As Zone = c.Window.ParentZone
                Dim e As XmlElement = doc.CreateElement("Content")
                e.SetAttribute("Title", c.Title)
                e.SetAttribute("State", c.State.ToString())
                e.SetAttribute("Zone", _zones.IndexOf(z).ToString())
                e.SetAttribute("Position", z.Windows.IndexOf(c.Window).ToString())
                e.SetAttribute("Visible", c.IsVisible.ToString())
                e.SetAttribute("AutoHidden", c.AutoHidden.ToString())
                e.SetAttribute("Width", c.DisplaySize.Width.ToString())
                e.SetAttribute("Height", c.DisplaySize.Height.ToString())
                root.AppendChild(e)
            Next
            doc.Save(filename)
        End Sub

        ''' <summary>Places the contents named in a file written by SaveConfigToFile as it says.</summary>
        Public Sub LoadConfigFromFile(ByVal filename As String)
            Dim doc As New XmlDocument()
            doc.Load(filename)
            Dim entries As New List(Of XmlElement)
            For Each e As XmlElement In doc.DocumentElement.SelectNodes("Content")
                entries.Add(e)
            Next
            entries.Sort(Function(a, b) If(CInt(a.GetAttribute("Zone")) <> CInt(b.GetAttribute("Zone")), _
                CInt(a.GetAttribute("Zone")).CompareTo(CInt(b.GetAttribute("Zone"))), _
                CInt(a.GetAttribute("Position")).CompareTo(CInt(b.GetAttribute("Position")))))
            Dim zonesRead As New Dictionary(Of Integer, Zone)
            For Each e As XmlElement In entries
                Dim c As Content = _contents(e.GetAttribute("Title"))
                If c Is Nothing Then Continue For
                c.DisplaySize = New Size(CInt(e.GetAttribute("Width")), CInt(e.GetAttribute("Height")))
                Dim zoneIndex As Integer = CInt(e.GetAttribute("Zone"))
                Dim z As Zone = Nothing
                If zonesRead.TryGetValue(zoneIndex, z) Then
                    AddContentToZone(c, z, z.Windows.Count)
                Else
                    zonesRead(zoneIndex) = AddContentWithState(c, CType([Enum].Parse(GetType(State), e.GetAttribute("State")), State)).ParentZone
                End If
                c.AutoHidden = Boolean.Parse(e.GetAttribute("AutoHidden"))
                If Boolean.Parse(e.GetAttribute("Visible")) Then
                    c.Window.ParentZone.UpdateVisibility()
                Else
                    HideContent(c)
                End If
            Next
        End Sub

#End Region

    End Class

    ''' <summary>A panel docked at one side of the host (or filling a floating form) that stacks windows.</summary>
    Public Class Zone
        Inherits Panel

        Private ReadOnly _state As State
        Friend ReadOnly Windows As New List(Of WindowContent)
        Friend ReadOnly Splitter As New Splitter()
        Friend FloatingForm As Form

        Friend Sub New(ByVal state As State)
            _state = state
            Select Case state
                Case State.DockLeft : Dock = DockStyle.Left
                Case State.DockRight : Dock = DockStyle.Right
                Case State.DockTop : Dock = DockStyle.Top
                Case State.DockBottom : Dock = DockStyle.Bottom
                Case Else : Dock = DockStyle.Fill
            End Select
            If state <> State.Floating Then Splitter.Dock = Dock
        End Sub

        Friend ReadOnly Property State() As State
            Get
                Return _state
            End Get
        End Property

        Private ReadOnly Property Vertical() As Boolean
            Get
                Return _state <> State.DockTop AndAlso _state <> State.DockBottom
            End Get
        End Property

        Friend Sub ApplySize(ByVal size As Size)
            If _state = State.DockLeft OrElse _state = State.DockRight Then
                If size.Width > 0 Then Width = size.Width
            ElseIf _state = State.DockTop OrElse _state = State.DockBottom Then
                If size.Height > 0 Then Height = size.Height
            End If
        End Sub

        Friend Sub AddWindow(ByVal w As WindowContent, ByVal index As Integer)
            Windows.Insert(Math.Max(0, Math.Min(index, Windows.Count)), w)
            w.ParentZone = Me
            Controls.Add(w)
            PerformLayout()
        End Sub

        Friend Sub RemoveWindow(ByVal w As WindowContent)
            Windows.Remove(w)
            Controls.Remove(w)
            PerformLayout()
        End Sub

        Friend Sub UpdateCaptions()
            For Each w As WindowContent In Windows
                w.UpdateCaption()
            Next
        End Sub

        ''' <summary>Shows the windows of visible contents; the zone (and splitter or floating form) shows while any does.</summary>
        Friend Sub UpdateVisibility()
            Dim any As Boolean = False
            For Each w As WindowContent In Windows
                w.Visible = w.Content.IsVisible
                w.SetCollapsed(w.Content.AutoHidden)
                any = any OrElse w.Content.IsVisible
            Next
            If FloatingForm IsNot Nothing Then
                If any AndAlso Not FloatingForm.Visible Then FloatingForm.Show()
                If Not any AndAlso FloatingForm.Visible Then FloatingForm.Hide()
            Else
                Visible = any
                Splitter.Visible = any
            End If
            PerformLayout()
        End Sub

        Friend Sub RemoveFromHost()
            If FloatingForm IsNot Nothing Then
                FloatingForm.Controls.Remove(Me)
                FloatingForm.Dispose()
                FloatingForm = Nothing
            ElseIf Parent IsNot Nothing Then
                Parent.Controls.Remove(Splitter)
                Parent.Controls.Remove(Me)
            End If
            Splitter.Dispose()
            Dispose()
        End Sub

        ''' <summary>Visible windows share the zone; a collapsed (auto-hidden) one keeps its caption only.</summary>
        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Dim shown As New List(Of WindowContent)
            For Each w As WindowContent In Windows
                If w.Visible Then shown.Add(w)
            Next
            If shown.Count = 0 Then Return
            Dim area As Rectangle = DisplayRectangle
            Dim fixedLength As Integer = 0
            Dim sharing As Integer = 0
            For Each w As WindowContent In shown
                If w.Collapsed Then fixedLength += w.CaptionHeight Else sharing += 1
            Next
            Dim total As Integer = If(Vertical, area.Height, area.Width)
            ' Windows that share the zone all get the same length here, with no splitters between
            ' them, unlike DotNetMagic, where the user can drag the boundary between windows in a
            ' zone.
            Dim share As Integer = If(sharing = 0, 0, Math.Max(0, (total - fixedLength) \ sharing))
            Dim pos As Integer = If(Vertical, area.Top, area.Left)
            For Each w As WindowContent In shown
                Dim length As Integer = If(w.Collapsed, w.CaptionHeight, share)
                If Vertical Then
                    w.SetBounds(area.Left, pos, area.Width, length)
                Else
                    w.SetBounds(pos, area.Top, length, area.Height)
                End If
                pos += length
            Next
        End Sub

    End Class

    ''' <summary>The tool window a floating zone lives in; closing it hides its contents.</summary>
    Friend Class FloatingForm
        Inherits Form

        Private ReadOnly _manager As DockingManager
        Private ReadOnly _zone As Zone

        Friend Sub New(ByVal manager As DockingManager, ByVal zone As Zone)
            _manager = manager
            _zone = zone
            FormBorderStyle = FormBorderStyle.SizableToolWindow
            ShowInTaskbar = False
            StartPosition = FormStartPosition.CenterParent
            zone.FloatingForm = Me
            Controls.Add(zone)
        End Sub

        Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
            MyBase.OnFormClosing(e)
            If e.CloseReason <> CloseReason.UserClosing Then Return
            e.Cancel = True
            For Each w As WindowContent In _zone.Windows.ToArray()
                _manager.HideContent(w.Content)
            Next
        End Sub

    End Class

    ''' <summary>The window of one content: a caption (title, auto-hide and close buttons) above the content's control.</summary>
    Public Class WindowContent
        Inherits Panel

        Private ReadOnly _manager As DockingManager
        Private ReadOnly _content As Content
        Private ReadOnly _caption As New Panel()
        Private ReadOnly _title As New Label()
        Private ReadOnly _close As New Button()
        Private ReadOnly _pin As New Button()
        Private _zone As Zone
        Private _collapsed As Boolean

        ''' <summary>
        ''' Each window in this stub holds exactly one content, unlike DotNetMagic, where one window
        ''' can hold several contents shown as tabs.
        ''' </summary>
        Friend Sub New(ByVal manager As DockingManager, ByVal content As Content)
            _manager = manager
            _content = content
            _close.Text = "x"
            _pin.Text = "-"
            For Each b As Button In New Button() {_close, _pin}
                b.FlatStyle = FlatStyle.Flat
                b.FlatAppearance.BorderSize = 0
                b.Dock = DockStyle.Right
                b.Width = 18
                b.TabStop = False
            Next
            _title.Dock = DockStyle.Fill
            _title.TextAlign = ContentAlignment.MiddleLeft
            _title.ImageAlign = ContentAlignment.MiddleLeft
            _caption.Dock = DockStyle.Top
            _caption.BackColor = SystemColors.InactiveCaption
            _caption.Controls.Add(_title)
            _caption.Controls.Add(_pin)
            _caption.Controls.Add(_close)
            AddHandler _close.Click, Sub(sender, e) _manager.HideContent(_content)
            AddHandler _pin.Click, Sub(sender, e) _manager.ToggleContentAutoHide(_content)
            AddHandler _title.MouseUp, AddressOf Caption_MouseUp
            AddHandler _caption.MouseUp, AddressOf Caption_MouseUp
            content.Control.Dock = DockStyle.Fill
            Controls.Add(content.Control)
            Controls.Add(_caption)
            UpdateCaption()
        End Sub

        Friend ReadOnly Property Content() As Content
            Get
                Return _content
            End Get
        End Property

        ''' <summary>The zone the window sits in.</summary>
        Public Property ParentZone() As Zone
            Get
                Return _zone
            End Get
            Friend Set(ByVal value As Zone)
                _zone = value
            End Set
        End Property

        Friend ReadOnly Property CaptionHeight() As Integer
            Get
                Return _caption.Height
            End Get
        End Property

        Friend ReadOnly Property Collapsed() As Boolean
            Get
                Return _collapsed
            End Get
        End Property

        Friend Sub SetCollapsed(ByVal collapsed As Boolean)
            _collapsed = collapsed
            _content.Control.Visible = Not collapsed
            _pin.Text = If(collapsed, "+", "-")
        End Sub

        Friend Sub UpdateCaption()
            _title.Font = _manager.CaptionFont
            _title.ForeColor = _manager.InactiveTextColor
            _title.Text = If(_content.Image Is Nothing, "", "     ") & _content.Title
            _title.Image = _content.Image
            _caption.Height = _manager.CaptionFont.Height + 8
        End Sub

        ''' <summary>Gives the content's control back and leaves the zone.</summary>
        Friend Sub Release()
            Controls.Remove(_content.Control)
            If _zone IsNot Nothing Then _zone.RemoveWindow(Me)
            _zone = Nothing
            Dispose()
        End Sub

        ''' <summary>
        ''' Only a right click on the caption is handled here; a caption cannot be dragged to float
        ''' or redock its content, unlike DotNetMagic, where dragging a caption moves the content to
        ''' another side or into a floating window.
        ''' </summary>
        Private Sub Caption_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Right Then _manager.ShowContextMenu(CType(sender, Control), e.Location)
        End Sub

    End Class

End Namespace
