' Stand-in for Genghis.Windows.Forms.CoolMenuItem: a MenuItem that can carry an image. An item
' with an image draws itself (image at the left, checked frame, text with its access key and the
' shortcut at the right); an item without one is drawn by Windows Forms as usual. Made from a
' MenuItem, it takes that item's text, shortcut and click handlers.

Namespace Windows.Forms

    Public Class CoolMenuItem
        Inherits MenuItem

        Private Const ImageSize As Integer = 16
        Private _image As Image

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal text As String)
            MyBase.New(text)
        End Sub

        Public Sub New(ByVal item As MenuItem)
            MyBase.New()
            CloneMenu(item)
        End Sub

        Public Property Image() As Image
            Get
                Return _image
            End Get
            Set(ByVal value As Image)
                _image = value
                OwnerDraw = value IsNot Nothing
            End Set
        End Property

        Private Function ShortcutText() As String
            If Not ShowShortcut OrElse Shortcut = Shortcut.None Then Return ""
            Return TypeDescriptor.GetConverter(GetType(Keys)).ConvertToString(CType(Shortcut, Keys))
        End Function

        Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
            MyBase.OnMeasureItem(e)
            Dim font As Font = SystemInformation.MenuFont
            Dim textSize As Size = TextRenderer.MeasureText(Text, font)
            Dim keySize As Size = TextRenderer.MeasureText(ShortcutText(), font)
            e.ItemHeight = Math.Max(textSize.Height, ImageSize) + 6
            e.ItemWidth = ImageSize + 12 + textSize.Width + If(keySize.Width > 0, keySize.Width + 24, 0)
        End Sub

        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            MyBase.OnDrawItem(e)
            Dim g As Graphics = e.Graphics
            Dim selected As Boolean = (e.State And DrawItemState.Selected) = DrawItemState.Selected
            Dim back As Color = If(selected AndAlso Enabled, SystemColors.Highlight, SystemColors.Menu)
            Dim fore As Color = If(Not Enabled, SystemColors.GrayText, If(selected, SystemColors.HighlightText, SystemColors.MenuText))
            Using b As New SolidBrush(back)
                g.FillRectangle(b, e.Bounds)
            End Using

            Dim imageRect As New Rectangle(e.Bounds.X + 3, e.Bounds.Y + (e.Bounds.Height - ImageSize) \ 2, ImageSize, ImageSize)
            If Checked Then ControlPaint.DrawBorder3D(g, Rectangle.Inflate(imageRect, 2, 2), Border3DStyle.SunkenOuter)
            If _image IsNot Nothing Then
                If Enabled Then
                    g.DrawImage(_image, imageRect)
                Else
                    ControlPaint.DrawImageDisabled(g, New Bitmap(_image, ImageSize, ImageSize), imageRect.X, imageRect.Y, back)
                End If
            End If

            Dim font As Font = SystemInformation.MenuFont
            Dim textRect As New Rectangle(imageRect.Right + 8, e.Bounds.Y, e.Bounds.Right - imageRect.Right - 12, e.Bounds.Height)
            TextRenderer.DrawText(g, Text, font, textRect, fore, TextFormatFlags.Left Or TextFormatFlags.VerticalCenter)
            Dim keys As String = ShortcutText()
            If keys.Length > 0 Then TextRenderer.DrawText(g, keys, font, textRect, fore, TextFormatFlags.Right Or TextFormatFlags.VerticalCenter)
        End Sub

    End Class

End Namespace
