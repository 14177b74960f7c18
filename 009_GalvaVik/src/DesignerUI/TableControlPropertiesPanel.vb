' Declares the table control properties panel's layout constants, nine untyped previous-value
' slots and string keys, including keys for paging consumers. The layout values and first two keys
' repeat those in ButtonControlPropertiesPanel.
Namespace DesignerUI

    Partial Friend Class TableControlPropertiesPanel

        Friend _controlName As String
        Friend Const LeftMargin As Integer = 0
        Friend Const RowHeight As Integer = 24
        Friend Const TopMargin As Integer = 0
        ''' <summary>
        ''' Typed Object, so stored values are boxed and need casts when read back.
        ''' </summary>
        Friend _previousValue1 As Object
        Friend _previousValue2 As Object
        Friend _previousValue3 As Object
        Friend _previousValue4 As Object
        Friend _previousValue5 As Object
        Friend _previousValue6 As Object
        Friend _previousValue7 As Object
        Friend _previousValue8 As Object
        Friend _previousValue9 As Object
        ''' <summary>
        ''' These values match the same-named keys in ButtonControlPropertiesPanel.
        ''' </summary>
        Friend Const TableControlKey As String = "InternalUse:TableControl"
        Friend Const HiliteSettingsKey As String = "HiliteSettings"
        ''' <summary>
        ''' Each consumer key is a paging item name followed by -Consumers; CurrentPageKey below is
        ''' the bare name without the suffix.
        ''' </summary>
        Friend Const CurrentPageConsumers As String = "CurrentPage-Consumers"
        Friend Const FirstPageConsumers As String = "FirstPage-Consumers"
        Friend Const LastPageConsumers As String = "LastPage-Consumers"
        Friend Const NextPageConsumers As String = "NextPage-Consumers"
        Friend Const PageSizeConsumers As String = "PageSize-Consumers"
        Friend Const PreviousPageConsumers As String = "PreviousPage-Consumers"
        Friend Const TotalItemsConsumers As String = "TotalItems-Consumers"
        Friend Const TotalPagesConsumers As String = "TotalPages-Consumers"
        Friend Const LastItemConsumers As String = "LastItem-Consumers"
        Friend Const FirstItemConsumers As String = "FirstItem-Consumers"
        Friend Const CurrentPageKey As String = "CurrentPage"

    End Class

End Namespace
