' Stand-in for Khendys.Controls.ExRichTextBox: a RichTextBox that appends RTF fragments and inserts
' images at the caret. A fragment is read by a second rich text box and its text appended run by
' run with each run's font and colour; an image goes in as an RTF picture (PNG data).

Namespace Controls

    Public Class ExRichTextBox
        Inherits RichTextBox

        ''' <summary>Appends an RTF fragment (e.g. "{\b text}") at the end of the document.</summary>
        Public Sub AppendTextAsRtf(ByVal rtf As String)
            Using parsed As New RichTextBox()
                parsed.Rtf = "{\rtf1\ansi " & rtf & "}"
                Dim text As String = parsed.Text.TrimEnd(Microsoft.VisualBasic.ControlChars.Lf)
                Dim runStart As Integer = 0
                While runStart < text.Length
                    parsed.Select(runStart, 1)
                    Dim runFont As Font = parsed.SelectionFont
                    Dim runColor As Color = parsed.SelectionColor
                    Dim runEnd As Integer = runStart + 1
                    While runEnd < text.Length
                        parsed.Select(runEnd, 1)
                        If Not Object.Equals(parsed.SelectionFont, runFont) OrElse parsed.SelectionColor <> runColor Then Exit While
                        runEnd += 1
                    End While
                    Dim at As Integer = TextLength
                    AppendText(text.Substring(runStart, runEnd - runStart))
                    [Select](at, runEnd - runStart)
                    If runFont IsNot Nothing Then SelectionFont = runFont
                    SelectionColor = runColor
                    runStart = runEnd
                End While
            End Using
            [Select](TextLength, 0)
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
