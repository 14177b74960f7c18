#Region "Imported Namespaces"

Imports System.Xml

Imports GalvaVik.Designer.ImlParser
#End Region

Namespace Designer
Friend Class LayoutDefinitionCache

#Region "LayoutDefinition Cache Entry"
	Friend Class CacheEntry

#Region "Member Variables"
		'Modification time is used to determine when a cache entry has become
		'stale and is to be refreshed. It is updated when a layout is parsed.
		'Instead of using the time at which we parse the entry, we use the
		'last modified time of layout file at the time it was parsed.
		Private lauyoutFileLastModTime As DateTime
		Private parseDom As XmlElement
		Private parseRootElement As GalvaVik.Designer.ImlParser.LanrodexRootElement
		'UseCount variable is to keep track of, if a cache has become stale and
		'we have reparsed it, how many times it has been used. Warning will be
		'printed if back to back parse of the same file needs to be avoided.
		Private useCount As Integer
#End Region ' Member Variables

		Friend Sub New(ByVal layoutPath As String, _
		ByVal rootElement As GalvaVik.Designer.ImlParser.LanrodexRootElement, _
		ByVal layoutDom As XmlElement)
			lauyoutFileLastModTime = SharedUtils.UpdateDateIfInFuture(layoutPath)
			parseDom = layoutDom
			parseRootElement = rootElement
			useCount = 0
		End Sub

#Region "Validity"
		' If the cache is valid return with increasing the useCount on hit basis.
		Friend Function IsValid(ByVal layoutPath As String) As Boolean
			Dim layoutFileLastModTime As DateTime
			layoutFileLastModTime = System.IO.File.GetLastWriteTime(layoutPath)
            ' Equality is exact: a write time that moves either earlier or later marks the entry
            ' stale.
            If Me.lauyoutFileLastModTime.Equals(layoutFileLastModTime) = True Then
                Return True
            Else
                Return False
            End If
        End Function

#End Region ' Validity

#Region "CacheEntry Accessors"
		Friend Function GetDom() As XmlElement
			' Every accessor call counts as a use, including calls made only to copy the DOM.
			useCount += 1
			Return parseDom
		End Function
		Friend Function GetRootElement() As GalvaVik.Designer.ImlParser.LanrodexRootElement
			useCount += 1
			Return parseRootElement
		End Function

		Friend Function GetUseCount() As Integer
			Return useCount
		End Function
		Friend Sub ResetCount()
			' The count restarts at 1 here, while a new entry starts at 0.
			useCount = 1
		End Sub
#End Region ' CacheEntry Accessors

#Region "CacheEntry Update"
		' Updates the dom in case the cache is invalidated after first hit.
		Friend Sub Invalidate(ByVal layoutPath As String, _
		ByVal rootElement As GalvaVik.Designer.ImlParser.LanrodexRootElement, _
		ByVal layoutDom As XmlElement)
			' The use count is left unchanged when the entry is refreshed.
			lauyoutFileLastModTime = SharedUtils.UpdateDateIfInFuture(layoutPath)
			parseDom = layoutDom
			parseRootElement = rootElement
		End Sub

#End Region ' CacheEntry Update

	End Class
#End Region ' LayoutDefinition Cache Entry

#Region "LayoutDefinition Cache Functions"
	' If cache is invalid, reparse and update cache with new entry.
	' Timestamp of layout file is used.
	Friend Shared Function GetRootElement(ByVal layoutPath As String, _
										ByVal writeMode As Boolean) _
	 As GalvaVik.Designer.ImlParser.LanrodexRootElement
		Dim cacheItem As CacheEntry
		cacheItem = CacheUtils.GetLayoutDefinition(layoutPath)
		Dim root As GalvaVik.Designer.ImlParser.LanrodexRootElement = cacheItem.GetRootElement()
		' The check comes after the lookup, so a rejected call still loads the entry and counts a
		' use.
		If writeMode Then
			Throw New ArgumentException(
			"LayoutDefinitionCache.GetRootElement() does not support writeMode=True")
		End If
		Return root

	End Function

	' If cache is invalid, reparse and update cache with new entry.
	' Timestamp of layout file is used.
	Friend Shared Function GetLayoutDefinition(ByVal layoutPath As String, _
											   ByVal writeMode As Boolean) _
	 As XmlElement
		Dim cacheItem As CacheEntry
		cacheItem = CacheUtils.GetLayoutDefinition(layoutPath)
		Dim layoutDom As XmlElement = cacheItem.GetDom()
		If writeMode Then
			' Write mode gets a deep copy so that edits never reach the cached DOM. Read mode
			' returns the shared instance, which callers must not modify.
			Return CType(layoutDom.CloneNode(True), XmlElement)
		Else
			Return layoutDom
		End If

	End Function
#End Region ' LayoutDefinition Cache Functions

End Class
End Namespace

