''' <summary>
''' Converts a System.Drawing.Font to and from XmlFont, a structure with public fields for the
''' family name, unit, size and style that XmlSerializer can write. ToFont rebuilds a Font from
''' exactly those four values.
''' </summary>
Public Class SerializableFont

    Public Shared Function SerializeFont(ByVal font As System.Drawing.Font) As XmlFont
        Dim xmlFont As New XmlFont(font)
        Return xmlFont
    End Function


    Public Shared Function DeserializeFont(ByVal font As XmlFont) As System.Drawing.Font
        Return font.ToFont()
    End Function

    Public Structure XmlFont
        Public FontFamily As String

        Public GraphicsUnit As System.Drawing.GraphicsUnit

        Public Size As Single

        Public Style As System.Drawing.FontStyle

        Public Sub New(ByVal f As System.Drawing.Font)
            ' Only the family name is kept, not the FontFamily object.
            FontFamily = f.FontFamily.Name
            GraphicsUnit = f.Unit
            Size = f.Size
            Style = f.Style
        End Sub

        Public Function ToFont() As System.Drawing.Font
            Return New System.Drawing.Font(FontFamily, Size, Style, GraphicsUnit)
        End Function
    End Structure
  End Class
