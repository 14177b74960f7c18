' String constants naming the kinds of item a resource lookup can address, plus the UniqueId and
' ResourceValue attribute names. Each value is its constant's name without the Lookup or Attribute
' suffix; for example, DropDownListLookup is "DropDownList". Being Const, the values are compiled
' into the code that references them.
Namespace Designer

    Class ResourceLookupNames
        Friend Const UniqueIdAttribute As String = "UniqueId"
        Friend Const ResourceValueAttribute As String = "ResourceValue"
        Friend Const FileLookup As String = "File"
        Friend Const ButtonLookup As String = "Button"
        Friend Const ColumnTypeLookup As String = "ColumnType"
        Friend Const ControlLookup As String = "Control"
        Friend Const FieldLabelLookup As String = "FieldLabel"
        Friend Const FieldNameLookup As String = "FieldName"
        Friend Const FieldValueLookup As String = "FieldValue"
        Friend Const FilterLookup As String = "Filter"
        Friend Const DropDownListLookup As String = "DropDownList"
        Friend Const TableLookup As String = "Table"
        Friend Const TableNameLookup As String = "TableName"
        Friend Const ListItemLookup As String = "ListItem"
        Friend Const CrystalReportsClassLookup As String = "CrystalReportsClass"

        ''' <summary>
        ''' Control-level and class-level kinds are separate values: "RecordControl" and
        ''' "RecordControlClass" never compare equal.
        ''' </summary>
        Friend Const RecordControlLookup As String = "RecordControl"
        Friend Const TableControlLookup As String = "TableControl"

        Friend Const RecordControlClassLookup As String = "RecordControlClass"
        Friend Const TableControlClassLookup As String = "TableControlClass"

        Friend Const ButtonControlLookup As String = "ButtonControl"

    End Class

End Namespace
