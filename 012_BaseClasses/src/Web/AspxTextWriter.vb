Option Strict On
Option Explicit On 

Imports System.IO
Imports System.Web
Imports System.Web.UI

Namespace Web

''' <summary>
''' HtmlTextWriter that can skip attributes whose value is Nothing or empty and can control whether
''' a line break follows each begin or end tag. It also has shared helpers that build JavaScript
''' snippets.
''' </summary>
<Serializable()>
Public Class AspxTextWriter
	Inherits HtmlTextWriter
	Public IgnoreAttributeValueEmpty As Boolean = false
	Public IgnoreAttributeValueNothing As Boolean = false
	Public WriteNewLineAfterBeginTag As Boolean = false
	Public WriteNewLineAfterEndTag As Boolean = false

	Public Sub New(ByVal writer As TextWriter)
		MyBase.New(writer)
	End Sub

	Public Sub New(ByVal writer As TextWriter,  ByVal tabString As String)
		MyBase.New(writer, tabString)
	End Sub

	Protected Overloads Overrides Sub AddAttribute(ByVal name As [String], ByVal value As [String], ByVal key As HtmlTextWriterAttribute)
		' Only attributes with key -1 are skipped. Attributes passed with a known
		' HtmlTextWriterAttribute key are kept even when their value is Nothing or empty.
		If Me.IgnoreAttributeValueNothing AndAlso IsNothing(value) AndAlso key = CType(-1, HtmlTextWriterAttribute) Then
			Return
		End If
		' In VB, value = "" is also True when value is Nothing, so this flag alone also drops
		' Nothing values.
		If Me.IgnoreAttributeValueEmpty AndAlso value = "" AndAlso key = CType(-1, HtmlTextWriterAttribute) Then
			Return
		End If
		MyBase.AddAttribute(name, value, key)
	End Sub

	''' <summary>
	''' The begin tag never gets a line break after it; the flag only controls the break after the
	''' end tag.
	''' </summary>
	Public Sub RenderBeginAndEndTags(ByVal tagName As String, ByVal bWriteNewLineAfterTag As Boolean)
		RenderBeginTag(tagName, False)
		RenderEndTag(bWriteNewLineAfterTag)
	End Sub

	Public Overloads Overrides Sub RenderBeginTag(ByVal tagName As [String])
		RenderBeginTag(tagName, WriteNewLineAfterBeginTag)
	End Sub

	''' <summary>
	''' NewLine is set to "" around the base call so any line break it writes is empty. It is
	''' restored afterwards so later WriteLine calls keep their normal line break.
	''' </summary>
	Public Overloads Sub RenderBeginTag(ByVal tagName As [String], ByVal bWriteNewLineAfterTag As Boolean)
		If bWriteNewLineAfterTag Then
			MyBase.RenderBeginTag(tagName)

		Else
			Dim lastnewline As String = Me.NewLine
			Me.NewLine = ""
			MyBase.RenderBeginTag(tagName)
			Me.NewLine = lastnewline
		End If
	End Sub

	Public Overloads Overrides Sub RenderEndTag()
		RenderEndTag(WriteNewLineAfterEndTag)
	End Sub

	Public Overloads Sub RenderEndTag(ByVal bWriteNewLineAfterTag As Boolean)
		If bWriteNewLineAfterTag Then
			MyBase.RenderEndTag()
		Else
			Dim lastnewline As String = Me.NewLine
			Me.NewLine = ""
			MyBase.RenderEndTag()
			Me.NewLine = lastnewline
		End If
	End Sub

	' Does an in situ encoding of the passed string.  It is assumed to be a JavaScript
	' string literal (i.e., delimiters are not included)
	' Things that are escaped
	' CR/LF, single quote, double quote, tab, backslash,
	' < and >  (to avoid an ending script tag), < by itself, and
	' > by itself (for good measure).
	' http://www.nutch.org/docs/en/releases/0.8-dev/api/org/apache/nutch/parse/js/JScriptParseFilter.html
	Public Shared Function JScriptStringLiteralEncode(ByVal s As String, _
														 ByVal bUseAsciiEscapeSequences As Boolean, _
														 ByVal bEscapeSingleQuotes As Boolean, _
														 ByVal bEscapeDoubleQuotes As Boolean, _
														 ByVal bEscapeScriptTags As Boolean, _
														 ByVal bEscapeLessThans As Boolean, _
														 ByVal bEscapeGreaterThans As Boolean, _
														 ByVal bEscapeSlashes As Boolean, _
														 ByVal bConvertNewLines As Boolean, _
														 ByVal bConvertTabs As Boolean) As String
		' Backslash is escaped before anything else so the backslashes added by later escapes are
		' not doubled. Example: a\'b with single quotes escaped becomes a\x5C\x27b.
		If bUseAsciiEscapeSequences Then
			s = Replace(s, "\", "\x5C")
			If bEscapeSingleQuotes Then
				s = Replace(s, "'", "\x27")
			End If
			If bEscapeDoubleQuotes Then
				s = Replace(s, """", "\x22")
			End If
		Else
			' Convert backslash first
			s = s.Replace("\", "\\")
			If bEscapeSingleQuotes Then
				s = Replace(s, "'", "\'")
			End If
			If bEscapeDoubleQuotes Then
				s = Replace(s, """", "\""")
			End If

		End If
		' The match uses VB Replace's default binary compare, so it is case-sensitive. Because the
		' backslash step has already run, the inserted \x3C and \x2F stay single escapes.
		If bEscapeScriptTags Then
			s = Replace(s, "<script", "\x3Cscript")
			s = Replace(s, "</script", "\x3C\x2Fscript")
		End If

		' Note that these should be escaped in all circumstances because of XHTML requirements.
		If (bEscapeLessThans) Then
			' Note: a regex "less than that is not followed by a letter, comment, or /script>" 
			' is another possible way of doing this AddName something like /<(?![a-zA-Z!\/])/g

			' Replace all < with \x3C
			s = Replace(s, "<", "\x3C")
		End If

		If (bEscapeGreaterThans) Then
			' Note: a regex "greater than that does not follow a \" (for an Ascii sequence or an escaped quote) or / (for end comment or /script>")
			' is another possible way of doing this
			' Replace all > with \x3E
			s = Replace(s, ">", "\x3E")
		End If

		' No escape inserted by the earlier steps contains "/", so running this last leaves them
		' intact.
		If bEscapeSlashes Then
			s = Replace(s, "/", "\x2F")

		End If

		' CR LF pairs and lone LFs become \n; a lone CR becomes \r.
		If bConvertNewLines Then
			' Add embedded new link escape sequence if necessary
			s = Replace(s, ControlChars.CrLf, "\n")
			s = Replace(s, ControlChars.Lf, "\n")
			s = Replace(s, ControlChars.Cr, "\r")
		End If

		If bConvertTabs Then
			' Add embedded tab escape sequences if necessary
			s = Replace(s, ControlChars.Tab, "\t")
		End If

		' Not  needed: formfeed, ControlChars.verticalTab, backspace
		Return s
	End Function

	''' <summary>
	''' Chooses the delimiter that needs the fewest escapes and returns the whole literal with its
	''' quotes. Nothing becomes the JavaScript null. Examples: it's becomes "it's", and say "hi"
	''' becomes 'say "hi"'. Script tags, CR LF pairs and tabs are always escaped.
	''' </summary>
	Public Shared Function CreateJScriptStringLiteral(ByVal s As String) As String
		If IsNothing(s) Then
			Return "null"
		End If
		Dim bContainsSingleQuote As Boolean = s.IndexOf("'", System.StringComparison.InvariantCulture) >= 0
		Dim bContainsDoubleQuote As Boolean = s.IndexOf("""", System.StringComparison.InvariantCulture) >= 0

		If bContainsSingleQuote AndAlso bContainsDoubleQuote Then
			' String contains both single and double quotes
			s = AspxTextWriter.JScriptStringLiteralEncode(s, False, True, False, True, False, False, False, True, True)
			s = "'" & s & "'"
		Else
			If bContainsSingleQuote Then
				' String contains only single quotes
				s = AspxTextWriter.JScriptStringLiteralEncode(s, False, False, False, True, False, False, False, True, True)
				s = """" & s & """"
			Else
				' String contains only double quotes or no quotes
				s = AspxTextWriter.JScriptStringLiteralEncode(s, False, False, False, True, False, False, False, True, True)
				s = "'" & s & "'"
			End If
		End If
		Return s
	End Function


	''' <summary>
	''' scriptFileUrl is inserted as is, so it must already be valid inside a double-quoted
	''' attribute.
	''' </summary>
	Public Shared Function CreateJScriptExternalScriptReferenceBlock(scriptFileUrl As String) As String

		Return String.Format("<script language=""javascript""  type=""text/javascript"" src=""{0}""></script>", scriptFileUrl)
	End Function

	Public Shared Function CreateJScriptBlock(scriptContent As String) As String

		' The script content sits inside HTML comment markers, and the lines are joined with CR
		' LF.
		Dim lines As String() = {"<script language=""javascript"" type=""text/javascript"">", "<!--", scriptContent, "// -->", "</script>"}

		Return Join(lines, ControlChars.CrLf)
	End Function

	''' <summary>
	''' When bConvertMessageToJSLiteral is False, alertMessage goes in as raw JavaScript, so it must
	''' already be an expression such as a quoted literal.
	''' </summary>
	Public Shared Function CreateJScriptAlertScript(ByVal alertMessage As String, bConvertMessageToJSLiteral As Boolean) As String
		Dim s As String = alertMessage
		If bConvertMessageToJSLiteral Then
			s = CreateJScriptStringLiteral(s)
		End If
		Return CreateJScriptBlock("    alert(" & s & ");")
	End Function

	Public Shared Function CreateJScriptWindowCloseScript() As String

		Return CreateJScriptBlock("    window.close();")
	End Function

	''' <summary>
	''' Each argument is a JavaScript expression inserted as is; quote plain text with
	''' CreateJScriptStringLiteral first. Trailing Nothing arguments are left out. A Nothing that
	''' comes before a supplied argument becomes '' so positions are kept. Example: (Nothing,
	''' Nothing, "'a=1'", False) gives window.open('', '', 'a=1'), and all Nothing with False gives
	''' window.open().
	''' </summary>
	Public Shared Function CreateJScriptFunctionCall_WindowOpen(url As String, windowName As String, windowFeatures As String, bIsReplaceCurrentDocumentInHistory As Boolean) As String
		Dim sb As New System.Text.StringBuilder
		sb.Append("window.open(")
		If (Not bIsReplaceCurrentDocumentInHistory AndAlso IsNothing(windowFeatures) AndAlso IsNothing(windowName) AndAlso IsNothing(url)) Then
		Else
			If Not IsNothing(url) Then
				sb.Append(url)
			Else
				sb.Append(CreateJScriptStringLiteral(""))
			End If
		End If
		If (Not bIsReplaceCurrentDocumentInHistory AndAlso IsNothing(windowFeatures) AndAlso IsNothing(windowName)) Then
		Else
			sb.Append(", ")
			If Not IsNothing(windowName) Then
				sb.Append(windowName)
			Else
				sb.Append(CreateJScriptStringLiteral(""))
			End If
		End If
		If (bIsReplaceCurrentDocumentInHistory OrElse Not IsNothing(windowFeatures)) Then
			sb.Append(", ")
			If Not IsNothing(windowFeatures) Then
				sb.Append(windowFeatures)
			Else
				sb.Append(CreateJScriptStringLiteral(""))
			End If
		End If

		If bIsReplaceCurrentDocumentInHistory Then
			sb.Append(", ")
			sb.Append("true")
		End If
		sb.Append(")")
		Return sb.ToString
	End Function

	''' <summary>
	''' Arguments follow the same rules as the window.open builder. Example: features only gives
	''' window.showModalDialog('', '', features), while arguments without features leave out the
	''' third argument.
	''' </summary>
	Public Shared Function CreateJScriptFunctionCall_WindowShowModalDialog(url As String, windowArguments As String, windowFeatures As String) As String
		Dim sb As New System.Text.StringBuilder
		' Per MSDN, windowFeatures must not be null if windowArguments is non-null.
		sb.Append("window.showModalDialog(")
		If (IsNothing(windowFeatures) AndAlso IsNothing(windowArguments) AndAlso IsNothing(url)) Then
		Else
			If Not IsNothing(url) Then
				sb.Append(url)
			Else
				sb.Append(CreateJScriptStringLiteral(""))
			End If
		End If
		If (Not IsNothing(windowFeatures) OrElse Not IsNothing(windowArguments)) Then
			sb.Append(", ")
			If Not IsNothing(windowArguments) Then
				sb.Append(windowArguments)
			Else
				sb.Append(CreateJScriptStringLiteral(""))
			End If
		End If

		If (Not IsNothing(windowFeatures)) Then
			sb.Append(", ")
			If Not IsNothing(windowFeatures) Then
				sb.Append(windowFeatures)
			End If
		End If
		sb.Append(")")

		Return sb.ToString
	End Function

	Public Shared Function CreateJScriptFunctionCall_WindowShowModelessDialog(url As String, windowArguments As String, windowFeatures As String) As String
		Dim s As String = CreateJScriptFunctionCall_WindowShowModalDialog(url, windowArguments, windowFeatures)
		' Only the first match is replaced, ignoring case. That match is always the generated
		' function name, so argument text containing the same word is left alone.
		s = Replace(s, "showModalDialog", "showModelessDialog", 1, 1, CompareMethod.Text)
		Return s
	End Function

    Private _Directives As System.Collections.IDictionary = New Hashtable
    Protected Overridable ReadOnly Property Directives() As System.Collections.IDictionary
        Get
            Return _Directives
        End Get
    End Property

	''' <summary>
	''' Directives are kept as hashtable keys, so duplicates are ignored. directive must not be
	''' Nothing, because Hashtable.Contains rejects a null key.
	''' </summary>
	Public Overridable Sub AddDirective(ByVal directive As String)
		If Not Me.Directives.Contains(directive) Then
			Me.Directives.Add(directive, "")
		End If
	End Sub

	''' <summary>
	''' The returned order follows the hashtable, not the order in which directives were added.
	''' </summary>
	Public Overridable Function GetDirectives() As String()
		Dim rcol As New ArrayList(Me.Directives.Keys)
		Return CType(rcol.ToArray(GetType(String)), String())
	End Function
End Class
End Namespace
