' Name fragments and a kind-of-file enumeration for generated output: the "Base" suffix, the
' "App_Code" folder, the "I" interface prefix and lower-case keywords such as "table" and "sql".
Namespace Designer

    Class GeneratedFileNames
        Friend Const BaseSuffix As String = "Base"
        Friend Const AppCodeFolder As String = "App_Code"
        Friend Const InterfacePrefix As String = "I"

        Friend Const TableKeyword As String = "table"
        Friend Const RecordKeyword As String = "record"
        Friend Const AccessKeyword As String = "access"
        Friend Const ViewKeyword As String = "view"
        Friend Const QueryKeyword As String = "query"
        Friend Const SqlKeyword As String = "sql"

        ''' <summary>
        ''' Members take ordinals 0 to 20 in declared order (Page is 0, Solution 16,
        ''' MasterGenericCodebehind 20), so inserting a member shifts every later number.
        ''' </summary>
        Friend Enum GeneratedFileType
            Page
            PageGeneratedClass
            PageSafeClass
            PageGenericCodebehind
            PageDesignerCodeBehind
            ControlsClass
            Component
            ComponentGeneratedClass
            ComponentSafeClass
            ComponentDesignerCodeBehind
            ComponentGenericCodebehind
            StoredProcedure
            GeneratedCode
            SafeCode
            Code
            Project
            Solution
            Master
            MasterGeneratedClass
            MasterSafeClass
            MasterGenericCodebehind
        End Enum
    End Class

End Namespace
