' Defines two sets of fixed string keys. The first names kinds of customization, such as pages,
' table and record controls and their C# constructor variants. The second names kinds of variable
' a customization can refer to. Each value equals its constant name except SignInPageClass.
Namespace Designer
     Friend Class CustomizationTypes
        ''' <summary>
        ''' These are Const, so each value is compiled into the code that uses it, and changing a
        ''' value changes the key every caller compares against.
        ''' </summary>
        Friend Const Page As String = "Page"
        Friend Const RecordControl As String = "RecordControl"
        Friend Const TableControl As String = "TableControl"
        Friend Const CSharpPageConstructor As String = "CSharpPageConstructor"
        Friend Const CSharpTableControlConstructor As String = "CSharpTableControlConstructor"
        Friend Const CSharpRecordControlConstructor As String = "CSharpRecordControlConstructor"
        Friend Const DataAccessClass As String = "DataAccessClass"
        Friend Const SQLAccessClass As String = "SQLAccessClass"
        Friend Const BasePage As String = "BasePage"
        ' already defined in CSharp constructor, adding here for VB lookup
        Friend Const SignInPageClass As String = "SignIn"
        Friend Const InstructionsOnly As String = "InstructionsOnly"
        Friend Const RecordClass As String = "RecordClass"
        Friend Const CSharpRecordClassConstructor As String = "CSharpRecordClassConstructor"
        Friend Const CSharpSignInPageClassConstructor As String = "CSharpSignInPageClassConstructor"
    End Class

    ''' <summary>
    ''' RecordControl and TableControl also appear in CustomizationTypes with identical strings, so
    ''' a value alone cannot tell which set it came from.
    ''' </summary>
    Friend Class CustomizationVariableTypes
        Friend Const UniqueId As String = "UniqueId"
        Friend Const ResourceValue As String = "ResourceValue"
        Friend Const File As String = "File"
        Friend Const Button As String = "Button"
        Friend Const ColumnType As String = "ColumnType"
        Friend Const Control As String = "Control"
        Friend Const FieldLabel As String = "FieldLabel"
        Friend Const FieldName As String = "FieldName"
        Friend Const FieldValue As String = "FieldValue"
        Friend Const Filter As String = "Filter"
        Friend Const DropDownList As String = "DropDownList"
        Friend Const Table As String = "Table"
        Friend Const TableName As String = "TableName"
        Friend Const ListItem As String = "ListItem"
        Friend Const CrystalReportsClass As String = "CrystalReportsClass"
        Friend Const RecordControl As String = "RecordControl"
        Friend Const TableControl As String = "TableControl"
        Friend Const RecordControlClass As String = "RecordControlClass"
        Friend Const TableControlClass As String = "TableControlClass"
        Friend Const ButtonControl As String = "ButtonControl"
    End Class
End Namespace
