' Stand-in for Crownwood.DotNetMagic.Common: the VisualStyle of the controls and ResourceHelper,
' which cuts a bitmap strip embedded in an assembly into an image list.

Namespace Common

    Public Enum VisualStyle
        IDE
        Plain
        Office2003
    End Enum

    Public NotInheritable Class ResourceHelper

        ''' <summary>
        ''' Loads the bitmap resource <paramref name="resourceName"/> of the assembly that holds
        ''' <paramref name="assemblyType"/> (looked up beside the type, else by its file name) and
        ''' cuts it into images of <paramref name="imageSize"/>; the pixel at
        ''' <paramref name="transparentPixel"/> gives the transparent colour.
        ''' </summary>
        Public Shared Function LoadBitmapStrip(ByVal assemblyType As Type, ByVal resourceName As String, ByVal imageSize As Size, ByVal transparentPixel As Point) As ImageList
            Dim asm As Reflection.Assembly = assemblyType.Assembly
            Dim stream As IO.Stream = asm.GetManifestResourceStream(assemblyType, resourceName)
            If stream Is Nothing Then
                For Each name As String In asm.GetManifestResourceNames()
                    If name = resourceName OrElse name.EndsWith("." & resourceName, StringComparison.OrdinalIgnoreCase) Then
                        stream = asm.GetManifestResourceStream(name)
                        Exit For
                    End If
                Next
            End If
            If stream Is Nothing Then Throw New ArgumentException("The assembly " & asm.GetName().Name & " holds no resource " & resourceName & ".", "resourceName")

            Dim images As New ImageList()
            images.ImageSize = imageSize
            images.ColorDepth = ColorDepth.Depth32Bit
            Using stream
                Dim strip As New Bitmap(stream)
                images.TransparentColor = strip.GetPixel(transparentPixel.X, transparentPixel.Y)
                images.Images.AddStrip(strip)
            End Using
            Return images
        End Function

    End Class

End Namespace
