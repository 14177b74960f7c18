' Stand-in for AjaxControlToolkit.HTMLEditor.Editor: the rich-text editor control, here a plain
' div; the designer only derives its property-grid entry for rich text boxes from it.

Namespace HTMLEditor

    ''' <summary>
    ''' The rich-text editor web control, rendered as a div.
    ''' </summary>
    Public Class Editor
        Inherits WebControl

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub
    End Class

End Namespace
