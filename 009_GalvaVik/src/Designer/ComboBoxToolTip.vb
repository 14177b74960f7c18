' Extends a combo box so that, while its dropdown list is open, an item whose text is wider than
' the box is shown in full in a floating window laid over that item's row. When the window
' procedure receives message &H134, the handle in its LParam is treated as the list window.
' RefreshToolTip then checks the pointer is inside that window, maps its Y to an item through the
' list's scroll position, and measures the text. One ToolTipWindow is created lazily, hidden when
' the pointer leaves, the text fits or the dropdown closes, and disposed with the combo box.
Namespace Designer
    ' <summary>
    ' Shows a tooltip outside the dropdown list for the specific item at which
    ' the mouse pointer hovers.
    ' </summary>
    Friend NotInheritable Class ComboBoxToolTip
        Inherits ComboBox

#Region "Win32 API declarations"

        ''' <summary>
        ''' Explicit offsets give the four 32-bit fields the sequential layout that GetWindowRect
        ''' fills in.
        ''' </summary>
        <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Explicit)> _
        Private Structure RECT
            <System.Runtime.InteropServices.FieldOffset(0)> Friend Left As Integer
            <System.Runtime.InteropServices.FieldOffset(4)> Friend Top As Integer
            <System.Runtime.InteropServices.FieldOffset(8)> Friend Right As Integer
            <System.Runtime.InteropServices.FieldOffset(12)> Friend Bottom As Integer
        End Structure

        Private Declare Function GetWindowRect Lib "user32" (ByVal hWnd As System.IntPtr, ByRef lpRect As RECT) As Integer
        Private Declare Function GetScrollPos Lib "user32" (ByVal hWnd As System.IntPtr, ByVal nBar As Int32) As Integer

