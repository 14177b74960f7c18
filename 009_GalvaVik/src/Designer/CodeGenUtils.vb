' Maps a CodeLanguage value to the literal text that generated code needs in that language: the
' null literal, the self-reference keyword, the line comment prefix and the documentation comment
' prefix. Each function is a shared Select Case lookup. A language without an entry throws
' ArgumentOutOfRangeException rather than getting a default.
Imports System.Management

Namespace Designer

Friend NotInheritable Class CodeGenUtils
	
   Private Const THIS_KEYWORD_VB As String = "Me"
   Private Const THIS_KEYWORD_CS As String = "this"
   
   Private Const NULL_STRING_VB As String = "Nothing"
   Private Const NULL_STRING_CS As String = "null"
   
   Private Const COMMENT_PREFIX_VB As String = "'"
   Private Const COMMENT_PREFIX_CS As String = "//"
   Private Const COMMENT_PREFIX_JS As String = "//"
   
   ''' <summary>
   ''' Doc comment prefixes end in a space so text can follow directly, unlike the plain comment
   ''' prefixes.
   ''' </summary>
   Private Const DOC_COMMENT_PREFIX_VB As String = "''' "
   Private Const DOC_COMMENT_PREFIX_CS As String = "/// "	
	
	''' <summary>
	''' Private, so the class is never instantiated and is used only through its shared functions.
	''' </summary>
	Private Sub New
	End Sub
	'------------------------------------------------------------------------------
	' User defined functions go here.
	'------------------------------------------------------------------------------
	
    Friend Shared Function GetNullString(ByVal codeLang As CodeLanguage) As String
        Select Case codeLang
		Case CodeLanguage.VB
			Return NULL_STRING_VB
        Case CodeLanguage.CSharp
			Return NULL_STRING_CS
        ' JScript reuses the C# null literal.
        Case CodeLanguage.JScript
			Return NULL_STRING_CS
		Case Else
            Throw New ArgumentOutOfRangeException("codeLang", codeLang, vbNullString)
		End Select
	End Function
	
    Friend Shared Function GetThisKeyword(ByVal codeLang As CodeLanguage) As String
        Select Case codeLang
		Case CodeLanguage.VB
			Return THIS_KEYWORD_VB
        Case CodeLanguage.CSharp
			Return THIS_KEYWORD_CS
		' JScript has no case here, so asking for its self keyword throws.
		Case Else
            Throw New ArgumentOutOfRangeException("codeLang", codeLang, vbNullString)
		End Select
	End Function
	
    Friend Shared Function GetCommentPrefix(ByVal codeLang As CodeLanguage) As String
        Select Case codeLang
		Case CodeLanguage.VB
			Return COMMENT_PREFIX_VB
        Case CodeLanguage.CSharp
			Return COMMENT_PREFIX_CS
        Case CodeLanguage.JScript
			Return COMMENT_PREFIX_JS
		Case Else
            Throw New ArgumentOutOfRangeException("codeLang", codeLang, vbNullString)
		End Select
	End Function
	
    Friend Shared Function GetDocCommentPrefix(ByVal codeLang As CodeLanguage) As String
        Select Case codeLang
		Case CodeLanguage.VB
			Return DOC_COMMENT_PREFIX_VB
        Case CodeLanguage.CSharp
			Return DOC_COMMENT_PREFIX_CS
		' Only VB and C# have doc comment prefixes; JScript throws here.
		Case Else
            Throw New ArgumentOutOfRangeException("codeLang", codeLang, vbNullString)
		End Select
	End Function
	
	
End Class

End Namespace
