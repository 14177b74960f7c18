' Stand-in for Khendys.Controls.ExRichTextBox: a RichTextBox that appends RTF fragments and inserts
' images at the caret. An image goes into the document as an RTF picture (PNG data).

Namespace Controls

    Public Class ExRichTextBox
        Inherits RichTextBox

        ''' <summary>Appends an RTF fragment (e.g. "{\b text}") at the end of the document.</summary>
        Public Sub AppendTextAsRtf(ByVal rtf As String)
            [Select](TextLength, 0)
            SelectedRtf = "{\rtf1\ansi " & rtf & "}"
        End Sub

        ''' <summary>Inserts an image at the caret.</summary>
        Public Sub InsertImage(ByVal image As Image)
            If image Is Nothing Then Return
            Dim data As Byte()
            Using ms As New MemoryStream()
                image.Save(ms, Imaging.ImageFormat.Png)
                data = ms.ToArray()
            End Using
            ' Twips at the image's resolution (96 dpi when it states none).
            Dim twipsW As Integer = CInt(image.Width * 1440 / If(image.HorizontalResolution > 0, image.HorizontalResolution, 96))
            Dim twipsH As Integer = CInt(image.Height * 1440 / If(image.VerticalResolution > 0, image.VerticalResolution, 96))
            Dim rtf As New StringBuilder("{\rtf1\ansi {\pict\pngblip")
            rtf.Append("\picw").Append(image.Width).Append("\pich").Append(image.Height)
            rtf.Append("\picwgoal").Append(twipsW).Append("\pichgoal").Append(twipsH).Append(" ")
            For Each b As Byte In data
                rtf.Append(b.ToString("x2"))
            Next
            rtf.Append("}}")
            SelectedRtf = rtf.ToString()
        End Sub

    End Class

End Namespace