#End Region

        ' The window that will actually show our tooltip content
        Private mToolTip As ToolTipWindow

        ''' <summary>
        ''' Returns True only when the screen point lies inside the list window's rectangle, edges
        ''' included; a failed GetWindowRect returns False without hiding, while a point outside
        ''' also hides the popup.
        ''' </summary>
        Private Function PointOfInterest(ByVal pt As Point, ByVal lbhWnd As IntPtr) As Boolean
            Dim rcDD As RECT

            If GetWindowRect(lbhWnd, rcDD) = 0 Then
                Return False
            End If

            If rcDD.Left <= pt.X AndAlso rcDD.Right >= pt.X AndAlso rcDD.Top <= pt.Y AndAlso rcDD.Bottom >= pt.Y Then
                Return True
            End If

            mToolTip.Hide()
            Return False
        End Function

        ''' <summary>
        ''' Converts a client Y into an item index; offset receives the list's scroll position.
        ''' Positive Y means the list hangs below the box: offset 2, ItemHeight 15, client height
        ''' 21, Y 50 gives 1 + ceil(29/15) = 3. Results outside Items give -1.
        ''' </summary>
        Private Function IndexFromPoint(ByVal Y As Integer, ByVal lbhWnd As IntPtr, ByRef offset As Integer) As Integer
            offset = GetScrollPos(lbhWnd, 1)
            Dim itemIndex As Integer = offset - 1

            If Math.Sign(Y) = -1 Then
                ' Above the box, Y is measured from the list's top edge at -DropDownHeight: with
                ' DropDownHeight 106 and Y -100, ceil(6/15) = 1, so the result equals offset.
                itemIndex += CInt(Math.Ceiling(CDbl(Me.DropDownHeight + Y) / CDbl(Me.ItemHeight)))
            Else
                itemIndex += CInt(Math.Ceiling(CDbl(Y - Me.ClientSize.Height) / CDbl(Me.ItemHeight)))
            End If

            If itemIndex >= 0 AndAlso itemIndex < Me.Items.Count Then
                Return itemIndex
            End If

            Return -1
        End Function

        Private Sub RefreshToolTip(ByVal lbhWnd As IntPtr)
            Dim index As Integer
            Dim offset As Integer

            If mToolTip Is Nothing Then
                mToolTip = New ToolTipWindow()
            End If


            ' MousePosition is in screen coordinates, matching GetWindowRect, so the hit test must
            ' run before PointToClient.
            Dim pt As Point = Control.MousePosition
            If Not PointOfInterest(pt, lbhWnd) Then
                Return
            End If

            pt = PointToClient(pt)
            offset = -1
            index = IndexFromPoint(pt.Y, lbhWnd, offset)

            If index = -1 Then
                Return
            End If

            ' Newlines are replaced so the text is measured and drawn as a single line.
            Dim itemText As String = Me.Items(index).ToString().Replace(Environment.NewLine, "X")

            Using g As Graphics = CreateGraphics()
                Dim clientSize As Size = Me.ClientSize

                ' Only text wider than the box gets the popup; otherwise any earlier one is
                ' hidden.
                If g.MeasureString(itemText, Font).Width > clientSize.Width Then
                    If Math.Sign(pt.Y) = 1 Then
                        ' Places the popup over the hovered row: index 3, offset 2, client height
                        ' 21, ItemHeight 15 gives Y = 1 + 21 + 15 = 37.
                        pt = New Point(1, 1 + clientSize.Height + ItemHeight * (index - offset))
                    Else
                        pt = New Point(1, 1 - DropDownHeight + ItemHeight * (index - offset))
                    End If

                    pt = PointToScreen(pt)
                    ' Sized with the popup's own font, since that is the font OnPaint draws with.
                    mToolTip.Size = g.MeasureString(itemText, mToolTip.Font).ToSize()
                    mToolTip.Width += 1
                    mToolTip.Text = itemText
                    mToolTip.Location = pt
                    mToolTip.Show()
                Else
                    mToolTip.Hide()
                End If
            End Using
        End Sub

        Protected Overrides Sub WndProc(ByRef m As Message)
            ' Normal message handling runs first; the popup refresh only follows it.
            MyBase.WndProc(m)

            If m.Msg = &H134 Then
                RefreshToolTip(m.LParam)
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso mToolTip IsNot Nothing Then
                mToolTip.Dispose()
                mToolTip = Nothing
            End If

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' mToolTip stays Nothing until the first refresh, hence the check.
        ''' </summary>
        Private Sub HideToolTip(ByVal sender As Object, ByVal e As EventArgs) Handles Me.DropDownClosed
            If mToolTip IsNot Nothing Then
                mToolTip.Hide()
            End If
        End Sub

        ' <summary>
        ' For showing the tooltip content.
        ' </summary>
        Private Class ToolTipWindow
            Inherits Control

#Region "Win32 API declarations"

            Private Declare Function SetParent Lib "user32" (ByVal hWndChild As System.IntPtr, ByVal hWndNewParent As System.IntPtr) As Integer
            Private Declare Function ShowWindow Lib "user32" (ByVal hWnd As System.IntPtr, ByVal nCmdShow As Integer) As Integer
            Private Declare Function SendMessage Lib "user32" (ByVal hWnd As System.IntPtr, ByVal Msg As Integer, ByVal wParam As System.IntPtr, ByRef lParam As System.IntPtr) As System.IntPtr

#End Region

            Friend Sub New()
                MyBase.New()
                BackColor = SystemColors.Info
            End Sub

            ''' <summary>
            ''' Creates the handle if needed and detaches a hidden window from any parent so it
            ''' shows as a top-level window; Invalidate repaints the new text.
            ''' </summary>
            Friend Shadows Sub Show()
                If Handle.Equals(IntPtr.Zero) Then CreateControl()
                Dim hWnd As IntPtr = Handle

                If Not Visible Then
                    SetParent(hWnd, IntPtr.Zero)
                End If

                ShowWindow(hWnd, 1)
                Invalidate()
            End Sub

            ''' <summary>
            ''' Topmost, tool-window and no-activate styles with no parent let the popup float above
            ''' the list without taking focus.
            ''' </summary>
            Protected Overrides ReadOnly Property CreateParams() As CreateParams
                Get
                    Const WS_EX_TOPMOST As Integer = &H8
                    Const WS_EX_TOOLWINDOW As Integer = &H80
                    Const WS_EX_NOACTIVATE As Integer = &H8000000

                    Dim cp As CreateParams = MyBase.CreateParams
                    cp.ExStyle = (cp.ExStyle Or WS_EX_TOPMOST Or WS_EX_TOOLWINDOW Or WS_EX_NOACTIVATE)
                    cp.Parent = IntPtr.Zero
                    Return cp
                End Get
            End Property

            Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
                MyBase.OnPaint(e)

                If String.IsNullOrEmpty(Me.Text) Then
                    Return
                End If

                Using sb As Brush = New SolidBrush(Me.ForeColor)
                    e.Graphics.DrawString(Text, Font, sb, ClientRectangle)
                End Using

                ' Width and height minus one keep the right and bottom border lines inside the
                ' client area.
                e.Graphics.DrawRectangle(SystemPens.ControlDarkDark, 0, 0, ClientRectangle.Width - 1, ClientRectangle.Height - 1)
            End Sub
        End Class
    End Class
End Namespace
