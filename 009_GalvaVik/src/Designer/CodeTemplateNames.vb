' String constants for three control kinds (Page, RecordControl, TableControl) and for code
' template names, substituted into referencing code at compile time.
Namespace Designer

    Class CodeTemplateNames
        Friend Const PageKind As String = "Page"
        Friend Const RecordControlKind As String = "RecordControl"
        Friend Const TableControlKind As String = "TableControl"

        Friend Const CSharpPageConstructorTemplate As String = "CSharpPageConstructor"
        Friend Const CSharpTableControlConstructorTemplate As String = "CSharpTableControlConstructor"
        Friend Const CSharpRecordControlConstructorTemplate As String = "CSharpRecordControlConstructor"
        Friend Const DataAccessClassTemplate As String = "DataAccessClass"
        ''' <summary>
        ''' The text is upper-case "SQLAccessClass", unlike the constant's name, so a case-sensitive
        ''' lookup has to use that spelling.
        ''' </summary>
        Friend Const SqlAccessClassTemplate As String = "SQLAccessClass"
        Friend Const BasePageTemplate As String = "BasePage"
        Friend Const SignInTemplate As String = "SignIn"
        Friend Const InstructionsOnlyTemplate As String = "InstructionsOnly"
        Friend Const RecordClassTemplate As String = "RecordClass"
        Friend Const CSharpRecordClassConstructorTemplate As String = "CSharpRecordClassConstructor"
        Friend Const CSharpSignInPageClassConstructorTemplate As String = "CSharpSignInPageClassConstructor"
    End Class

End Namespace
