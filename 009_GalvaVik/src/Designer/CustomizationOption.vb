' Extends CustomizationItemBase with Friend selected and modified flags and a text value.
Namespace Designer

    Friend Class CustomizationOption
        Inherits CustomizationItemBase

        Friend _isSelected As Boolean
        Friend _isModified As Boolean
        Friend _text As String

    End Class

End Namespace
