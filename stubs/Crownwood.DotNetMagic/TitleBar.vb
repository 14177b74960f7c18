' Stand-in for Crownwood.DotNetMagic.Controls.TitleBar and its enums: a caption bar that paints its
' Text followed by PostText on a gradient (BackColor to GradientActiveColor in the direction given)
' while Active, and in the inactive colours otherwise.

Imports Crownwood.DotNetMagic.Common

Namespace Controls

    ''' <summary>The angle of the gradient in degrees; None paints one colour.</summary>
    Public Enum GradientDirection
        None = -1
        LeftToRight = 0
        TopToBottom = 90
        RightToLeft = 180
        BottomToTop = 270
    End Enum

    Public Enum GradientColoring
        None
    End Enum

    Public Enum ActAsButton
        None
        WholeControl
    End Enum

    Public Class TitleBar
        Inherits Control

        Private _postText As String = ""
        Private _active As Boolean = True
        Private _gradientActiveColor As Color = SystemColors.ActiveCaption
        Private _inactiveBackColor As Color = SystemColors.InactiveCaption
        Private _inactiveForeColor As Color = SystemColors.InactiveCaptionText
        Private _gradientDirection As GradientDirection = GradientDirection.None

        Public Sub New()
            SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
        End Sub

        ''' <summary>Text painted after Text.</summary>
        Public Property PostText() As String
            Get
                Return _postText
            End Get
            Set(ByVal value As String)
                _postText = If(value, "")
                Invalidate()
            End Set
        End Property

        Public Property Active() As Boolean
            Get
                Return _active
            End Get
            Set(ByVal value As Boolean)
                _active = value
                Invalidate()
            End Set
        End Property

        Public Property GradientActiveColor() As Color
            Get
                Return _gradientActiveColor
            End Get
            Set(ByVal value As Color)
                _gradientActiveColor = value
                Invalidate()
            End Set
        End Property

        Public Property InactiveBackColor() As Color
            Get
                Return _inactiveBackColor
            End Get
            Set(ByVal value As Color)
                _inactiveBackColor = value
                Invalidate()
            End Set
        End Property

        Public Property InactiveForeColor() As Color
            Get
                Return _inactiveForeColor
            End Get
            Set(ByVal value As Color)
                _inactiveForeColor = value
                Invalidate()
            End Set
        End Property

        Public Property GradientDirection() As GradientDirection
            Get
                Return _gradientDirection
            End Get
            Set(ByVal value As GradientDirection)
                _gradientDirection = value
                Invalidate()
            End Set
        End Property

        ' Look settings kept as given.
        Public Property Style As VisualStyle
        Public Property GradientColoring As GradientColoring
        ''' <summary>
        ''' Style and ActAsButton are only stored here, so WholeControl gives the bar no button
        ''' behaviour or pressed look, unlike DotNetMagic's TitleBar.
        ''' </summary>
        Public Property ActAsButton As ActAsButton

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            Dim r As Rectangle = ClientRectangle
            If r.Width > 0 AndAlso r.Height > 0 Then
                If Not _active Then
                    Using b As New SolidBrush(_inactiveBackColor)
                        e.Graphics.FillRectangle(b, r)
                    End Using
                ElseIf _gradientDirection = GradientDirection.None Then
                    Using b As New SolidBrush(BackColor)
                        e.Graphics.FillRectangle(b, r)
                    End Using
                Else
                    Using b As New Drawing2D.LinearGradientBrush(r, BackColor, _gradientActiveColor, CSng(_gradientDirection))
                        e.Graphics.FillRectangle(b, r)
                    End Using
                End If
                Dim caption As String = Text & If(_postText.Length > 0, " " & _postText, "")
                TextRenderer.DrawText(e.Graphics, caption, Font, Rectangle.Inflate(r, -4, 0), If(_active, ForeColor, _inactiveForeColor), _
                    TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
            End If
            MyBase.OnPaint(e)
        End Sub

    End Class

End Namespace
