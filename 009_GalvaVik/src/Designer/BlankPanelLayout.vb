Namespace Designer

    ''' <summary>
    ''' The layout of a blank panel placed in another layout: its prototype is one untyped row of
    ''' one empty cell, of the Blank type. Callers name it and say which panel control holds it.
    ''' </summary>
    Friend Class BlankPanelLayout
        Inherits BaseLayout

        Friend Sub New(ByVal parentLayout As DataLayout, ByVal deviceSize As Cdf.Constants.DeviceSizeEnum)
            MyBase.New(Nothing, deviceSize)
            ParentDataLayout = parentLayout
        End Sub

        Public Overrides Function GetPrototype() As DataLayout
            Dim prototype As DataLayout = MyBase.GetPrototype()
            prototype.Type = LayoutType.Blank
            Return prototype
        End Function

    End Class

End Namespace
