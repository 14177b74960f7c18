''' <summary>
''' Draws a horizontal highlight-coloured line with a small oval marker whose position shows how
''' deep a tree node sits relative to a given tree size. Initialize computes the line length and
''' marker offset from the control width and the node's depth, and the Paint handler draws both from
''' those stored values, so Initialize must run before a repaint reflects a new node.
''' </summary>
Friend Class ZoomIndicator

    Private _indicatorLength As Integer
    Private _position As Integer

    Friend Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Depth is counted by walking Parent links. E.g. width 100, treeSize 5, depth 2 gives 100 * 2
    ''' \ 4 = 50; the marker is pulled in from 100 to 97 and from 0 to 2 so the oval stays inside
    ''' the control.
    ''' </summary>
    Friend Sub Initialize(ByVal currentTreeNode As TreeNode, ByVal treeSize As Integer)

        Me.SuspendLayout()

        If currentTreeNode Is Nothing Or treeSize = 0 Then
            Me._indicatorLength = Me.Size.Width
            Me._position = 2
        Else
            Dim indexOfCurrentNode As Integer = 0
            Dim currentTreeNodeTemp As TreeNode = currentTreeNode

            While currentTreeNodeTemp.Parent IsNot Nothing
                currentTreeNodeTemp = currentTreeNodeTemp.Parent
                indexOfCurrentNode = indexOfCurrentNode + 1
            End While

            Me._indicatorLength = Me.Size.Width
            If treeSize < 2 Then
                Me._position = Me._indicatorLength
            Else
                Me._position = Me._indicatorLength * indexOfCurrentNode \ (treeSize - 1)
            End If
            If Me._position = Me._indicatorLength Then
                Me._position = Me._position - 3
            End If
            If Me._position = 0 Then
                Me._position = 2
            End If
        End If

        Me.ResumeLayout(True)
    End Sub

    Private Sub DrawLine(ByVal fromPoint As Point, ByVal Length As Integer, ByVal pea As PaintEventArgs)
        Dim myPen As Pen
        myPen = New Pen(SystemColors.Highlight, 2)
        Dim toPoint As New Point(fromPoint.X + Length, fromPoint.Y)
        pea.Graphics.DrawLine(myPen, fromPoint, toPoint)
        myPen.Dispose()
    End Sub

    Private Sub DrawIndicator(ByVal position As Point, ByVal pea As PaintEventArgs)
        Dim myBrush As Brush = SystemBrushes.Highlight
        Dim myRectangle As New RectangleF(position.X - 3, position.Y - 5, 6, 9)
        pea.Graphics.FillEllipse(myBrush, myRectangle)
    End Sub

    Private Sub ZoomIndicator_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint, Me.Paint
        Dim startPoint As New Point(0, 5)
        DrawLine(startPoint, Me._indicatorLength, e)
        startPoint = New Point(Me._position, 5)
        DrawIndicator(startPoint, e)
    End Sub

End Class
