Imports System.Collections

Namespace Designer.ImlParser
  ''' <summary>
  ''' Summary description for ImlString.
  ''' </summary>
  Friend Class ImlString

    ''' <summary>
    ''' Line and column numbers count only carriage returns, so text split by line feeds alone
    ''' reports as a single line.
    ''' </summary>
    Private Const _NEWLINE_CHAR As Char = Chr(13)
    Private _Value As String
    Private _Length As Integer
    Private _Chars() As Char
    ''' <summary>
    ''' Cache for GetLineNumber: the last index asked for and its line number, so forward calls only
    ''' count the newly covered span.
    ''' </summary>
    Private _PreviousGetLineNumberIndex As Integer = 0
    Private _PreviousGetLineNumberReturnValue As Integer = 0

    ''' <summary>
    ''' The Iml string being parsed.
    ''' </summary>
    Friend ReadOnly Property Value() As String
      Get
        Return _Value
      End Get
    End Property

    ''' <summary>
    ''' Length of the _content string
    ''' Note that the length is stored here do avoid constantly 'recalculating',
    ''' and because the _content string is not expected to change.
    ''' </summary>
    Friend ReadOnly Property Length() As Integer
      Get
        Return _Length
      End Get
    End Property

    ''' <summary>
    ''' The characters that make up the _content string.
    ''' </summary>
    Friend ReadOnly Property Chars() As Char()
      Get
        Return _Chars
      End Get
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="imlContent">Iml string to be parsed.</param>
    Friend Sub New(ByVal imlContent As String)
      If (IsNothing(imlContent)) Then
        Throw (New ArgumentNullException("imlContent"))
      End If

      _Value = imlContent
      _Length = _Value.Length
      _Chars = _Value.ToCharArray
    End Sub

#Region " public IndexOf... Methods "

    ''' <summary>
    ''' Find the next IML tag prefix ("<gen:", "</gen:") starting from the
    ''' specified offset (skipping characters until the first '<' character is found).
    ''' </summary>
    ''' <param name="startIndex">Character index to start searching at.</param>
    ''' <returns></returns>
    Friend Function IndexOfNextImlTagPrefix(ByVal startIndex As Integer) As Integer
      Dim i As Integer = startIndex
      Dim tagChar As Char
      ' Each pass jumps to the next '<'. A tag is recognised by characters at fixed offsets from
      ' it, with letters matched in either case.
      While (i >= 0)
        i = _Value.IndexOf("<"c, i)
        If (i < 0) Then
          Return -1
        End If

        ' At least 8 characters from the '<' are required. Any later '<' lies even closer to the
        ' end, so giving up here loses no match.
        If (i + 7 >= _Length) Then
          Return -1
        End If

        tagChar = _Chars(i + 1)
        ' End tag "</gen:": the colon is at i + 5, and E and N are at i + 3 and i + 4.
        If (tagChar = "/"c) Then
          tagChar = _Chars(i + 5)
          If (tagChar = ":"c) Then
            tagChar = _Chars(i + 3)
            If (tagChar = "E"c OrElse tagChar = "e"c) Then
              tagChar = _Chars(i + 4)
              If (tagChar = "N"c OrElse tagChar = "n"c) Then
                Return i
              End If
            End If
          End If
        ElseIf (tagChar = "G"c OrElse tagChar = "g"c) Then
          ' Start tag "<gen:" with G at i + 1: the colon is at i + 4, and E and N are at i + 2 and
          ' i + 3.
          tagChar = _Chars(i + 4)
          If (tagChar = ":"c) Then
            tagChar = _Chars(i + 2)
            If (tagChar = "E"c OrElse tagChar = "e"c) Then
              tagChar = _Chars(i + 3)
              If (tagChar = "N"c OrElse tagChar = "n"c) Then
                Return i
              End If
            End If
          End If
        End If
        ' Step past this '<' so the next IndexOf does not find it again and loop forever.
        i = i + 1
      End While

      Return -1
    End Function

    ''' <summary>
    ''' Find the index of the end of the IML Tag (index of character ">").
    ''' [Assumes that the value passed is valid].
    ''' </summary>
    ''' <param name="imlTagIndex"></param>
    ''' <returns></returns>
    Friend Function IndexOfEndOfImlTag(ByVal imlTagIndex As Integer) As Integer
      ' Starting at + 6 skips the whole "</gen:" prefix. Returns -1 when no '>' follows.
      Return _Value.IndexOf(">"c, imlTagIndex + 6) ' search after ":Name"
    End Function

