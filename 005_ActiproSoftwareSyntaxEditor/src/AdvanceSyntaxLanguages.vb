''' <summary>
''' The VB language of the code editors and of the project resolver's source files.
''' </summary>
Public Class AdvanceVBSyntaxLanguage
    Inherits Addons.VB.VBSyntaxLanguage
End Class

''' <summary>
''' The C# language of the code editors and of the project resolver's source files.
''' </summary>
Public Class AdvanceCSharpSyntaxLanguage
    Inherits Addons.CSharp.CSharpSyntaxLanguage
End Class
