Imports System.IO

Namespace DesignerUI
''' <summary>
''' Path helpers of the binders: layout references are written relative to the folder of the
''' layout file open in the binding wizard, with backslashes (e.g. "..\Shared\Header.ascx").
''' </summary>
Friend Class BinderUIUtils

    ''' <summary>
    ''' The chosen file relative to the folder of the layout open in the binding wizard.
    ''' </summary>
    Friend Shared Function ConvertFullPathToLayoutRelativePath(ByVal fullPath As String) As String
        Dim layoutFolder As String = Path.GetDirectoryName(BindingWizard.Instance.FullLayoutPath)
        Dim fromUri As New Uri(layoutFolder.TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar)
        Dim relative As String = Uri.UnescapeDataString(fromUri.MakeRelativeUri(New Uri(fullPath)).ToString())
        Return relative.Replace("/", "\")
    End Function

    ''' <summary>
    ''' The full path of a reference written relative to the folder of the given layout file.
    ''' </summary>
    Friend Shared Function GetFullPath(ByVal layoutPath As String, ByVal relativePath As String) As String
        Dim relative As String = relativePath.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(layoutPath), relative))
    End Function

End Class
End Namespace
