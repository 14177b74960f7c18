' Defines a language enum numbered 0 to 4, plus keyword and comment-marker strings for the two
' code languages.
Namespace Designer

	Friend Class LanguageDefinitions
		Public Enum LanguageType As Integer
			VisualBasic = 0
			CSharp = 1
			Asp = 2
			AnsiSql = 3
			Xml = 4
		End Enum
	End Class

	Friend NotInheritable Class LanguageSyntax
		Friend Const MeKeyword As String = "Me"
		Friend Const ThisKeyword As String = "this"
		Friend Const NothingKeyword As String = "Nothing"
		Friend Const NullKeyword As String = "null"
		Friend Const VBComment As String = "'"
		''' <summary>
		''' CSharpComment and CSharpLineComment hold the same text, and both doc-comment markers end
		''' with a trailing space.
		''' </summary>
		Friend Const CSharpComment As String = "//"
		Friend Const CSharpLineComment As String = "//"
		Friend Const VBDocComment As String = "''' "
		Friend Const CSharpDocComment As String = "/// "
	End Class

End Namespace
