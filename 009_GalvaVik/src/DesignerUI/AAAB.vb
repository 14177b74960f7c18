' Extends AAu with naming constants: a .NET suffix, primary-key labels, a control-name token, a
' methods directory, page and class labels, and a base-class suffix. It also holds a lookup name,
' section text, a file timestamp, and a private entry type that pairs a name, type, signature and
' file.
Namespace DesignerUI
Friend Class AAAB
    Inherits AAu

#Region "Consts"
    ''' <summary>
    ''' The leading space lets it be appended directly: "Page" &amp; SERVER_SIDE_LANGUAGE gives
    ''' "Page (.NET)".
    ''' </summary>
    Friend Const SERVER_SIDE_LANGUAGE As String = " (.NET)"
    Friend Const WITH_PK As String = "With Primary Key"
    Friend Const WITHOUT_PK As String = "Without Primary Key"

    ''' <summary>
    ''' Any text substitution must match this token exactly, including the dollar sign and braces.
    ''' </summary>
    Friend Const GENERIC_CONTROL_NAME As String = "${ControlName}"

    ''' <summary>
    ''' Appending a file name needs no extra separator. However, Path.Combine(root, this) treats a
    ''' leading backslash as rooted and drops root.
    ''' </summary>
    Friend Const METHODS_FUNCTIONS_PROPERTIES_DIR As String = "\DesignerUI\CodeTelescope\MethodsFunctionsProperties\"

    Friend Const PAGE As String = "Page"
    Friend Const TABLE_CLASS_TXT As String = "Table Class"
    Friend Const RECORD_CLASS_TXT As String = "Record Class"

    ''' <summary>
    ''' For example, "Customers" &amp; BASE_CLASS_SUFFIX_TXT gives "Customers_Base".
    ''' </summary>
    Friend Const BASE_CLASS_SUFFIX_TXT As String = "_Base"

#End Region

#Region "Variables"

    Friend lookupName As String

    Private Class LookupEntry
        Friend name As String
        Friend typeName As String
        Friend signature As String

        Friend fileName As String
    End Class
    Friend Const IDENTIFIER As String = "identifier"

    Friend section As String
    ''' <summary>
    ''' A DateTime field holds DateTime.MinValue until it is set.
    ''' </summary>
    Friend SBFileModifiedTimeLocal As DateTime

#End Region

End Class

End Namespace
