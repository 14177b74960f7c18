' Shares page-building state across the process. It holds a table of page layouts, relative header
' and footer HTML paths, current and default page definitions, and original and working header
' templates. It also holds a field map key and ordering, a site design, and enums for field
' direction and field order.
Namespace DesignerUI
Friend Class AAAAa

    ''' <summary>
    ''' The table is created at its declaration, so it is never Nothing before first use.
    ''' </summary>
    Friend Shared pageLayouts As Hashtable = New Hashtable

    ''' <summary>
    ''' File APIs resolve this relative path against the process's current directory, starting one
    ''' level up.
    ''' </summary>
    Friend Const HEADER_HTML_FILE As String = _
                                "..\Header and Footer\Header.html"
    Friend Const FOOTER_HTML_FILE As String = _
                                "..\Header and Footer\Footer.html"

    Friend Shared currentPageDefinition As GalvaVik.Designer.PageDefinition
    Friend Shared defaultPageDefinition As GalvaVik.Designer.PageDefinition
    Friend Shared originalFooterTemplate As String
    Friend Shared fieldMapKey As GalvaVik.Designer.W.x
    Friend Shared fieldOrdering As ArrayList

    Friend Shared siteDesign As GalvaVik.Designer.w
    Friend Shared originalHeaderTemplate As String
    Friend Shared headerTemplate As String

    Friend Enum FieldDirection
        Down = 0
        Across = 1
    End Enum

    Friend Enum FieldOrder
        BestFit = 0
        DatabaseFieldOrder = 1
    End Enum

End Class

End Namespace
