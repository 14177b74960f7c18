Imports GalvaVik.DesignerUI.Controls
Namespace DesignerUI.PageBuilder

    ' ==================================================================================================
    ' TotalInfo Class 
    ' Designer specific info for Total object on the design and preview page
    ' ==================================================================================================
    Friend Class BaseTotalInfo
        Inherits BaseDataInfo

        ''' <summary>
        ''' Passes name, item and index straight to BaseDataInfo; item is ByRef, but this
        ''' constructor does not assign it.
        ''' </summary>
        Friend Sub New(ByVal name As String,
                        ByRef item As HTMLEditor.BaseItem,
                        ByVal index As Long)
            MyBase.New(name, item, index)
            ' Others will come from the base class
        End Sub

    End Class
End Namespace
