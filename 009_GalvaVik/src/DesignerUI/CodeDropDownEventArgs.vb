Namespace DesignerUI

    ''' <summary>
    '''  Code Drop Down Event Arguments
    ''' </summary>
    Public Class CodeDropDownEventArgs

        ''' <summary>
        ''' Friend fields, visible only in this assembly. They start as False and Nothing until set.
        ''' </summary>
        Friend IsAddButton As Boolean
        Friend textToInsert As String
        Friend IsDraggable As Boolean

    End Class

End Namespace
