' Declares layout constants, nine untyped previous-value slots and two string keys for the button
' control properties panel's partial class.
Namespace DesignerUI

    Partial Friend Class ButtonControlPropertiesPanel

        Friend _controlName As String
        Friend Const LeftMargin As Integer = 0
        Friend Const RowHeight As Integer = 24
        Friend Const TopMargin As Integer = 0
        Friend Const ColumnSpacing As Integer = 2
        Friend Const LabelWidth As Integer = 146
        Friend Const RowSpacing As Integer = 4
        ''' <summary>
        ''' The nine previous-value slots are typed Object, so any value type stored in them is
        ''' boxed and must be cast back when read.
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
        Friend Const TableControlKey As String = "InternalUse:TableControl"
        Friend Const HiliteSettingsKey As String = "HiliteSettings"

    End Class

End Namespace
