' Carries print layout settings: orientation, fit-to-page, an Integer page-break value, a title,
' and rows of band strings.
Namespace DesignerUI
#Region "Database Printing"

Friend Class AAAAAr2
    Inherits Global.t

    Friend IsLandscape As Boolean
    Friend FitToPage As Boolean
    Friend PageBreakAfter As Integer
    Friend Title As String
    Friend HorizontalBands As List(Of List(Of String))

End Class

#End Region

End Namespace