#End Region

#Region " parsing ImlTag type and attributes "

    ''' <summary>
    ''' Parser utility method. Calculate the index of the start of the Iml Tag type substring.
    ''' </summary>
    ''' <param name="imlTagIndex">Index of the < of the Iml Tag</param>
    ''' <returns>The index of the first character of the Iml tag type substring.</returns>
    Private Function IndexOfImlTagType(ByVal imlTagIndex As Integer) As Integer
      If (IsImlStartTag(imlTagIndex)) Then
        ' e.g. "<gen:XYZ V1="A1"/>", the tag type starts at imlTagIndex + 5
        Return imlTagIndex + 5
      Else
        ' e.g. "</gen:XYZ>", the tag type starts at imlTagIndex + 6
        Return imlTagIndex + 6
      End If
    End Function

    ''' <summary>
    ''' Parser utility method to find the end of the Iml Tag type substring.
    ''' Assumes that the ImlTagType index contains a valid start of the Iml tag
    ''' type substring.
    ''' </summary>
    ''' <param name="imlTagTypeIndex">Start of the Iml tag type substring.</param>
    ''' <returns>
    ''' The index of the last character of the Iml tag type substring. 
    ''' Returns (-1) if "looks" like the end of the Iml Content string was hit.
    ''' </returns>
    Private Function IndexOfEndOfImlTagType(ByVal imlTagTypeIndex As Integer) As Integer
      Dim i As Integer = imlTagTypeIndex
      Dim tagChar As Char
      Dim lastIndexOfImlTagType As Integer = -1

      ' Stops before the first white space, '>' or '/'. If none occurs before the end of the
      ' string, -1 is kept. A delimiter right at the start gives imlTagTypeIndex - 1, e.g.
      ' "<gen:>" yields 4 for a type starting at 5.
      For i = imlTagTypeIndex To Length - 1
        tagChar = _Chars(i)
        If (Char.IsWhiteSpace(tagChar)) OrElse (tagChar = ">"c) OrElse (tagChar = "/"c) Then
          lastIndexOfImlTagType = i - 1
          Exit For
        End If
      Next

      Return lastIndexOfImlTagType
    End Function

    ''' <summary>
    ''' Is the tag at the specified index a start tag ("<gen:") rather than an end tag ("</gen:")
    ''' </summary>
    ''' <param name="imlTagIndex"></param>
    ''' <returns></returns>
    Friend Function IsImlStartTag(ByVal imlTagIndex As Integer) As Boolean
      ' Only the character after '<' is tested, so the index must point at a tag found by
      ' IndexOfNextImlTagPrefix.
      Return Not ("/"c = _Chars(imlTagIndex + 1))
    End Function

    ''' <summary>
    ''' The last character index before the > for a start tag is a "/"
    ''' </summary>
    ''' <param name="imlTagIndex"></param>
    ''' <param name="imlTagLength"></param>
    ''' <returns></returns>
    Friend Function IsImlSelfClosingStartTag(ByVal imlTagIndex As Integer, _
                                             ByVal imlTagLength As Integer) As Boolean
      ' imlTagLength spans '<' through '>', so the '/' sits at length - 2, e.g. "<gen:X/>" has
      ' length 8 and '/' at index + 6.
      Return ("/"c = _Chars(imlTagIndex + imlTagLength - 2))
    End Function

    ''' <summary>
    ''' Verify that the tag type of the iml tag at the specified index is a comment.
    ''' </summary>
    ''' <param name="imlTagIndex">Index of the start of the Iml tag.</param>
    ''' <returns>true if the iml tag type is a comment tag.</returns>
    ''' <remarks>
    ''' Looks for "C", "Comment", "C ", "Comment ", followed by a ">" or any white space 
    ''' character (space, carriage return, line feed, Unicode en quad character [U+2000]...)
    ''' </remarks>
    Friend Function IsImlCommentTag(ByVal imlTagIndex As Integer) As Boolean
      Dim imlTagTypeIndex As Integer = IndexOfImlTagType(imlTagIndex)
      ' Even the one-letter form needs the type letter plus one delimiter after it.
      If (imlTagTypeIndex + 1 >= Length) Then
        Return False
      End If

      Dim tagChar As Char = _Chars(imlTagTypeIndex)
      If (tagChar = "C"c OrElse tagChar = "c"c) Then ' First check for "C"
        tagChar = _Chars(imlTagTypeIndex + 1)
        If (tagChar = ">"c OrElse Char.IsWhiteSpace(tagChar)) Then
          Return True ' is comment tag "C>" or "C "
        End If

        If (tagChar = "O"c) OrElse (tagChar = "o"c) Then ' Next check for "Comment"
          ' "Comment" fills offsets 0 to 6, so its delimiter sits at offset 7.
          If (imlTagTypeIndex + 7 >= Length) Then
            Return False ' not enough room for "Comment>"
          End If

          ' The delimiter is tested before the letters, so "Commentary" fails here.
          tagChar = _Chars(imlTagTypeIndex + 7)
          If (tagChar <> ">"c AndAlso Not Char.IsWhiteSpace(tagChar)) Then
            Return False ' doesn't end with ">" or white space.
          End If

          tagChar = _Chars(imlTagTypeIndex + 2)
          If (tagChar = "M"c OrElse tagChar = "m"c) Then
            tagChar = _Chars(imlTagTypeIndex + 3)
            If (tagChar = "M"c OrElse tagChar = "m"c) Then
              tagChar = _Chars(imlTagTypeIndex + 4)
              If (tagChar = "E"c OrElse tagChar = "e"c) Then
                tagChar = _Chars(imlTagTypeIndex + 5)
                If (tagChar = "N"c OrElse tagChar = "n"c) Then
                  tagChar = _Chars(imlTagTypeIndex + 6)
                  If (tagChar = "T"c OrElse tagChar = "t"c) Then
                    Return True ' is comment tag "Comment(>||\s)"
                  End If
                End If
              End If
            End If
          End If

          Return False
        End If
      End If

      Return False
    End Function

    ''' <summary>
    ''' Return the Iml Tag Type substring for the ImlTag at the specified index.
    ''' Does not check for parsing errors, assumes a valid tag.
    ''' </summary>
    ''' <param name="imlTagIndex">Character index of the start of a GrabIt Iml tag.</param>
    ''' <returns>
    ''' The Iml Tag Type substring. For example, if the imlTagIndex pointed to the start of 
    ''' a button tag ("gen:Button"), the substring "Button" is returned.
    ''' If (-1) is it passed as the imlTagIndex, an empty string is returned.
    ''' </returns>
    Friend Function GetImlTagType(ByVal imlTagIndex As Integer) As String
      Dim imlTagTypeIndex As Integer = IndexOfImlTagType(imlTagIndex)
      Dim imlTagTypeLastIndex As Integer = IndexOfEndOfImlTagType(imlTagTypeIndex)

      ' An empty type, or one that runs into the end of the string (-1), fails this test and
      ' yields "".
      If (imlTagTypeIndex <= imlTagTypeLastIndex) Then
        Return (_Value.Substring(imlTagTypeIndex, imlTagTypeLastIndex + 1 - imlTagTypeIndex))
      Else
        Return ""
      End If
    End Function

    ''' <summary>
    ''' Parse out the attributes from the start tag substring (See note below)
    ''' and return a sorted list of these attributes and their values.
    ''' </summary>
    ''' <param name="startIndex">
    ''' The index of the first character of the attribute list. (Not of the '<' character.)
    ''' </param>
    ''' <param name="count">
    ''' The number of characters in the attribute list (Not of the attribute list. If
    ''' the last character < index is the last iml tag character '>', the last index
    ''' is one less)
    ''' </param>
    ''' <returns>Returns a sorted list of attribute names and their values.</returns>
    ''' <remarks>
    ''' This function parses a substring which is the Attribute List of the Iml tag. e.g.
    '''   <br>-invalid "<g:BadTag</g:BadTag>BigText"</br>
    '''   <br>-valid  "<g:LoadPage ComponentName="MyPage" ComponentType="html"></g:LoadPage>Text After"</br>
    '''   <br>--attributeList                           |-------------------|</br>
    '''   <br>--attributeList                                                |</br>
    ''' </remarks>
    Friend Function GetImlStartTagAttributes(ByVal startIndex As Integer, ByVal count As Integer) As Collections.SortedList
      Dim startTagParams As New Collections.SortedList(3)
      ' paramsEndIndex is inclusive. A count of 0 makes it startIndex - 1, so the first read finds
      ' nothing and the list comes back empty.
      Dim paramsEndIndex As Integer = startIndex + count - 1
      Dim nextIndex As Integer = startIndex
      Dim paramName As String
      Dim paramValue As String

      ' Each pair is added only once the following read shows more input remains. A read ending
      ' exactly at paramsEndIndex returns paramsEndIndex + 1 and ends the loop, so its pair is
      ' added after the loop. A read that finds only white space leaves paramName Nothing.
      nextIndex = ReadNextAttribute(nextIndex, paramsEndIndex, paramName, paramValue)
      Do While (nextIndex <= paramsEndIndex)
        startTagParams.Add(paramName, paramValue) ' can throw exception on duplicates
        nextIndex = ReadNextAttribute(nextIndex, paramsEndIndex, paramName, paramValue)
      Loop

      If (Not IsNothing(paramName)) Then ' if the last value was successfully read
        startTagParams.Add(paramName, paramValue) ' can throw an exception on duplicates
      End If

      Return startTagParams
    End Function

    ''' <summary>
    ''' Read the next attribute name and value starting from the startIndex. 
    ''' </summary>
    ''' <param name="startIndex">Character index to start looking for attribute.</param>
    ''' <param name="endIndex">The attributes valid index range (inclusive).</param>
    ''' <param name="name">The "by ref" attribute name parameter.</param>
    ''' <param name="value">The "by ref" attribute value parameter.</param>
    ''' <returns>The index to continue looking for another attribute.</returns>
    ''' <remarks>Should return name and value strings without any quotes.</remarks>
    Private Function ReadNextAttribute(ByVal startIndex As Integer, _
                                       ByVal endIndex As Integer, _
                                       ByRef name As String, _
                                       ByRef value As String) As Integer
      Dim nameEndIndex As Integer
      Dim valueStartIndex As Integer
      Dim valueEndIndex As Integer

      Dim i As Integer = startIndex
      ' White space between attributes is skipped.
      While ((i <= endIndex) AndAlso Char.IsWhiteSpace(Chars(i)))
        i = i + 1
      End While

      If (i > endIndex) Then ' reached end of the string
        name = Nothing
        value = Nothing

        Return (endIndex + 1)
      End If

      ' Names must start with a letter. Reported line and column are made one-based.
      If (Not Char.IsLetter(Chars(i))) Then
        Throw (New ImlParseException(String.Format("Invalid Attribute name at Line {0}, Column {1}.", _
                                                   1 + GetLineNumber(i), 1 + GetColumnNumber(i))))
      End If

      ' The '=' is searched from i + 1 through endIndex. With none, IndexOf gives -1, nameEndIndex
      ' becomes -2 and the no-value error follows. The name is every character up to the '=', so
      ' "a =1" gives the name "a " with its space.
      nameEndIndex = _Value.IndexOf("="c, (i + 1), (endIndex - i)) - 1
      If (i > nameEndIndex) Then
        Throw (New ImlParseException(String.Format("Attribute has no value at Line {0}, Column {1}.", _
                                                   1 + GetLineNumber(i), 1 + GetColumnNumber(i))))
      End If
      name = _Value.Substring(i, (1 + nameEndIndex - i))

      ' The value begins right after '=' and white space there is not skipped. So "a= 1" reads an
      ' empty value for a, then fails on "1" as a name.
      valueStartIndex = nameEndIndex + 2
      Select Case (_Chars(valueStartIndex))
        Case """"c
          valueStartIndex = valueStartIndex + 1 ' get rid of the quotes
          ' The closing-quote search runs through endIndex + 1. Without a closing quote
          ' valueEndIndex is -2 and the no-value error is raised below. Empty quotes give
          ' valueEndIndex = valueStartIndex - 1, an empty value.
          valueEndIndex = _Value.IndexOf(""""c, valueStartIndex, (2 + endIndex - valueStartIndex)) - 1
        Case "'"c
          valueStartIndex = valueStartIndex + 1
          valueEndIndex = _Value.IndexOf("'"c, valueStartIndex, (2 + endIndex - valueStartIndex)) - 1
        Case Else
          ' An unquoted value stops before white space, '>' or '/'.
          valueEndIndex = valueStartIndex
          While (valueEndIndex <= endIndex)
            Dim tagChar As Char = _Chars(valueEndIndex)
            If (Char.IsWhiteSpace(tagChar)) OrElse (tagChar = ">"c) OrElse (tagChar = "/"c) Then
              valueEndIndex = valueEndIndex - 1
              Exit While
            End If

            valueEndIndex = valueEndIndex + 1
          End While
      End Select

      If (valueStartIndex = valueEndIndex + 1) Then
        value = ""
      Else
        If (valueStartIndex > valueEndIndex) Then
          Throw (New ImlParseException(String.Format("Attribute has no value at Line {0}, Column {1}.", _
                                                   1 + GetLineNumber(valueStartIndex), 1 + GetColumnNumber(valueStartIndex))))
        End If
        value = _Value.Substring(valueStartIndex, (1 + valueEndIndex - valueStartIndex))
      End If

      ' The character before the value tells whether it was quoted. Example: a="xy" at index 0 has
      ' its value at 3 to 4 and the closing quote at 5, so 6 is returned.
      Select Case (_Chars((valueStartIndex - 1)))
        Case """"c, "'"c ' values enclosed in quotes
          Return (valueEndIndex + 2) ' so the next character after the closing quote
        Case Else
          Return (valueEndIndex + 1)
      End Select

    End Function

#End Region

#Region " Conversion of number ranges "

    ''' <summary>Get the line number (zero based) for a given index of the _content string.</summary>
    ''' <param name="index">Index of the character in the _condent string.</param>
    ''' <returns>Line number of the given character index.</returns>
    ''' <remarks>
    ''' Minor optimization, if GetLineNumber were called between GetColumnNumber, this impl will be on
    ''' average 25% faster than the basic impl.
    ''' Second optimization, if GetLineNumber were called repeatedly in a loop, this impl will be close
    ''' to 200% faster.
    ''' Finaly note: the original version using strings and the string tokenizer: 600 % slower. No typo.
    ''' The oridinal version using strings: 500% slower. No typo.
    ''' </remarks>
    Friend Function GetLineNumber(ByVal index As Integer) As Integer
      ' Moving forward adds only the carriage returns between the cached index and the new one.
      ' Moving back recounts from the start of the string. The result is zero-based.
      If (index > _PreviousGetLineNumberIndex) Then
        _PreviousGetLineNumberReturnValue = _PreviousGetLineNumberReturnValue + _
                                            BaseClasses.Utils.StringUtils.GetCharCount(_Value, _NEWLINE_CHAR, _
                                                                           _PreviousGetLineNumberIndex, (index - _PreviousGetLineNumberIndex))
        _PreviousGetLineNumberIndex = index
      ElseIf (index < _PreviousGetLineNumberIndex) Then
        If (index = 0) Then
          _PreviousGetLineNumberReturnValue = 0
        Else
          _PreviousGetLineNumberReturnValue = BaseClasses.Utils.StringUtils.GetCharCount(_Value, _NEWLINE_CHAR, _
                                                                             0, index)
        End If
        _PreviousGetLineNumberIndex = index
      End If

      Return _PreviousGetLineNumberReturnValue ' either no change since last call or reset
    End Function

    ''' <summary>Get the column number for a given index of the _content string.</summary>
    ''' <param name="index">Index of the character in the _content string.</param>
    ''' <returns>Column number of the given character index.</returns>
    Friend Function GetColumnNumber(ByVal index As Integer) As Integer
      Dim colNum As Integer = 0

      If (index > 0) Then
        ' Searches back from the character before index. With no carriage return, LastIndexOf
        ' gives -1 and the column equals index. Example: "ab", CR, "cd" at index 4 gives 4 - 2 - 1
        ' = 1, zero-based.
        Dim last_newline_index As Integer = _Value.LastIndexOf(_NEWLINE_CHAR, (index - 1))
        colNum = index - last_newline_index - 1
      End If

      Return colNum
    End Function

#End Region

  End Class

End Namespace
