' Parses source text with a GOLD grammar read from a compiled grammar file, and turns chosen rule
' reductions into SourceBlock entries that carry character offsets. GoldAPI2 keeps all of its
' state in shared fields. GrammarFile and CodeLanguage must be set before ParseContent, which
' builds the grammar on first use and loads per-language rules from ParserControl.xml in the
' grammar's folder. For each reduction whose rule is listed there, a ParseControl turns signed
' token positions into begin and end offsets, an item name and a parameter. A marker region
' appended to the input proves the parse reached the end; on success the marker is dropped,
' comment blocks may be added, ParseResult is sorted and an empty error list is returned.
Imports GoldParser
Imports System.IO
Imports System.Text

Public Class GoldAPI2

  ''' <summary>
  ''' Members start at 2, so the value 0 that Reset assigns matches no member and CreateParser
  ''' rejects it in its Case Else until CodeLanguage is set again.
  ''' </summary>
  Public Enum Language
    VB = 2
    CSharp
    HTML
  End Enum
  Private Shared _language As Language
  Private Shared LINE_COMMENT As String
  Private Shared _cgtfile As FileInfo
  Private Shared _grammar As Grammar
  ''' <summary>
  ''' Text appended to every input in ParseContent; its Region named TerminationTest must be the
  ''' last block reduced for a parse to count as complete. It is Nothing for HTML, which turns off
  ''' the end-of-text checks.
  ''' </summary>
  Private Shared _terminationtest As String
  Private Shared _parser As Parser
  ''' <summary>
  ''' Keys are "&lt;RuleName&gt;" strings from the control XML and are matched against the reduction
  ''' rule name; values are ParseControl objects.
  ''' </summary>
  Private Shared _parseLocations As Hashtable
  ''' <summary>
  ''' Token names at which syntax error recovery stops popping the parser stack; only the keys are
  ''' used.
  ''' </summary>
  Private Shared _safetokens As Hashtable
  ''' <summary>
  ''' Keyed by the GroupClose text, with the GroupOpen text as the value; ResetSyntaxError pops
  ''' tokens until it reaches the value.
  ''' </summary>
  Private Shared _grouptokens As Hashtable
  Private Shared _result As ArrayList
  Public Shared TraceList As ArrayList
  ''' <summary>
  ''' Only space and tab count as blank when AddCommentBlocks looks for a line's first character;
  ''' line breaks do not.
  ''' </summary>
  Private Shared _whiteSpace As Char() = {ChrW(32), ControlChars.Tab}

  ''' <summary>
  ''' The setter clears the file first and keeps the new one only if it exists, so Nothing, "" or a
  ''' missing path leave no grammar file. An existing grammar is not reloaded until Reset, and Reset
  ''' also clears this file.
  ''' </summary>
  Public Shared Property GrammarFile() As String
    Get
      If _cgtfile Is Nothing Then
        Return Nothing
      Else
        Return _cgtfile.FullName
      End If
    End Get
    Set(ByVal value As String)
      _cgtfile = Nothing
      If value = "" Then Exit Property
      Dim xfile As New FileInfo(value)
      If xfile.Exists Then
        _cgtfile = xfile
      End If
    End Set
  End Property
  Public Shared Property CodeLanguage() As Language
    Get
      Return _language
    End Get
    Set(ByVal value As Language)
      _language = value
    End Set
  End Property

  ''' <summary>
  ''' Reads the whole file with the system default encoding; an error on close is ignored so that it
  ''' cannot hide the result or the original exception.
  ''' </summary>
  Private Shared Function GetFileContent(ByVal path As String) As String
    Dim SR As StreamReader = Nothing
    Try
      SR = New StreamReader(path, System.Text.Encoding.Default)
      Return SR.ReadToEnd()
    Finally
      If Not IsNothing(SR) Then
        Try
          SR.Close()
        Catch ex As Exception
        End Try
      End If
    End Try
  End Function

  Public Shared ReadOnly Property ParseResult() As ArrayList
    Get
      Return _result
    End Get
  End Property

  ''' <summary>
  ''' Clears the grammar, language, rule table and log file, so GrammarFile and CodeLanguage must be
  ''' set again before the next parse. The safe and group token tables are only replaced on the next
  ''' load.
  ''' </summary>
  Public Shared Sub Reset()
    _cgtfile = Nothing
    _grammar = Nothing
    _language = CType(0, Language)
    _parser = Nothing
    _parseLocations = Nothing
    _logfile = Nothing
    TraceList = New ArrayList
    If Not _openlog Is Nothing Then
      _openlog.Close()
      _openlog = Nothing
    End If
  End Sub
  ''' <summary>
  ''' Returns True at once if a grammar is already loaded, so the XML and the language settings are
  ''' read once per Reset. Any exception, such as a missing XML file or a duplicate key, resets all
  ''' state and returns False.
  ''' </summary>
  Private Shared Function CreateParser(ByVal trimflg As Boolean) As Boolean
    If _cgtfile Is Nothing Then Return False
    If Not _grammar Is Nothing Then Return True

    Dim fs As FileStream = Nothing
    Try
      fs = New FileStream(_cgtfile.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
      Dim BR As BinaryReader = New BinaryReader(fs)
      _grammar = New Grammar(BR)

      ' ParserControl.xml must sit in the same folder as the grammar file.
      Dim xmlfs As String = Path.Combine(_cgtfile.DirectoryName, ParserControlFile)
      LoadControlXML(xmlfs)

      Select Case _language
        Case Language.HTML
          LINE_COMMENT = Nothing
          _terminationtest = Nothing
        Case Language.CSharp
          LINE_COMMENT = "//"
          ' The marker starts on a new line so it cannot merge with the last line of the input,
          ' and it ends with blank lines.
          _terminationtest = ControlChars.NewLine + "#region ""TerminationTest""" + ControlChars.NewLine + "#endregion" + ControlChars.NewLine + ControlChars.NewLine
        Case Language.VB
          LINE_COMMENT = "'"
          _terminationtest = ControlChars.NewLine + "#Region ""TerminationTest""" + ControlChars.NewLine + "#End Region" + ControlChars.NewLine + ControlChars.NewLine
        Case Else
          Reset()
          Return False
      End Select

      _ignoreBlocks = New ArrayList
      _ignoreBlocks.Add("NameSpace")
      _ignoreBlocks.Add("Region")

    Catch ex As Exception
      Reset()
      Return False
    Finally
      If Not IsNothing(fs) Then
        Try
          fs.Close()
        Catch ex As Exception
        End Try
      End If
    End Try
    Return True
  End Function
  ''' <summary>
  ''' Picks the LanguageGroup whose Language child equals the enum name, such as "VB". XmlResolver
  ''' is Nothing, so no external resource is fetched. Hashtable.Add throws on a duplicate rule, safe
  ''' token or group close, and that error reaches CreateParser's handler.
  ''' </summary>
  Private Shared Sub LoadControlXML(ByVal xmlFile As String)
    Dim doc As New Xml.XmlDocument
    doc.XmlResolver = Nothing
    doc.Load(xmlFile)

    Dim snode As String = "ParseInfo/LanguageGroup[Language=""" & _language.ToString & """]"
    Dim node As Xml.XmlNode = doc.SelectSingleNode(snode)
    _parseLocations = New Hashtable
    _safetokens = New Hashtable
    _grouptokens = New Hashtable

    For Each child As Xml.XmlNode In node
      Select Case child.Name
        Case "BNFRuleInfo"
          Dim rulename As String = child.SelectSingleNode("RuleName").InnerText
          Dim bnfname As String = child.SelectSingleNode("BNFName").InnerText

          Dim begin1 As String = child.SelectSingleNode("BeginFirst").InnerText
          Dim begin2 As String = child.SelectSingleNode("BeginLast").InnerText
          Dim end1 As String = child.SelectSingleNode("EndFirst").InnerText
          Dim end2 As String = child.SelectSingleNode("EndLast").InnerText
          Dim item As String = child.SelectSingleNode("ItemLocation").InnerText
          Dim param As String = child.SelectSingleNode("ParameterLocation").InnerText

          ' Angle brackets are added so that the key has the same form as the rule names looked up
          ' during reductions; the six position values must be numeric or CLng throws.
          _parseLocations.Add("<" & rulename & ">", New ParseControl(bnfname, CLng(begin1), CLng(begin2), CLng(end1), CLng(end2), CLng(item), CLng(param)))
        Case "SafeToken"
          Dim safetoken As String = child.InnerText
          _safetokens.Add(child.InnerText, "")
        Case "GroupToken"
          Dim groupclose As String = child.SelectSingleNode("GroupClose").InnerText
          Dim groupopen As String = child.SelectSingleNode("GroupOpen").InnerText
          _grouptokens.Add(groupclose, groupopen)
      End Select
    Next
  End Sub

  ''' <summary>
  ''' Returns a list of error strings, where an empty list means success and ParseResult holds the
  ''' sorted blocks. Empty or Nothing input returns an empty list with an empty ParseResult.
  ''' </summary>
  Public Shared Function ParseContent(ByVal contents As String, Optional ByVal ignore As System.Collections.ArrayList = Nothing, Optional ByVal trimflg As Boolean = True) As ArrayList
    TraceList = New ArrayList

    Dim xresult As ArrayList
    xresult = New ArrayList
    _result = New ArrayList

    If contents = "" Or IsNothing(contents) Then
      Return xresult
    End If

    If _grammar Is Nothing Then
      If CreateParser(True) = False Then
        xresult.Add("Could not create parser")
        Return xresult
      End If
    End If

    ' The input comes first, so block offsets computed against content are also valid offsets into
    ' the caller's text.
    Dim content As String = contents & _terminationtest
    Dim mysr As StringReader = New StringReader(content)
    _parser = New Parser(mysr, _grammar)
    _parser.TrimReductions = trimflg

    Dim done As Boolean = False
    Dim parseerror As Boolean = False
    Dim eofrecv As Boolean = False
    Dim groupErrCnt As Integer = 0
    Dim groupIndex As Integer = -1

    Do While Not done And Not parseerror

      Dim result As ParseMessage
      Try
        result = _parser.Parse()
      Catch ex As Exception
        ' An exception from the engine ends the parse with a single line-number message; blocks
        ' gathered so far stay in _result.
        Dim lineno As Long = _parser.LineNumber
        xresult.Add("Parser failed at line " & lineno)
        mysr.Close()
        Return xresult
      End Try

      Dim xlocation As Integer = _parser.TokenCharPosition
      Select Case result
        Case ParseMessage.TokenRead
          Dim tokenname As String = _parser.TokenSymbol.Name.ToLower
          Select Case tokenname
            ' For VB and C# this message is recorded every time EOF is read; on a parse that ends
            ' with the marker it is only traced and then discarded. From here on, errors end the
            ' parse instead of triggering recovery.
            Case "eof"
              If Not IsNothing(_terminationtest) Then
                xresult.Add("Unexpected EOF")
              End If
              eofrecv = True
          End Select

        ' Reductions arrive innermost first, so blocks are appended in order of completion and put
        ' in order by the later Sort. Rules missing from the control XML produce no block.
        Case ParseMessage.Reduction
          Dim rrule As Rule = _parser.ReductionRule
          Dim rcount As Long = rrule.Count
          Dim rulename As String = rrule.Name

          Dim control As ParseControl = Nothing
          If Not IsNothing(_parseLocations) Then
            control = CType(_parseLocations(rulename), ParseControl)
          End If
          If Not IsNothing(control) Then
            Dim bnfname As String = control.BNF
            Dim tlist As ArrayList = _parser.GetReductionTokens

            Dim begin1 As Long = control.Begin1(tlist)
            Dim itemname As String = control.ItemName(tlist, content)

            Dim begin2 As Long = control.Begin2(tlist)
            Dim paramname As String = control.ParamName(tlist, content)
            Dim end1 As Long = control.End1(tlist)
            Dim end2 As Long = control.End2(tlist)
            Dim newblock As SourceBlock = New SourceBlock(bnfname, itemname, paramname, begin1, begin2, end1, end2)
            _result.Add(newblock)
          End If
        Case ParseMessage.Accept
          done = True
        Case ParseMessage.LexicalError
          ' Before EOF the error is recovered by dropping tokens and parsing goes on; after EOF
          ' nothing is left to resynchronise on, so the parse stops.
          If Not eofrecv Then
            ResetSyntaxError(ParseMessage.LexicalError)
          Else
            xresult.Add("Lexical Error")
            parseerror = True
          End If
        Case ParseMessage.SyntaxError
          If Not eofrecv Then
            ResetSyntaxError(ParseMessage.SyntaxError)
          Else
            xresult.Add("Syntax Error")
            parseerror = True
          End If
        Case ParseMessage.CommentError
          xresult.Add("Comment Error")
          parseerror = True
        Case ParseMessage.InternalError
          xresult.Add("Internal table error in Gold ParseToken")
          parseerror = True
      End Select

    Loop

    mysr.Close()

    ' Success means the last block added is the marker region. For example, if recovery popped
    ' tokens so that the marker was never reduced last, "Parser closing block missing" is
    ' reported.
    If _result.Count > 0 Then
      Dim termx As SourceBlock = CType(_result.Item(_result.Count - 1), SourceBlock)
      If Not IsNothing(_terminationtest) AndAlso (termx.BnfName = "Region" And termx.ItemName = "TerminationTest") Then
        _result.Remove(termx)
        AddtoTrace(xresult.Count.ToString & " errors discarded", xresult)

        ' Comment blocks are added only when the caller passes an ignore list; they go in before
        ' Sort, so they end up in offset order with the parsed blocks.
        If Not contents = "" And Not IsNothing(ignore) Then
          AddCommentBlocks(contents, _result, ignore)
        End If
        _result.Sort()
        ' Errors recovered during a successful parse were written to TraceList just above and are
        ' not returned.
        Return New ArrayList  'return empty error collection
      Else
        If Not IsNothing(_terminationtest) Then
          xresult.Add("Parser closing block missing")
        End If
      End If

    Else
      xresult.Add("Parser has no results")
    End If
    AddtoTrace(xresult.Count.ToString & " errors reported", xresult)
    Return xresult
  End Function
  ''' <summary>
  ''' Walks the text one line at a time and merges consecutive lines whose first non-blank text is
  ''' LINE_COMMENT into one Comment block. The block starts at its first line, indentation included,
  ''' and ends at the start of the next line. For example, "' a\n' b\nSub X\n" gives one block from
  ''' 0 to 8.
  ''' </summary>
  Private Shared Sub AddCommentBlocks(ByVal content As String, ByVal result As ArrayList, ByVal ignore As ArrayList)

    'all - add all comment blocks to result; otherwise, add only if not inside a block already

    Dim idx As Integer = 0
    Dim Cstartloc As Integer = -1
    Dim Cendloc As Integer = -1
    Dim contentLen As Integer = content.Length - 1
    If content = "" Or IsNothing(content) Or IsNothing(ignore) Then Exit Sub

    'determine if we should filter to only header comment
    Dim onlyHeader As Boolean
    ' With "All" first in the list every comment run is added; otherwise a run is added only if
    ' IsInBlock finds no enclosing block.
    If ignore.Count > 0 AndAlso CStr(ignore(0)) = "All" Then
      onlyHeader = False
    Else
      onlyHeader = True
    End If

    Do

      'advance idx to the next non-blank character
      Dim myidx As Integer = idx
      While idx < contentLen AndAlso content.IndexOfAny(_whiteSpace, idx, 1) >= 0
        idx += 1
      End While
      'is the content comment now?  Or eof?
      If idx > contentLen - LINE_COMMENT.Length OrElse content.IndexOf(LINE_COMMENT, idx, LINE_COMMENT.Length) < 0 Then
        'This is not comment
        If Cstartloc >= 0 Then
          ' Cendloc still points at the line break of the previous comment line, so Cendloc + 1 is
          ' the start of the current line.
          If Not (onlyHeader) OrElse Not IsInBlock(Cstartloc, result, ignore) Then
            'Add comment block
            result.Add(New SourceBlock("Comment", "", "", Cstartloc, Cstartloc, Cendloc + 1, Cendloc + 1))
          End If
        End If
        Cstartloc = -1
      Else
        If Cstartloc < 0 Then Cstartloc = myidx  'this is where comment starts
      End If
      'locate end of line
      Cendloc = content.IndexOf(vbLf, idx)
      If Cendloc >= 0 Then
        idx = Cendloc + 1
      Else
        idx = contentLen
      End If
    Loop While Not (Cendloc < 0 Or idx >= contentLen)
    ' A comment run that reaches the end of the text is closed at the last character index.
    If Cstartloc >= 0 Then
      If Not onlyHeader OrElse Not IsInBlock(Cstartloc, result, ignore) Then
        'Add comment block
        result.Add(New SourceBlock("Comment", "", "", Cstartloc, Cstartloc, contentLen, contentLen))
      End If
    End If
  End Sub
  ''' <summary>
  ''' A location counts as inside a block if it lies after Begin1 and at or before End2, unless the
  ''' block's BnfName is in the ignore list. For a block from 10 to 50, location 10 gives False and
  ''' 11 to 50 give True.
  ''' </summary>
  Public Shared Function IsInBlock(ByVal location As Integer, ByVal result As ArrayList, ByVal ignore As ArrayList) As Boolean
    For Each oneblock As SourceBlock In result
      If location > oneblock.Begin1 AndAlso location <= oneblock.End2 Then
        If IsNothing(ignore) OrElse Not ignore.Contains(oneblock.BnfName) Then
          Return True
        End If
      End If
    Next
    Return False
  End Function
  ''' <summary>
  ''' Adds nothing when there are no errors; otherwise writes the message followed by each error on
  ''' its own line.
  ''' </summary>
  Private Shared Sub AddtoTrace(ByVal msg As String, ByVal errlst As ArrayList)
    If errlst.Count > 0 Then
      Dim msgx As New StringBuilder(msg)
      For Each erm As String In errlst
        msgx.Append(ControlChars.NewLine + erm)
      Next
      TraceList.Add(msgx.ToString)
    End If
  End Sub


  ''' <summary>
  ''' Error recovery for ParseContent. Pending input tokens are always cleared, so a lexical error
  ''' simply resumes at the next token. For a group token every stack token up to and including the
  ''' one named by the table value is popped. Otherwise tokens are popped until a safe token is on
  ''' top, and that token stays.
  ''' </summary>
  Private Shared Sub ResetSyntaxError(ByVal msg As ParseMessage)
    Dim symbolx As Symbol = _parser.TokenSymbol

    _parser.ClearInputTokens()

    Select Case msg
      Case ParseMessage.LexicalError
        ' Resume at the next token
        Return
    End Select

    ' If the error was a group error, then remove all the tokens in the group
    If _grouptokens.Contains(symbolx.Name) Then
      Dim CloseToken As String = CType(_grouptokens(symbolx.Name), String)
      symbolx = _parser.PeekToken

      Do While _parser.StackIndex >= 1
        _parser.PopToken()
        If CloseToken = symbolx.Name Then Exit Do
        symbolx = _parser.PeekToken
      Loop

      Return
    End If

    ' Remove all the tokens
    symbolx = _parser.PeekToken
    Do While _parser.StackIndex >= 1 AndAlso Not _safetokens.Contains(symbolx.Name)
      _parser.PopToken()
      symbolx = _parser.PeekToken
    Loop
  End Sub

#Region "log trace"
  Private Shared _logfile As FileInfo
  ''' <summary>
  ''' Only an existing file is accepted; setting the property also closes any writer left open by
  ''' LogResult.
  ''' </summary>
  Public Shared Property LogFile() As String
    Get
      If _logfile Is Nothing Then
        Return Nothing
      Else
        Return _logfile.FullName
      End If
    End Get
    Set(ByVal value As String)
      _logfile = Nothing
      If _openlog Is Nothing Then
      Else
        _openlog.Close()
      End If
      If value Is Nothing Then Return
      If value = "" Then Exit Property
      Dim xfile As New FileInfo(value)
      If xfile.Exists Then
        _logfile = xfile
      End If
    End Set
  End Property
  Private Shared _openlog As StreamWriter
  ''' <summary>
  ''' Each call opens the file for appending, writes a separator line and the text, and closes it.
  ''' Nothing is written if no log file is set or the file no longer exists.
  ''' </summary>
  Public Shared Sub LogResult(ByVal rslt As String)
    If _logfile Is Nothing Then Exit Sub
    If Not _logfile.Exists Then Exit Sub
    _openlog = System.IO.File.AppendText(_logfile.FullName)
    _openlog.WriteLine("-------------------------------")
    _openlog.WriteLine(rslt)
    _openlog.Flush()
    _openlog.Close()
  End Sub
#End Region
  Private Shared _ignoreBlocks As ArrayList
  Private Const ParserControlFile As String = "ParserControl.xml"

End Class
''' <summary>
''' Holds, for one grammar rule, the block name and six signed positions read from the control XML.
''' A value of 0 means "not used" and yields offset 0 or an empty name. A positive n selects the
''' start of the first terminal found at or after token n; a negative -n selects the end of the
''' first trailer found at or before token n. Values above 100 count from the end: 101 is the last
''' token and 102 the one before it.
''' </summary>
Public Class ParseControl
  Private _bnf As String
  Private _b1 As Long
  Private _b2 As Long
  Private _e1 As Long
  Private _e2 As Long
  Private _item As Long
  Private _param As Long

  Public Sub New(ByVal bnf As String, ByVal b1 As Long, ByVal b2 As Long, ByVal e1 As Long, ByVal e2 As Long, ByVal item As Long, ByVal param As Long)
    _bnf = bnf
    _b1 = b1
    _b2 = b2
    _e1 = e1
    _e2 = e2
    _item = item
    _param = param
  End Sub
  Public ReadOnly Property BNF() As String
    Get
      Return _bnf
    End Get
  End Property

  ''' <summary>
  ''' Returns the raw configured position, not an offset into the text.
  ''' </summary>
  Public ReadOnly Property Begin1() As Long
    Get
      Return _b1
    End Get
  End Property
  ''' <summary>
  ''' For example, 1 gives the start of the first terminal in the reduction, and -2 gives start plus
  ''' length of the trailer found at token 2 or earlier; 0 is returned when no token qualifies.
  ''' </summary>
  Public ReadOnly Property Begin1(ByVal tokenlist As ArrayList) As Long
    Get
      If _b1 = 0 Then Return 0

      If _b1 > 0 Then
        Dim m As XToken = TerminalAtStart(tokenlist, _b1)
        If m Is Nothing Then
          Return 0
        Else
          Return m.Start
        End If
      Else
        Dim m As XToken = TerminalAtEnd(tokenlist, -_b1)
        If m Is Nothing Then
          Return 0
        Else
          Return m.Start + m.Length
        End If
      End If

    End Get
  End Property

  Public ReadOnly Property Begin2() As Long
    Get
      Return _b2
    End Get
  End Property
  ''' <summary>
  ''' Same encoding as Begin1, applied to the BeginLast value.
  ''' </summary>
  Public ReadOnly Property Begin2(ByVal tokenlist As ArrayList) As Long
    Get
      If _b2 = 0 Then Return 0
      If _b2 > 0 Then
        Dim m As XToken = TerminalAtStart(tokenlist, _b2)
        If m Is Nothing Then
          Return 0
        Else
          Return m.Start
        End If
      Else
        Dim m As XToken = TerminalAtEnd(tokenlist, -_b2)
        If m Is Nothing Then
          Return 0
        Else
          Return m.Start + m.Length
        End If
      End If
    End Get
  End Property

  Public ReadOnly Property End1() As Long
    Get
      Return _e1
    End Get
  End Property
  ''' <summary>
  ''' Same encoding as Begin1, applied to the EndFirst value.
  ''' </summary>
  Public ReadOnly Property End1(ByVal tokenlist As ArrayList) As Long
    Get
      If _e1 = 0 Then Return 0

      If _e1 > 0 Then
        Dim m As XToken = TerminalAtStart(tokenlist, _e1)
        If m Is Nothing Then
          Return 0
        Else
          Return m.Start
        End If
      Else
        Dim m As XToken = TerminalAtEnd(tokenlist, -_e1)
        If m Is Nothing Then
          Return 0
        Else
          Return m.Start + m.Length
        End If
      End If
    End Get
  End Property
  Public ReadOnly Property End2() As Long
    Get
      Return _e2
    End Get
  End Property
  ''' <summary>
  ''' Same encoding as Begin1, applied to the EndLast value.
  ''' </summary>
  Public ReadOnly Property End2(ByVal tokenlist As ArrayList) As Long
    Get
      If _e2 = 0 Then Return 0

      If _e2 > 0 Then
        Dim m As XToken = TerminalAtStart(tokenlist, _e2)
        If m Is Nothing Then
          Return 0
        Else
          Return m.Start
        End If
      Else
        Dim m As XToken = TerminalAtEnd(tokenlist, -_e2)
        If m Is Nothing Then
          Return 0
        Else
          Return m.Start + m.Length
        End If
      End If
    End Get
  End Property

  Public ReadOnly Property Item() As Long
    Get
      Return _item
    End Get
  End Property
  ''' <summary>
  ''' Text of the selected token in the parsed content. A token that is only a line break becomes
  ''' "", and a value wrapped in double quotes loses them, so "TerminationTest" in quotes becomes
  ''' TerminationTest, which is what the marker check in ParseContent compares against.
  ''' </summary>
  Public ReadOnly Property ItemName(ByVal tokenlist As ArrayList, ByVal xcontents As String) As String
    Get
      If _item = 0 Then Return ""
      Dim xresult As String
      Dim m As XToken
      If _item > 0 Then
        m = TerminalAtStart(tokenlist, _item)
      Else
        m = TerminalAtEnd(tokenlist, -_item)
      End If
      If m Is Nothing Then Return ""


      xresult = xcontents.Substring(m.Start, m.Length)
      If IsNothing(xresult) OrElse xresult = ControlChars.NewLine OrElse xresult = vbLf Then
        xresult = ""
      Else
        'Discard ending string indicator
        If xresult.IndexOf(""""c, 0, 1) = 0 AndAlso xresult.IndexOf(""""c, xresult.Length - 1) > 0 Then
          xresult = xresult.Substring(1, xresult.Length - 2)
        End If
      End If
      Return xresult
    End Get
  End Property

  Public ReadOnly Property Param() As Long
    Get
      Return _param
    End Get
  End Property
  ''' <summary>
  ''' Same selection and cleanup as ItemName, using the ParameterLocation value.
  ''' </summary>
  Public ReadOnly Property ParamName(ByVal tokenlist As ArrayList, ByVal xcontents As String) As String
    Get
      If _param = 0 Then Return ""
      Dim xresult As String
      Dim m As XToken
      If _param > 0 Then
        m = TerminalAtStart(tokenlist, _param)
      Else
        m = TerminalAtEnd(tokenlist, -_param)
      End If
      If m Is Nothing Then Return ""

      xresult = xcontents.Substring(m.Start, m.Length)
      If IsNothing(xresult) OrElse xresult = ControlChars.NewLine OrElse xresult = vbLf Then
        xresult = ""
      Else
        'Discard ending string indicator
        If xresult.IndexOf(""""c, 0, 1) = 0 AndAlso xresult.IndexOf(""""c, xresult.Length - 1) > 0 Then
          xresult = xresult.Substring(1, xresult.Length - 2)
        End If
      End If
      Return xresult
    End Get
  End Property
  ''' <summary>
  ''' Scans forward from the 1-based position idx to the last token and returns the first
  ''' non-Nothing GetTerminal result, or Nothing if there is none.
  ''' </summary>
  Private Function TerminalAtStart(ByVal tokenlist As ArrayList, ByVal idx As Long) As XToken
    Dim myidx As Long
    Dim mycount As Long

    mycount = tokenlist.Count
    If idx > 100 Then
      idx = mycount - (idx - 101)
    End If
    For myidx = idx - 1 To mycount - 1
      Dim token As XToken = CType(tokenlist.Item(CInt(myidx)), XToken)
      Dim terminal As XToken = token.GetTerminal
      If Not IsNothing(terminal) Then
        Return terminal
      End If
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' Scans backward from the 1-based position idx to the first token and returns the first
  ''' non-Nothing GetTrailer result; a position past the token count gives Nothing.
  ''' </summary>
  Private Shared Function TerminalAtEnd(ByVal tokenlist As ArrayList, ByVal idx As Long) As XToken
    Dim myidx As Long
    Dim mycount As Long

    mycount = tokenlist.Count
    If idx > 100 Then
      idx = mycount - (idx - 101)
    End If
    If idx > mycount Then Return Nothing
    For myidx = idx - 1 To 0 Step -1
      Dim token As XToken = CType(tokenlist.Item(CInt(myidx)), XToken)
      Dim trailer As XToken = token.GetTrailer
      If Not IsNothing(trailer) Then
        Return trailer
      End If
    Next
    Return Nothing
  End Function
End Class