Namespace Designer.ImlParser
Friend Class FastImlParser
	Friend Sub New()
	End Sub

	Friend Function ParseFile(ByVal filePath As String) As LanrodexRootElement
		Dim rootElement As LanrodexRootElement = FastParseFile(filePath)
		Return rootElement

	End Function
	Private Function FastParseFile(ByVal filePath As String) As LanrodexRootElement
		' FileInfo.Extension includes the dot, for example ".xsl", which is the form compared in
		' Parse.
		Dim fileContent As String = GalvaVik.Designer.CommonUtils.ReadTextFile(filePath)
		Dim layoutFileInfo As New System.IO.FileInfo(filePath)
		Return Parse(fileContent, layoutFileInfo.Extension)
	End Function

	Private Function SlowParseFile(ByVal filePath As String) As LanrodexRootElement
		Dim parser As New FastImlParser()
		Return parser.ParseFile(filePath)
	End Function

	Private Function IsEqual(ByVal root1 As LanrodexRootElement, ByVal root2 As LanrodexRootElement) As Boolean
		Dim serializor As New ImlParser.LanrodexXmlSerializer()

		Dim rootDom1 As XmlElement = serializor.Visit(root1)
		Dim rootDom2 As XmlElement = serializor.Visit(root2)
		Dim rootString1 As String = rootDom1.InnerXml()
		Dim rootString2 As String = rootDom2.InnerXml()
		' The serialized InnerXml is compared as text, so any textual difference counts as
		' unequal.
		If rootString1 = rootString2 Then
			Return True
		End If
		Return False
	End Function

	' Parses the contents of an iml file and return the lanrodex nodes. The
	' alternative to this is to parse and provide the element factory
	Friend Function Parse(ByVal imlContent As String, _
	Optional ByVal FileExt As String = ".html") As LanrodexRootElement

		Dim iml As New ImlString(imlContent)
		Dim elementFactory As ImlParser.LanrodexElementFactory
		Dim construct As System.Collections.IList

		' lazy initialization of PolicyManager, if may have already been init'd
		InitPolicyManager()

		' Parse the provided iml
		Dim tokenMgr As TokenManager = Parse(iml)

		' Apply filters to the parse
		tokenMgr.ApplyFilters()

		' Check manually for well-formedness --> not checked automatically
		If (Not (FileExt = ".xsl")) Then
			construct = tokenMgr.CheckWellFormedness()
			If construct.Count <> 0 Then
				Throw New ImlParseException(construct)
			End If
		End If
		'  Check attributes are valid
		construct = tokenMgr.CheckAttributes()

		If construct.Count <> 0 Then
			Dim msg As String = "Attribute check FAILURE!"
			' The summary message is added after the collected errors, so it is the last entry in
			' the exception.
			construct.Add(msg)
			Throw New ImlParseException(construct)
		End If

		 ' Construct Dom
		elementFactory = New ImlParser.LanrodexElementFactory()
		Dim dom As System.Collections.IList = elementFactory.ConstructDom(tokenMgr.GetTokenList())

		Dim root As New LanrodexRootElement(dom)
		construct = PolicyManager.RunSemanticValidations(root)
		If construct.Count() <> 0 Then
			Dim msg As String = _
			  "Semantic validation FAILURE!"

			construct.Add(msg)
			Throw New ImlParseException(construct)
		End If
		root.ValidateMarkupElements()
		Return root
	End Function

	' Create a Token Manager and parses the iml string.
	Private Function Parse(ByVal iml As ImlString) As TokenManager
		Dim tm As New TokenManager
		Dim nextIndex As Integer = 0

		' ParseFrom may return exactly iml.Length after a final tag, so the length test is needed
		' as well as the -1 test.
		While nextIndex >= 0 AndAlso nextIndex < iml.Length
			nextIndex = ParseFrom(iml, tm, nextIndex)
		End While

		Return tm
	End Function

	' Parses iml and stores iml tokens into the the given token manager
	' starting at the given index. It generates Strings and iml Tokens
	' The new starting point is returned, or -1 if we're finished parsing
	Private Function ParseFrom(ByVal iml As ImlString, ByVal tm As TokenManager, ByVal startIndex As Integer) As Integer
		' Cache the index of the next iml tag prefix starting from the start index.
		Dim imlTagStartIndex As Integer = iml.IndexOfNextImlTagPrefix(startIndex)

		' With no further tag prefix, the rest is plain text, and -1 ends the loop in Parse.
		If imlTagStartIndex < 0 Then
			Dim strTextContent As String = iml.Value.Substring(startIndex, iml.Length - startIndex)
			' Line and column numbers are reported 1-based.
			tm.PassthroughText(iml.GetLineNumber(startIndex) + 1, iml.GetColumnNumber(startIndex) + 1, strTextContent)
			Return -1
		End If

		If imlTagStartIndex > startIndex Then
			Dim strTextContent As String = iml.Value.Substring(startIndex, (imlTagStartIndex - startIndex))
			tm.PassthroughText(iml.GetLineNumber(startIndex) + 1, iml.GetColumnNumber(startIndex) + 1, strTextContent)
		End If
		' Give the new starting point to the parser
		Dim endOfImlTag As Integer = iml.IndexOfEndOfImlTag(imlTagStartIndex)

		' Create a Token for the Tag
		Dim errorLineNumber As Integer = iml.GetLineNumber(imlTagStartIndex) + 1
		Dim errorColumnNumber As Integer = iml.GetColumnNumber(imlTagStartIndex) + 1

		' This check has to come before the Substring below, which would fail on a negative
		' length.
		If endOfImlTag < 0 Then
			Throw New ImlParseException(String.Format("Unclosed IML tag at Line {0}, Column {1}.", errorLineNumber, errorColumnNumber))
		End If

		Dim tagType As String = iml.GetImlTagType(imlTagStartIndex)
		Dim strImlTag As String = iml.Value.Substring(imlTagStartIndex, (endOfImlTag + 1 - imlTagStartIndex))

		If iml.IsImlStartTag(imlTagStartIndex) Then

			' If IsImlCommentTag is True, IsImlStartTag apparently must have
			' also returned True. In this case, we disregard the start bit
			If iml.IsImlCommentTag(imlTagStartIndex) Then ' Ignore whatever is between <!-- and -->
				' The search for the closing comment tag starts after the opening tag. Tags inside
				' the comment are skipped and produce no tokens.
				Dim endCommentStartIndex As Integer = iml.IndexOfNextImlTagPrefix(endOfImlTag + 1)
				While endCommentStartIndex >= 0
					If (Not iml.IsImlStartTag(endCommentStartIndex) AndAlso iml.IsImlCommentTag(endCommentStartIndex)) Then
						Dim endCommentEndIndex As Integer
						endCommentEndIndex = iml.IndexOfEndOfImlTag(endCommentStartIndex)
						If (endCommentEndIndex >= 0) Then
							' Parsing resumes just past the comment close, so the comment text is
							' neither passed through nor tokenised.
							Return endCommentEndIndex + 1
						End If
					End If
					endCommentStartIndex = iml.IndexOfNextImlTagPrefix(endCommentStartIndex + 1)
				End While
				' The reported position is that of the opening comment tag, not the end of the
				' file.
				Throw New ImlParseException(String.Format("Unclosed IML Comment block at Line {0}, Column {1}.", errorLineNumber, errorColumnNumber))
			End If
			Dim isEmptyTag As Boolean = (iml.Chars((endOfImlTag) - 1) = "/"c)
			Dim sortedList As System.Collections.IDictionary
			' Worked example: a tag at index 10 whose type is 4 characters long gives 2 + 1 + 10 +
			' 4 + 2 = 19 as the first attribute character.
			Dim startAttributeIndex As Integer = 2 + 1 + imlTagStartIndex + tagType.Length + 2
			Dim attributeStringLength As Integer
			If isEmptyTag Then
				' An empty tag ends in "/" before the closing character, so one more character is
				' cut. With start 19 and end 40 this gives 19 characters, against 20 for a full
				' tag.
				attributeStringLength = ((endOfImlTag) - 2) - startAttributeIndex
			Else
				attributeStringLength = ((endOfImlTag) - 1) - startAttributeIndex
			End If
			' A zero or negative length means there is no attribute text. An empty list is used so
			' that GetImlStartTagAttributes never gets an empty or inverted range.
			If (attributeStringLength > 0) Then
				sortedList = iml.GetImlStartTagAttributes(startAttributeIndex, attributeStringLength)
			Else
				sortedList = New SortedList(0)
			End If
			If isEmptyTag Then
				' Tag names get the "GEN:" prefix, the same prefix InitPolicyManager checks for.
				tm.EmptyTag("GEN:" & tagType, sortedList, errorLineNumber, errorColumnNumber, strImlTag)
			Else
				tm.StartFullTag("GEN:" & tagType, sortedList, errorLineNumber, errorColumnNumber, strImlTag)
			End If
			Return endOfImlTag + 1
		End If 'if (iml.IsImlStartTag(imlTagStartIndex))

		tm.EndFullTag("GEN:" & tagType, errorLineNumber, errorColumnNumber, strImlTag)

		Return endOfImlTag + 1
	End Function

	' Initialize PolicyManager, if it's not already initialized
	Private Sub InitPolicyManager()
		' Once the prefix is configured, the policy files are not read or validated again.
		If PolicyManager.IsConfiguedPrefix("GEN") Then
			Return
		End If
		Dim installDirectory As String = ImlParserUtil.GetInstallDirectory()
		Dim costructs As System.Collections.IList

		Dim RelPathPolicyXsd As String = installDirectory & "\Designer\XML\ParserConfigurationXML.xsd"
		Dim RelPathPolicyXml As String = installDirectory & "\Designer\XML\Parser.policy"

		PolicyManager.Init(RelPathPolicyXsd, RelPathPolicyXml)

		costructs = PolicyManager.ValidatePolicy()
		If costructs.Count <> 0 Then
			costructs.Add("There is a problem validating parser policy file " & RelPathPolicyXml)
			Throw New ImlParseException(costructs)
		End If

		costructs = PolicyManager.ReadPolicy()
		If costructs.Count <> 0 Then
			costructs.Add("There is a problem validating parser policy file " & RelPathPolicyXml)
			' A read failure reports both the validation and the read message.
			costructs.Add("There is a problem reading parser policy file " & RelPathPolicyXml)
			Throw New ImlParseException(costructs)
		End If

	End Sub

End Class
End Namespace
