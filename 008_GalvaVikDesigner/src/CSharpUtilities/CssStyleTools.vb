Imports System.Web.UI

Namespace Global.GalvaVik.CSharpUtilities

    ''' <summary>Makes the style collection used to read and write a style="" attribute.</summary>
    Public NotInheritable Class CssStyleTools

        Private Sub New()
        End Sub

        ''' <summary>An empty collection; set Value to parse a style string, read Value to write it.</summary>
        Public Shared Function Create() As CssStyleCollection
            Return New AttributeCollection(New StateBag(True)).CssStyle
        End Function
    End Class

End Namespace
