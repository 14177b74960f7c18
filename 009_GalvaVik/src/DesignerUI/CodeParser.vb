' Parses a VB or C# code-behind text into character ranges for its Imports/Using statements,
' regions, namespaces, classes and methods, and edits the text at those ranges. Refresh loads the
' file or keeps the given text, and ParseString rebuilds the lists through GoldParseString, whose
' passes add namespaces before classes and classes before methods. Every stored range indexes into
' _contents, so edits leave the ranges stale until the next parse. Edit methods find a target with
' FindClass, FindNamespace or FindRegion, then call TabInterface.InsertCode or rewrite _contents,
' and can restore a snapshot on failure. IdentifyLogicalErrors and the Section helpers read the
' same lists.
#Region " Imports "

Imports Telescope
Imports GalvaVik.DesignerUI.TelescopeShared
Imports BaseClasses.Utils
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Text
Imports GalvaVik.DesignerUI.PageBuilder
Imports GalvaVik.Designer
Imports GalvaVik.Designer.WebPageUtils
Imports System.Management

#End Region

Namespace DesignerUI

    ''' <summary>
    ''' Base for the language-specific parsers: subclasses supply the members in the Abstract
    ''' Members region, and this class owns parsing, lookup and editing of the text.
    ''' </summary>
    Friend MustInherit Class CodeParser

#Region " Member Variables "

        ''' <summary>
        ''' Grammar file names that GoldParseString picks from the configured code language;
        ''' CommonUtils.GetCodeGrammarPath turns the chosen name into a full path.
        ''' </summary>
        Const CompiledGrammarFileVB As String = "VB.cgt"
        Const CompiledGrammarFileCSharp As String = "CSharp.cgt"
        ''' <summary>
        ''' When False, FindClass, FindNamespace and FindInclude uppercase both sides with the
        ''' invariant culture before comparing, and FindRegion switches to
        ''' InvariantCultureIgnoreCase; the constructor sets it.
        ''' </summary>
        Private _IsCaseSensitive As Boolean = True
        ''' <summary>
        ''' Stays "" when the parser is built from a string; every edit method checks this and then
        ''' turns off both the code-tab jump and the save to disk.
        ''' </summary>
        Private _filePath As String
        ''' <summary>
        ''' The text that every stored position indexes into; edits replace it, and the positions
        ''' match it again only after ParseString or Refresh.
        ''' </summary>
        Protected _contents As String
        ''' <summary>
        ''' Set from the constructor's text or by LoadFileContents on each disk read; edits to
        ''' _contents leave it as it was.
        ''' </summary>
        Private _originalContents As String
        ''' <summary>
        ''' These four lists are replaced with new empty lists at the start of every Refresh and
        ''' ParseString, so a list taken from a property before a reparse keeps the old entries.
        ''' </summary>
        Private _includes As ArrayList
        Private _regions As ArrayList
        Private _namespaces As ArrayList
        Private _classes As ArrayList
        ''' <summary>
        ''' Keyed by block start offset, so IsPositionIgnored walks blocks in file order; only the
        ''' constructor and Refresh clear it, ParseString does not.
        ''' </summary>
        Private _ignoredBlocks As SortedList
        ''' <summary>
        ''' Begin and end token positions of namespaces, classes and methods; GoldParseString
        ''' replaces it with a new StackedTokens on each parse.
        ''' </summary>
        Private _blockTokens As StackedTokens
        ''' <summary>
        ''' The three first-position fields hold the smallest start offset seen for a namespace, an
        ''' Imports/Using, or a class, with -1 meaning none was found; IdentifyLogicalErrors
        ''' compares them to check order.
        ''' </summary>
        Private _firstNamespace As Long
        Private _firstImports As Long
        Private _firstClass As Long
        ''' <summary>
        ''' Messages collected by IdentifyLogicalErrors; ResetLogicalErrors replaces the list with
        ''' an empty one.
        ''' </summary>
        Private _logicalErrors As ArrayList
        ' record the last changed date when refresh is called first time
        Private _lastChanged As DateTime = Nothing
        ''' <summary>
        ''' Trimmed from method names by GetSectionMethods when onlyBase is set, e.g.
        ''' "LoadData_Base" gives the key "LoadData".
        ''' </summary>
        Private Const BASE_METHOD_SUFFIX As String = "_Base"
        ''' <summary>
        ''' Trimmed from class names by GetSectionClasses and required at the start of a parent name
        ''' by ClassInfo.ClassType, e.g. "BaseOrders" gives "Orders".
        ''' </summary>
        Private Const BASE_CLASS_PREFIX As String = "Base"

        ''' <summary>
        ''' Shared by every parser instance rather than held per object.
        ''' </summary>
        Friend Shared TraceList As New ArrayList
#End Region

#Region " Abstract Members "

        ''' <summary>
        ''' Appended after each CRLF of inserted code by the class and method inserts so every
        ''' following line gets one more indentation step.
        ''' </summary>
        Protected MustOverride ReadOnly Property LanguageTab() As String

        Protected MustOverride Function FileExtension() As String

        ''' <summary>
        ''' Used to comment out methods, classes, namespaces and event hookups, and as the literal
        ''' in the single-line comment regex.
        ''' </summary>
        Public MustOverride ReadOnly Property SingleLineCommentIndicator() As String

        ''' <summary>
        ''' The block-token and boundary finders here are called by ParseString, after the comment
        ''' and string ignore blocks are set, only on the path where GoldParseString does not end
        ''' the parse.
        ''' </summary>
        Protected MustOverride Sub FindBlockTokens(ByVal contents As String, ByRef blockTokens As StackedTokens)

        Protected MustOverride Sub FindNamespaceBoundaries(ByRef contents As String)

        Protected MustOverride Sub FindClassBoundaries(ByRef contents As String)

        Protected MustOverride Sub FindMethodBoundaries(ByRef contents As String)

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Builds the parser from a file path (strIsAFilePath True) or from code text and parses at
        ''' once, so a parse error thrown by GoldParseString comes out of this constructor.
        ''' </summary>
        Friend Sub New(ByVal str As String, Optional ByVal strIsAFilePath As Boolean = True, _
             Optional ByVal isCaseSensitive As Boolean = True)
            MyBase.New()
            _IsCaseSensitive = isCaseSensitive
            _includes = New ArrayList(1)
            _regions = New ArrayList(1)
            _namespaces = New ArrayList(1)
            _classes = New ArrayList(3)
            _ignoredBlocks = New SortedList(3)
            ResetLogicalErrors()
            _filePath = ""
            ' For a path the text starts empty, the trimmed path is stored, and Refresh(True) then
            ' loads the file.
            If strIsAFilePath = True Then
                str = str.Trim()
                Dim compS As String = str.ToUpper(CultureInfo.InvariantCulture)
                _contents = ""
                _originalContents = ""
                _filePath = str
            Else
                ' For text, _contents and _originalContents both take the string, and
                ' Refresh(False) parses it without touching the disk.
                _contents = str
                _originalContents = str
            End If
            Refresh(strIsAFilePath)

        End Sub

#End Region

#Region " Telescope-related methods "

        ''' <summary>
        ''' Switches to the code tab for this parser through TabInterface; the default -1 cursor
        ''' position is passed through unchanged.
        ''' </summary>
        Friend Function JumpToCode( _
             Optional ByVal cursorPosition As Integer = -1) As Boolean
            Return TabInterface.JumpToCode(Me, cursorPosition)
        End Function

        ''' <summary>
        ''' Returns the JumpToCode result unless a class whose Name equals className with the =
        ''' operator is found, in which case the result of the cursor moves is returned.
        ''' </summary>
        Friend Function JumpToClassCode(ByVal className As String) As Boolean
            Dim result As Boolean
            result = JumpToCode()
            If result Then
                For Each oneClassInfo As ClassInfo In Classes
                    If oneClassInfo.Name = className Then
                        Dim cursorPosition As Integer
                        ' The cursor goes one character past the start of the class body; e.g. a
                        ' body starting at 420 puts it at 421.
                        cursorPosition = oneClassInfo.innerBlock.StartPosition + 1
                        ' Scrolls to the class end first and then, if that worked, to the class
                        ' start with the same cursor; a failure on the first move leaves the loop
                        ' and returns False.
                        result = SetCursorPosition(cursorPosition, oneClassInfo.EndPosition)
                        If Not result Then Exit For
                        result = SetCursorPosition(cursorPosition, oneClassInfo.StartPosition)
                        Exit For
                    End If
                Next
            End If
            Return result
        End Function

        ''' <summary>
        ''' The cursor lands at the end offset of the method body and the view scrolls to the method
        ''' start; if the class or method is not found only the JumpToCode result is returned.
        ''' </summary>
        Friend Function JumpToMethodCode(ByVal className As String, ByVal methodName As String) As Boolean
            Dim result As Boolean
            result = JumpToCode()
            Dim classCode As ClassInfo
            classCode = FindClass(className)
            If result AndAlso Not IsNothing(classCode) Then
                Dim methodCode As MethodInfo
                methodCode = classCode.FindMethod(methodName)
                If Not IsNothing(methodCode) Then
                    Dim cursorPosition As Integer
                    cursorPosition = methodCode.innerBlock.EndPosition + 0
                    result = SetCursorPosition(cursorPosition, methodCode.StartPosition)
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Passes the path and the optional insertion and scroll offsets to TabInterface, with -1
        ''' for either when not given.
        ''' </summary>
        Friend Function JumpToCodeAfterUpdate(ByVal path As String, _
        Optional ByVal insertionPosition As Integer = -1, _
        Optional ByVal scrollPosition As Integer = -1) As Boolean
            Return TabInterface.JumpToCodeAfterUpdate(Me, path, insertionPosition, scrollPosition)
        End Function

        ''' <summary>
        ''' Returns "" when the namespace is unknown; getBodyOnly takes the inner range instead of
        ''' the whole declaration.
        ''' </summary>
        Friend Function GetNamespaceCode( _
        ByVal namespaceName As String, Optional ByVal getBodyOnly As Boolean = False) As String
            Dim n As NamespaceInfo
            n = FindNamespace(namespaceName)
            If Not IsNothing(n) Then
                Dim startPos, endPos As Integer
                If getBodyOnly Then
                    startPos = n.innerBlock.StartPosition
                    endPos = n.innerBlock.EndPosition
                Else
                    startPos = n.StartPosition
                    endPos = n.EndPosition
                End If
                ' Length is endPos - startPos + 1, so the character at endPos is included; e.g.
                ' 10..19 yields ten characters.
                Return _contents.Substring(startPos, endPos - startPos + 1)
            End If
            Return ""
        End Function

        Friend Function GetClassCode(ByVal className As String, _
                Optional ByVal getBodyOnly As Boolean = False) As String
            Dim class1 As ClassInfo
            class1 = FindClass(className)
            If Not IsNothing(class1) Then
                Dim startPos, endPos As Integer
                If getBodyOnly Then
                    startPos = class1.innerBlock.StartPosition
                    endPos = class1.innerBlock.EndPosition
                Else
                    startPos = class1.StartPosition
                    endPos = class1.EndPosition
                End If
                ' Length is endPos - startPos, so here the character at endPos is left out; e.g.
                ' 10..19 yields nine characters.
                Return _contents.Substring(startPos, endPos - startPos)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' The class comes from FindClass and the method from an exact-name FindMethod on it; ""
        ''' comes back when either is missing.
        ''' </summary>
        Friend Function GetMethodCode(ByVal className As String, _
            ByVal methodName As String, Optional ByVal getBodyOnly As Boolean = False) As String
            Dim class1 As ClassInfo
            class1 = FindClass(className)
            If Not IsNothing(class1) Then
                Dim method As MethodInfo
                method = class1.FindMethod(methodName)
                If Not IsNothing(method) Then
                    Dim startPos, endPos As Integer
                    If getBodyOnly Then
                        startPos = method.innerBlock.StartPosition
                        endPos = method.innerBlock.EndPosition
                    Else
                        startPos = method.StartPosition
                        endPos = method.EndPosition
                    End If
                    ' Same end-exclusive length as GetClassCode.
                    Return _contents.Substring(startPos, endPos - startPos)
                End If
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Only the region name and occurrence are matched; no class limit applies because
        ''' FindRegion gets "" as class name.
        ''' </summary>
        Friend Function GetRegionCode(ByVal regionName As String, _
          Optional ByVal getBodyOnly As Boolean = False, Optional ByVal getOccurrence As Integer = 1) As String

            Dim reg As RegionInfo
            ' getOccurrence counts from 1 among regions with exactly this name, so 2 returns the
            ' second such region in parse order.
            reg = FindRegion(regionName, "", getOccurrence)
            If Not IsNothing(reg) Then
                Dim startPos, endPos As Integer
                If getBodyOnly Then
                    startPos = reg.innerBlock.StartPosition
                    endPos = reg.innerBlock.EndPosition
                Else
                    startPos = reg.StartPosition
                    endPos = reg.EndPosition
                End If
                Return _contents.Substring(startPos, endPos - startPos)
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Inserts code just inside the start of a method body and returns False when the class or
        ''' method is missing.
        ''' </summary>
        Friend Function InsertCodeAtMethodBeginning( _
             ByVal className As String, ByVal methodName As String, ByVal code As String, _
                 Optional ByVal jumpToCodeTab As Boolean = True, _
                 Optional ByVal saveToDisk As Boolean = False, _
                 Optional ByVal displayStatusMsg As Boolean = True, _
                 Optional ByVal reparse As Boolean = True) As Boolean
            If _filePath = "" Then ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            ' Empty code returns True before any lookup, so it succeeds even for an unknown class
            ' or method.
            If code = "" Then Return True

            ' Strings are immutable, so this reference keeps the pre-edit text for the rollback
            ' below.
            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            ' Every CRLF in the code gains one LanguageTab, e.g. "a\r\nb" with a tab of "\t"
            ' becomes "a\r\n\tb"; a trailing CRLF therefore also ends in a tab.
            code = code.Replace(vbCrLf, vbCrLf + LanguageTab)
            If Not IsNothing(oneClassInfo) Then
                Dim oneMethodInfo As MethodInfo
                oneMethodInfo = oneClassInfo.FindMethod(methodName)
                If Not IsNothing(oneMethodInfo) Then
                    Dim insertionPosition As Integer
                    Dim cursorPosition As Integer
                    ' Insertion is three characters past the body start and the cursor three
                    ' characters before the end of the inserted text; e.g. body start 100 and 20
                    ' characters of code give insertion 103 and cursor 120.
                    insertionPosition = oneMethodInfo.innerBlock.StartPosition + 3
                    cursorPosition = insertionPosition + code.Length - 3
                    success = InsertCode( _
                        FilePath, code, insertionPosition, cursorPosition, -1, "", jumpToCodeTab, saveToDisk)
                    If displayStatusMsg Then
                        If success Then
                            Dim statusForm As Main.MainForm = Main.MainForm.Instance
                            If Not IsNothing(statusForm) Then
                                statusForm.objMainStatusBar.Text = "Code has been added to the beginning of the " + methodName + " method."
                            End If
                        End If
                    End If
                End If
            End If
            ' Rollback happens only when reparse is set, the insert failed and the code tab was
            ' not used: _contents returns to the snapshot and the lists are rebuilt from it.
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success
        End Function

        ''' <summary>
        ''' Same flow as InsertCodeAtMethodBeginning, but the code goes at the end of the method
        ''' body.
        ''' </summary>
        Friend Function InsertCodeAtMethodEnd( _
             ByVal className As String, ByVal methodName As String, ByVal code As String, _
            Optional ByVal jumpToCodeTab As Boolean = True, _
            Optional ByVal saveToDisk As Boolean = False, _
            Optional ByVal displayStatusMsg As Boolean = True, _
            Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            If code = "" Then Return True

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            code = code.Replace(vbCrLf, vbCrLf + LanguageTab)
            If Not IsNothing(oneClassInfo) Then
                Dim oneMethodInfo As MethodInfo
                oneMethodInfo = oneClassInfo.FindMethod(methodName)
                If Not IsNothing(oneMethodInfo) Then
                    Dim insertionPosition As Integer
                    Dim cursorPosition As Integer
                    ' Insertion sits exactly at the body's end offset with no +3 shift; e.g. end
                    ' 500 and 20 characters give cursor 517.
                    insertionPosition = oneMethodInfo.innerBlock.EndPosition
                    cursorPosition = insertionPosition + code.Length - 3
                    success = InsertCode( _
                        FilePath, code, insertionPosition, cursorPosition, -1, "", jumpToCodeTab, saveToDisk)
                    If displayStatusMsg Then
                        If success Then
                            Dim statusForm As Main.MainForm = Main.MainForm.Instance
                            If Not IsNothing(statusForm) Then
                                statusForm.objMainStatusBar.Text = "Code has been added to the end of the " + methodName + " method."
                            End If
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Puts code at offset 0, ahead of any Imports or Using statements.
        ''' </summary>
        Friend Function InsertCodeAtFileBeginning( _
             ByVal code As String, _
                 Optional ByVal jumpToCodeTab As Boolean = True, _
                 Optional ByVal saveToDisk As Boolean = False, _
                 Optional ByVal displayStatusMsg As Boolean = True, _
                 Optional ByVal reparse As Boolean = True) As Boolean

            Dim insertionPosition As Integer
            Dim cursorPosition As Integer

            If _filePath = "" Then ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            If code = "" Then Return True

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            ' Reindented like the class and method inserts even at the file start, so every line
            ' after the first begins with LanguageTab.
            code = code.Replace(vbCrLf, vbCrLf + LanguageTab)
            insertionPosition = 0 ' To insert at the beginning of file
            ' The cursor goes just after the inserted text, e.g. 30 characters leave it at 30;
            ' there is no -3 here.
            cursorPosition = insertionPosition + code.Length
            success = InsertCode( _
                FilePath, code, insertionPosition, cursorPosition, -1, "", jumpToCodeTab, saveToDisk)
            If displayStatusMsg Then
                If success Then
                    Dim statusForm As Main.MainForm = Main.MainForm.Instance
                    If Not IsNothing(statusForm) Then
                        statusForm.objMainStatusBar.Text = "The code has been added to the beginning of the file."
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Inserts at the exact start offset of the class body; the cursor goes right after the
        ''' inserted text, e.g. start 200 and 40 characters give 240.
        ''' </summary>
        Friend Function InsertCodeAtClassBeginning( _
             ByVal className As String, ByVal code As String, _
                 Optional ByVal jumpToCodeTab As Boolean = True, _
                 Optional ByVal saveToDisk As Boolean = False, _
                 Optional ByVal displayStatusMsg As Boolean = True, _
                 Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            If code = "" Then Return True

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False

            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            code = code.Replace(vbCrLf, vbCrLf + LanguageTab)
            If Not IsNothing(oneClassInfo) Then
                Dim insertionPosition As Integer
                Dim cursorPosition As Integer
                ' Unlike the method and namespace beginnings there is no three-character shift
                ' here.
                insertionPosition = oneClassInfo.innerBlock.StartPosition
                cursorPosition = insertionPosition + code.Length
                success = InsertCode( _
                    FilePath, code, insertionPosition, cursorPosition, -1, "", jumpToCodeTab, saveToDisk)
                If displayStatusMsg Then
                    If success Then
                        Dim statusForm As Main.MainForm = Main.MainForm.Instance
                        If Not IsNothing(statusForm) Then
                            statusForm.objMainStatusBar.Text = "The code has been added to the beginning of the " + className + " class."
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function
        ''' <summary>
        ''' Inserts at the start of a method inside "Section 1" regions. For page-class
        ''' customization it searches all Section 1 methods by name alone; otherwise it looks for
        ''' the class among Section 1 classes, and only when no class at all lies in Section 1 does
        ''' it fall back to InsertCodeAtMethodBeginning.
        ''' </summary>
        Friend Function InsertCodeAtMethodBeginingForCC(ByVal className As String,
                                                        ByVal methodName As String, _
                                                        ByVal code As String, _
                                                        ByVal isPageClassCustomization As Boolean) As Boolean

            Dim sectionClass As ClassInfo
            Dim success As Boolean
            Dim cursorForCC As Integer = 0
            If isPageClassCustomization Then
                Dim methods As SortedList
                Dim sectionMethod As MethodInfo
                Dim key As String = ""
                ' Keys are method names and values MethodInfo; when several classes share a method
                ' name the first one met is kept, so className plays no part in this branch.
                methods = GetSectionMethods("Section 1", False, True)

                For Each key In methods.Keys

                    sectionMethod = CType(methods.Item(key), MethodInfo)
                    ' Names are compared after invariant uppercasing, so "Page_Load" matches
                    ' "PAGE_LOAD".
                    If StringUtils.InvariantUCase(sectionMethod.Name).Equals(StringUtils.InvariantUCase(methodName)) Then
                        cursorForCC = sectionMethod.innerBlock.StartPosition
                        ' InsertCodeAtCursor runs with its default options, so the code tab is
                        ' used and the code goes in as given, without reindenting line breaks.
                        success = InsertCodeAtCursor(cursorForCC, code)
                        Return success
                    End If
                Next
            Else
                Dim sectionClasses As SortedList
                Dim key As String = ""
                sectionClasses = GetSectionClasses("Section 1", False, True)
                ' A non-empty Section 1 list that lacks the class or method falls through to
                ' Return False rather than to the fallback.
                If sectionClasses.Count > 0 Then
                    For Each key In sectionClasses.Keys

                        sectionClass = CType(sectionClasses.Item(key), ClassInfo)

                        If StringUtils.InvariantUCase(sectionClass.Name).Equals(StringUtils.InvariantUCase(className)) Then
                            For Each mInfo As MethodInfo In sectionClass.Methods

                                If StringUtils.InvariantUCase(mInfo.Name).Equals(StringUtils.InvariantUCase(methodName)) Then
                                    cursorForCC = mInfo.innerBlock.StartPosition

                                    success = InsertCodeAtCursor(cursorForCC, code)

                                    Return success
                                End If
                            Next
                        End If
                    Next
                Else
                    Return InsertCodeAtMethodBeginning(className, methodName, code)
                End If
            End If
            ' Reached when no matching method, or no matching class, was found in Section 1.
            Return False
        End Function

        ''' <summary>
        ''' Mirror of InsertCodeAtMethodBeginingForCC that inserts at the end offset of the method
        ''' body, with InsertCodeAtMethodEnd as the fallback.
        ''' </summary>
        Friend Function InsertCodeAtMethodEndForCC(ByVal className As String,
                                                   ByVal methodName As String,
                                                   ByVal code As String, ByVal isPageClassCustomization As Boolean) As Boolean
            Dim sectionClass As ClassInfo
            Dim success As Boolean
            Dim cursorForCC As Integer = 0
            If isPageClassCustomization Then

                Dim methods As SortedList
                Dim sectionMethod As MethodInfo
                Dim key As String = ""
                methods = GetSectionMethods("Section 1", False, True)

                For Each key In methods.Keys

                    sectionMethod = CType(methods.Item(key), MethodInfo)
                    If StringUtils.InvariantUCase(sectionMethod.Name).Equals(StringUtils.InvariantUCase(methodName)) Then
                        cursorForCC = sectionMethod.innerBlock.EndPosition
                        success = InsertCodeAtCursor(cursorForCC, code)
                        Return success
                    End If
                Next
            Else
                Dim sectionClasses As SortedList
                Dim key As String = ""
                sectionClasses = GetSectionClasses("Section 1", False, True)
                If sectionClasses.Count > 0 Then
                    For Each key In sectionClasses.Keys

                        sectionClass = CType(sectionClasses.Item(key), ClassInfo)

                        If StringUtils.InvariantUCase(sectionClass.Name).Equals(StringUtils.InvariantUCase(className)) Then
                            For Each mInfo As MethodInfo In sectionClass.Methods

                                If StringUtils.InvariantUCase(mInfo.Name).Equals(StringUtils.InvariantUCase(methodName)) Then
                                    cursorForCC = mInfo.innerBlock.EndPosition

                                    success = InsertCodeAtCursor(cursorForCC, code)

                                    Return success
                                End If
                            Next
                        End If
                    Next
                Else
                    Return InsertCodeAtMethodEnd(className, methodName, code)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Inserts at the start of a Section 1 region body for page-class customization, or at the
        ''' start of a Section 1 class body otherwise, falling back to InsertCodeAtClassBeginning
        ''' when no class lies in Section 1.
        ''' </summary>
        Friend Function InsertCodeAtClassBeginningForCC(ByVal className As String, _
                                                        ByVal code As String, _
                                                        ByVal isPageClassCustomization As Boolean) As Boolean
            Dim cInfo As ClassInfo
            Dim cursorForCC As Integer = 0
            Dim success As Boolean
            If isPageClassCustomization Then
                Dim region As RegionInfo
                ' className is not used on this path; the first region, in parse order, whose name
                ' starts with "Section 1" receives the code.
                For Each region In Regions
                    If region.Name.StartsWith("Section 1") Then
                        cursorForCC = region.innerBlock.StartPosition
                        success = InsertCodeAtCursor(cursorForCC, code)
                        Return success
                    End If
                Next

            Else
                Dim key As String = ""
                Dim sectionClasses As SortedList
                sectionClasses = GetSectionClasses("Section 1", False, True)
                If sectionClasses.Count > 0 Then
                    For Each key In sectionClasses.Keys

                        cInfo = CType(sectionClasses.Item(key), ClassInfo)

                        If StringUtils.InvariantUCase(cInfo.Name).Equals(StringUtils.InvariantUCase(className)) Then
                            cursorForCC = cInfo.innerBlock.StartPosition
                            success = InsertCodeAtCursor(cursorForCC, code)
                            Return success
                        End If
                    Next
                Else
                    Return InsertCodeAtClassBeginning(className, code)
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Mirror of InsertCodeAtClassBeginningForCC that targets the end offset of the region or
        ''' class body, with InsertCodeAtClassEnd as the fallback.
        ''' </summary>
        Friend Function InsertCodeAtClassEndForCC(ByVal className As String, _
                                                  ByVal code As String, _
                                                  ByVal isPageClassCustomization As Boolean) As Boolean
            Dim cInfo As ClassInfo
            Dim cursorForCC As Integer = 0
            Dim success As Boolean
            If isPageClassCustomization Then
                Dim region As RegionInfo
                For Each region In Regions
                    If region.Name.StartsWith("Section 1") Then
                        cursorForCC = region.innerBlock.EndPosition
                        success = InsertCodeAtCursor(cursorForCC, code)
                        Return success
                    End If
                Next

            Else
                Dim key As String = ""
                Dim sectionClasses As SortedList
                sectionClasses = GetSectionClasses("Section 1", False, True)
                If sectionClasses.Count > 0 Then
                    For Each key In sectionClasses.Keys

                        cInfo = CType(sectionClasses.Item(key), ClassInfo)

                        If StringUtils.InvariantUCase(cInfo.Name).Equals(StringUtils.InvariantUCase(className)) Then
                            cursorForCC = cInfo.innerBlock.EndPosition
                            success = InsertCodeAtCursor(cursorForCC, code)
                            Return success
                        End If
                    Next
                Else
                    Return InsertCodeAtClassEnd(className, code)
                End If
            End If
            Return False


        End Function

        ''' <summary>
        ''' Appends code at the end of a class body; replaceStartingVBCrlfWith, when given, replaces
        ''' every CRLF in the code instead of adding LanguageTab after it.
        ''' </summary>
        Friend Function InsertCodeAtClassEnd( _
             ByVal className As String, ByVal code As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal displayStatusMsg As Boolean = True, _
             Optional ByVal reparse As Boolean = True, _
             Optional ByVal replaceStartingVBCrlfWith As String = Nothing) As Boolean

            If _filePath = "" Then ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            If code = "" Then Return True

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False

            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            ' Nothing selects the default reindent; passing "" instead strips every CRLF from the
            ' code.
            If replaceStartingVBCrlfWith Is Nothing Then
                code = code.Replace(vbCrLf, vbCrLf + LanguageTab)
            Else
                code = code.Replace(vbCrLf, replaceStartingVBCrlfWith)
            End If
            If Not IsNothing(oneClassInfo) Then
                Dim insertionPosition As Integer
                Dim cursorPosition As Integer
                insertionPosition = oneClassInfo.innerBlock.EndPosition
                ' The cursor lands three characters before the end of the inserted text, e.g. end
                ' 800 and 25 characters give 822.
                cursorPosition = insertionPosition + code.Length - 3
                success = InsertCode( _
                    FilePath, code, insertionPosition, cursorPosition, -1, "", jumpToCodeTab, saveToDisk)
                If displayStatusMsg Then
                    If success Then
                        Dim statusForm As Main.MainForm = Main.MainForm.Instance
                        If Not IsNothing(statusForm) Then
                            statusForm.objMainStatusBar.Text = "The code has been added to the end of the " + className + " class."
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Inserts three characters past the start of a namespace body, with the cursor three
        ''' characters short of the end of the inserted text.
        ''' </summary>
        Friend Function InsertCodeAtNamespaceBeginning( _
             ByVal namespaceName As String, ByVal code As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal displayStatusMsg As Boolean = True, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            If code = "" Then Return True

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False

            Dim oneNamespace As NamespaceInfo
            oneNamespace = FindNamespace(namespaceName)
            If Not IsNothing(oneNamespace) Then
                Dim insertionPosition As Integer
                Dim cursorPosition As Integer
                ' No LanguageTab reindent happens for namespaces; the code goes in as passed, e.g.
                ' body start 50 and 10 characters give insertion 53 and cursor 60.
                insertionPosition = oneNamespace.innerBlock.StartPosition + 3
                cursorPosition = insertionPosition + code.Length - 3
                success = InsertCode( _
                    FilePath, code, insertionPosition, cursorPosition, -1, "", jumpToCodeTab, saveToDisk)
                If displayStatusMsg Then
                    If success Then
                        Dim statusForm As Main.MainForm = Main.MainForm.Instance
                        If Not IsNothing(statusForm) Then
                            statusForm.objMainStatusBar.Text = "The code has been added to the beginning of the " + namespaceName + " namespace."
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Appends code at the end offset of a namespace body, again without reindenting line
        ''' breaks.
        ''' </summary>
        Friend Function InsertCodeAtNamespaceEnd( _
             ByVal namespaceName As String, ByVal code As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal displayStatusMsg As Boolean = True, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                '  and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            If code = "" Then Return True

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneNamespaceInfo As NamespaceInfo
            oneNamespaceInfo = FindNamespace(namespaceName)
            If Not IsNothing(oneNamespaceInfo) Then
                Dim insertionPosition As Integer
                Dim cursorPosition As Integer
                insertionPosition = oneNamespaceInfo.innerBlock.EndPosition
                cursorPosition = insertionPosition + code.Length - 3
                success = InsertCode( _
                    FilePath, code, insertionPosition, cursorPosition, -1, "", jumpToCodeTab, saveToDisk)
                If displayStatusMsg Then
                    If success Then
                        Dim statusForm As Main.MainForm = Main.MainForm.Instance
                        If Not IsNothing(statusForm) Then
                            statusForm.objMainStatusBar.Text = "The code has been added to the end of the " + namespaceName + " namespace."
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Inserts code at a caller-given offset, replacing codeToReplace there when given, and
        ''' shows in the status message the count value InsertCode hands back.
        ''' </summary>
        Friend Function InsertCodeAtCursor( _
             ByVal insertionPosition As Integer, ByVal code As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal displayStatusMsg As Boolean = True, _
             Optional ByVal reparse As Boolean = True, _
             Optional ByVal codeToReplace As String = "") As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            If code = "" Then Return True

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim cursorPosition As Integer
            ' The cursor is three characters before the end of the inserted text, e.g. offset 1000
            ' and 12 characters give 1009.
            cursorPosition = insertionPosition + code.Length - 3
            Dim count As Integer = 0
            ' count is passed ByRef to InsertCode, which can set it before the status message
            ' reads it.
            success = InsertCode( _
                FilePath, code, insertionPosition, cursorPosition, -1, _
                    codeToReplace, jumpToCodeTab, saveToDisk, count)
            If displayStatusMsg Then
                If success Then
                    Dim statusForm As Main.MainForm = Main.MainForm.Instance
                    If Not IsNothing(statusForm) Then
                        statusForm.objMainStatusBar.Text = "The code has been added at position " + CStr(count) + "."
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Adds code after the last named class, or at the very end of the text when there is no
        ''' named class or its end offset is negative.
        ''' </summary>
        Friend Function InsertCodeAfterLastClass( _
             ByVal code As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal displayStatusMsg As Boolean = True, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If
            If code = "" Then Return True

            Dim contentsSnapshot As String = Contents
            Dim insertionPosition As Integer
            Dim cursorPosition As Integer
            Dim success As Boolean = False

            ' The default target is the end of the text, e.g. 5000 for a 5000-character text.
            insertionPosition = Me._contents.Length
            Dim lastClass As ClassInfo
            ' Classes() leaves out the unnamed class, so the last entry is the last named class in
            ' the order classes were added.
            If Me.Classes().Count > 0 Then
                lastClass = CType(Me.Classes().Item(Me.Classes.Count - 1), ClassInfo)
                If lastClass.EndPosition >= 0 Then
                    insertionPosition = lastClass.EndPosition
                End If
            End If
            cursorPosition = insertionPosition + code.Length - 3
            success = InsertCode( _
                FilePath, code, insertionPosition, cursorPosition, -1, "", jumpToCodeTab, saveToDisk)
            If displayStatusMsg Then
                If success Then
                    Dim statusForm As Main.MainForm = Main.MainForm.Instance
                    If Not IsNothing(statusForm) Then
                        statusForm.objMainStatusBar.Text = "Code has been added to the end of the file."
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function


        ''' <summary>
        ''' For C#, finds a line calling EventHandler with methodName inside the method named after
        ''' the class, outside any ignored block, and returns its start and exclusive end offsets
        ''' through the ByRef arguments.
        ''' </summary>
        Private Function FindEventHookup(ByVal className As String, ByVal methodName As String, _
        ByRef eventHookupStart As Integer, ByRef eventHookupEnd As Integer) As Boolean
            Dim language As CodeLanguage
            language = AppInfoSettings.Current.GetCodeLanguageFromString()
            ' Returns False at once for any language other than C#, leaving the ByRef offsets as
            ' they were.
            If language <> CodeLanguage.CSharp Then Return False
            Dim method As MethodInfo
            Dim result As Boolean = False
            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            If Not IsNothing(oneClassInfo) Then
                method = oneClassInfo.FindMethod(className)
                If Not IsNothing(method) Then
                    ' parse contents for an "EventHandler(MethodName);" hookup
                    Dim mCode As String
                    mCode = GetMethodCode(className, className)
                    Dim regexMatch As Match
                    Dim searchStart As Integer = 0
                    Do While True
                        ' The pattern takes everything before the call on its line,
                        ' "EventHandler", optional blanks, "(", the method name, ")", ";" and
                        ' trailing spaces or tabs; e.g. "    this.Load += new
                        ' EventHandler(Page_Load);" matches for Page_Load.
                        regexMatch = Regex.Match(mCode.Substring(searchStart), _
                            "[^\n]*EventHandler\s*\(\s*" + methodName + "\s*\);[ \t]*", Me.DefaultRegExOptions)
                        If Not regexMatch.Success OrElse regexMatch.Index < 0 Then Exit Do
                        ' Offsets are rebased onto the whole text as method start plus search
                        ' start plus match index; an ignored match moves the search past itself
                        ' and the loop tries again.
                        If IsPositionIgnored(method.StartPosition + searchStart + regexMatch.Index) Then
                            searchStart = searchStart + regexMatch.Index + regexMatch.Length
                            ' continue looping
                        Else
                            ' set the eventHookupStart/End and exit
                            result = True
                            ' The end offset is exclusive: start plus match length.
                            eventHookupStart = method.StartPosition + searchStart + regexMatch.Index
                            eventHookupEnd = eventHookupStart + regexMatch.Length
                            Exit Do
                        End If
                    Loop
                End If
            End If
            Return result
        End Function

        ''' <summary>
        ''' Comments out a whole method line by line and, for C#, first comments out its event
        ''' hookup; returns False when the class or method is missing.
        ''' </summary>
        Friend Function CommentOutMethod( _
             ByVal className As String, ByVal methodName As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal displayStatusMsg As Boolean = True, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                '  and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            If Not IsNothing(oneClassInfo) Then
                Dim oneMethodInfo As MethodInfo
                oneMethodInfo = oneClassInfo.FindMethod(methodName)
                If Not IsNothing(oneMethodInfo) Then
                    Dim insertionPosition2 As Integer
                    Dim cursorPosition2 As Integer
                    Dim insertionPosition As Integer
                    Dim cursorPosition As Integer
                    Dim cursorScrollPosition As Integer

                    insertionPosition2 = -1
                    cursorPosition2 = -1
                    If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                        ' The hookup text is replaced by itself with SingleLineCommentIndicator in
                        ' front, then the class and method are looked up again.
                        If FindEventHookup(className, methodName, insertionPosition2, cursorPosition2) Then
                            Dim c As String = _contents.Substring(insertionPosition2, _
                                cursorPosition2 - insertionPosition2)
                            InsertCode( _
                                FilePath, Me.SingleLineCommentIndicator + c, insertionPosition2, _
                                    insertionPosition2, insertionPosition2, c, jumpToCodeTab, saveToDisk)
                            ' fix the offsets of the methodinfo
                            oneClassInfo = FindClass(className)
                            oneMethodInfo = oneClassInfo.FindMethod(methodName)
                        End If
                    End If

                    Dim t As String  ' buffer to insert
                    Dim methodText As String  ' code being replaced

                    'start of method
                    insertionPosition = oneMethodInfo.StartPosition - 5
                    ' The value above, five characters before the method start, is what InsertCode
                    ' gets as its scroll offset; the cursor goes to the method's end offset.
                    cursorPosition = oneMethodInfo.EndPosition
                    cursorScrollPosition = oneMethodInfo.StartPosition
                    Dim insertionPosition3 As Integer
                    insertionPosition3 = oneMethodInfo.EndPosition
                    'gets beginning of line
                    Dim indexval As Integer
                    indexval = oneMethodInfo.StartPosition - 1
                    While _contents.Chars(indexval) = " " _
                        OrElse _contents.Chars(indexval) = vbTab
                        indexval -= 1
                    End While


                    If indexval < 0 Then
                        indexval = 0
                    ElseIf _contents.Chars(indexval) <> " " OrElse _contents.Chars(indexval) = vbTab Then
                        indexval += 1
                    End If

                    cursorScrollPosition = indexval
                    ' The text from the start of the indentation up to two characters before the
                    ' method's end offset is what gets commented; e.g. start 6 and end 60 take
                    ' offsets 6..57.
                    methodText = Me._contents.Substring(cursorScrollPosition, insertionPosition3 - cursorScrollPosition - 2)

                    ' The indicator goes in front of the first line and after each CRLF, e.g. "
                    ' Sub A()\r\n  End Sub" becomes "'  Sub A()\r\n'  End Sub" in VB; lines ending
                    ' in a bare LF get no marker.
                    t = Me.SingleLineCommentIndicator + System.Text.RegularExpressions.Regex.Replace(methodText, "\r\n", vbCrLf + Me.SingleLineCommentIndicator)

                    ' all set, time to insert, remember to adjust the cursorPositions if you are adding
                    ' to the position before insertionPosition3
                    Dim count As Integer = 0
                    ' InsertCode replaces methodText at the indentation start with the commented
                    ' text, using the method end as cursor and the offset five before the method
                    ' start as scroll position.
                    success = InsertCode( _
                        FilePath, t, cursorScrollPosition, cursorPosition, insertionPosition, methodText, jumpToCodeTab, saveToDisk, count)
                    If displayStatusMsg Then
                        If success Then
                            Dim statusForm As Main.MainForm = Main.MainForm.Instance
                            If Not IsNothing(statusForm) Then
                                statusForm.objMainStatusBar.Text = "The " + methodName + " method has been commented out."
                            End If
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Replaces a method, from the start of its indentation to its end offset, with content;
        ''' for C# the event hookup is commented out first, as in CommentOutMethod.
        ''' </summary>
        Friend Function ReplaceMethod( _
             ByVal className As String, ByVal methodName As String, _
             ByVal content As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal displayStatusMsg As Boolean = True, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then ' if there's no file path yet, it makes no sense to jump 
                ' to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; 
                ' change options
                jumpToCodeTab = False
                saveToDisk = False
            End If

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            If Not IsNothing(oneClassInfo) Then
                Dim oneMethodInfo As MethodInfo
                oneMethodInfo = oneClassInfo.FindMethod(methodName)
                If Not IsNothing(oneMethodInfo) Then
                    Dim insertionPosition2 As Integer
                    Dim cursorPosition2 As Integer
                    Dim insertionPosition As Integer
                    Dim cursorPosition As Integer
                    Dim cursorScrollPosition As Integer


                    'to comment out the event hookup of the method
                    insertionPosition2 = -1
                    cursorPosition2 = -1
                    If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                        If FindEventHookup(className, methodName, insertionPosition2, cursorPosition2) Then
                            Dim c As String = _contents.Substring(insertionPosition2, _
                                cursorPosition2 - insertionPosition2)
                            InsertCode( _
                                FilePath, Me.SingleLineCommentIndicator + c, insertionPosition2, _
                                    insertionPosition2, insertionPosition2, c, jumpToCodeTab, saveToDisk)
                            ' fix the offsets of the methodinfo
                            oneClassInfo = FindClass(className)
                            oneMethodInfo = oneClassInfo.FindMethod(methodName)
                        End If
                    End If

                    Dim row As String  ' code being replaced

                    'start of method
                    insertionPosition = oneMethodInfo.StartPosition - 5
                    ' As in CommentOutMethod, the scroll offset is five characters before the
                    ' method start and the cursor is the method's end offset.
                    cursorPosition = oneMethodInfo.EndPosition
                    cursorScrollPosition = oneMethodInfo.StartPosition
                    Dim insertionPosition1 As Integer
                    insertionPosition1 = oneMethodInfo.EndPosition


                    Dim index As Integer
                    index = oneMethodInfo.StartPosition - 1
                    While _contents.Chars(index) = " " _
                              OrElse _contents.Chars(index) = vbTab
                        index -= 1
                    End While

                    If index < 0 Then
                        index = 0
                    ElseIf _contents.Chars(index) <> " " OrElse _contents.Chars(index) = vbTab Then
                        index += 1
                    End If

                    cursorScrollPosition = index
                    ' Unlike CommentOutMethod the replaced text runs all the way to the end
                    ' offset, e.g. start 6 and end 60 take offsets 6..59; content is inserted as
                    ' given, without reindenting.
                    row = Me._contents.Substring(cursorScrollPosition, insertionPosition1 - cursorScrollPosition)

                    ' all set, time to insert, remember to adjust the cursorPositions if you are adding
                    ' to the position before insertionPosition1
                    Dim count As Integer = 0
                    success = InsertCode( _
                        FilePath, content, cursorScrollPosition, cursorPosition, insertionPosition, row, jumpToCodeTab, saveToDisk, count)
                    If displayStatusMsg Then
                        If success Then
                            Dim statusForm As Main.MainForm = Main.MainForm.Instance
                            If Not IsNothing(statusForm) Then
                                statusForm.objMainStatusBar.Text = "The " + methodName + " method has been commented out."
                            End If
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Edits _contents directly rather than through InsertCode. The marker goes at the class
        ''' start rather than at the start of its line, every line feed inside the class (LF or CRLF)
        ''' gets the marker, and a CRLF is added after the class. For example, "Class A\nEnd Class"
        ''' becomes "'Class A\n'End Class\r\n".
        ''' </summary>
        Friend Function CommentOutClass( _
             ByVal className As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            If Not IsNothing(oneClassInfo) Then
                Dim classStartPosition As Integer
                Dim classEndPosition As Integer
                Dim classBody As String
                classStartPosition = oneClassInfo.StartPosition
                classEndPosition = oneClassInfo.EndPosition
                classBody = Me.Contents.Substring(classStartPosition, _
                    classEndPosition - classStartPosition)
                classBody = Regex.Replace(classBody, "\n", vbLf + Me.SingleLineCommentIndicator)
                Me._contents = Me._contents.Substring(0, classStartPosition) + _
                    Me.SingleLineCommentIndicator + _
                    classBody + vbCrLf + _
                    Me._contents.Substring(classEndPosition)
                If saveToDisk Then
                    ' Writes only when the file text differs and PageUtils allows the write; a
                    ' refused write adds the path to DeploymentTools.ReadOnlyFiles, rolls
                    ' _contents back to the snapshot and reparses before returning False.
                    If Not PageUtils.AreFileAndStringIdentical(FilePath, Me._contents) Then
                        If PageUtils.IsWriteAllowed(FilePath, False, False, "saved", False) Then
                            SharedUtils.WriteTextFile(FilePath, Me._contents, False, True, "UTF8")
                        Else
                            DeploymentTools.ReadOnlyFiles.Add(FilePath)
                            _contents = contentsSnapshot
                            ParseString()
                            Return False
                        End If
                    End If
                End If
                ' Refresh(saveToDisk) rereads the file just written when saving, or reparses the
                ' edited text in memory when not.
                Me.Refresh(saveToDisk)
                success = True
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Comments out a namespace by putting the indicator at its start and after each CRLF
        ''' inside it; unlike CommentOutClass no CRLF is appended after it.
        ''' </summary>
        Friend Function CommentOutNamespace( _
             ByVal namespaceName As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneNamespaceInfo As NamespaceInfo
            oneNamespaceInfo = FindNamespace(namespaceName)
            If Not IsNothing(oneNamespaceInfo) Then
                Dim namespaceStartPosition As Integer
                Dim namespaceEndPosition As Integer
                Dim namespaceBody As String
                namespaceStartPosition = oneNamespaceInfo.StartPosition
                namespaceEndPosition = oneNamespaceInfo.EndPosition
                namespaceBody = Me.Contents.Substring( _
                    namespaceStartPosition, namespaceEndPosition - namespaceStartPosition)
                ' Only CRLF pairs are marked, e.g. "Namespace N\r\nEnd Namespace" becomes
                ' "'Namespace N\r\n'End Namespace".
                namespaceBody = Regex.Replace(namespaceBody, "\r\n", vbCrLf + Me.SingleLineCommentIndicator)
                Me._contents = Me._contents.Substring(0, namespaceStartPosition) + _
                    Me.SingleLineCommentIndicator + _
                    namespaceBody + _
                    Me._contents.Substring(namespaceEndPosition)
                ' Writes only when the file text differs and the write is allowed; otherwise
                ' returns False at once, leaving _contents edited and the lists not yet reparsed.
                If saveToDisk Then
                    If Not PageUtils.AreFileAndStringIdentical(FilePath, Me._contents) AndAlso _
                        PageUtils.IsWriteAllowed(FilePath, False, True, "saved", False) Then
                        SharedUtils.WriteTextFile(FilePath, Me._contents, False, True, "UTF8")
                    Else
                        Return False
                    End If
                End If
                Me.Refresh(saveToDisk)
                success = True
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Cuts the namespace's outer range, from its start offset up to but not including its end
        ''' offset, out of _contents and reparses.
        ''' </summary>
        Friend Function DeleteNamespace( _
             ByVal namespaceName As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneNamespaceInfo As NamespaceInfo
            oneNamespaceInfo = FindNamespace(namespaceName)
            If Not IsNothing(oneNamespaceInfo) Then
                Dim namespaceStartPosition As Integer
                Dim namespaceEndPosition As Integer
                Dim namespaceBody As String
                namespaceStartPosition = oneNamespaceInfo.StartPosition
                namespaceEndPosition = oneNamespaceInfo.EndPosition
                namespaceBody = Me.Contents.Substring(namespaceStartPosition, _
                    namespaceEndPosition - namespaceStartPosition)
                ' E.g. a namespace at 100..900 removes offsets 100..899 and keeps the character at
                ' 900.
                Me._contents = Me._contents.Substring(0, namespaceStartPosition) + _
                    Me._contents.Substring(namespaceEndPosition)
                ' Same save rule as CommentOutNamespace: no write means an immediate False with
                ' the edited text in place.
                If saveToDisk Then
                    If Not PageUtils.AreFileAndStringIdentical(FilePath, Me._contents) AndAlso _
                        PageUtils.IsWriteAllowed(FilePath, False, True, "saved", False) Then
                        SharedUtils.WriteTextFile(FilePath, Me._contents, False, True, "UTF8")
                    Else
                        Return False
                    End If
                End If
                Me.Refresh(saveToDisk)
                success = True
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Removes a class's outer range the same way as DeleteNamespace, end offset excluded, with
        ''' the same save rule.
        ''' </summary>
        Friend Function DeleteClass( _
             ByVal className As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            If Not IsNothing(oneClassInfo) Then
                Dim classStartPosition As Integer
                Dim classEndPosition As Integer
                Dim classBody As String
                classStartPosition = oneClassInfo.StartPosition
                classEndPosition = oneClassInfo.EndPosition
                classBody = Me.Contents.Substring(classStartPosition, _
                    classEndPosition - classStartPosition)
                Me._contents = Me._contents.Substring(0, classStartPosition) + _
                    Me._contents.Substring(classEndPosition)
                If saveToDisk Then
                    If Not PageUtils.AreFileAndStringIdentical(FilePath, Me._contents) AndAlso _
                        PageUtils.IsWriteAllowed(FilePath, False, True, "saved", False) Then
                        SharedUtils.WriteTextFile(FilePath, Me._contents, False, True, "UTF8")
                    Else
                        Return False
                    End If
                End If
                Me.Refresh(saveToDisk)
                success = True
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Deletes a method and, for C#, first blanks out its event hookup; returns False when the
        ''' class or method is missing.
        ''' </summary>
        Friend Function DeleteMethod( _
             ByVal className As String, ByVal methodName As String, _
             Optional ByVal jumpToCodeTab As Boolean = True, _
             Optional ByVal saveToDisk As Boolean = False, _
             Optional ByVal displayStatusMsg As Boolean = True, _
             Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If

            Dim contentsSnapshot As String = Contents
            Dim success As Boolean = False
            Dim oneClassInfo As ClassInfo
            oneClassInfo = FindClass(className)
            If Not IsNothing(oneClassInfo) Then
                Dim oneMethodInfo As MethodInfo
                oneMethodInfo = oneClassInfo.FindMethod(methodName)
                If Not IsNothing(oneMethodInfo) Then

                    Dim insertionPosition2 As Integer
                    Dim cursorPosition2 As Integer
                    Dim insertionPosition As Integer
                    Dim cursorPosition As Integer


                    'to remove the event hookup of the method
                    insertionPosition2 = -1
                    cursorPosition2 = -1
                    If AppInfoSettings.Current.GetCodeLanguageFromString() = CodeLanguage.CSharp Then
                        If FindEventHookup(className, methodName, insertionPosition2, cursorPosition2) Then
                            Dim c As String = _contents.Substring(insertionPosition2, _
                                cursorPosition2 - insertionPosition2)
                            ' The hookup text is replaced by a single space and Refresh(False)
                            ' reparses the current _contents before the class and method are
                            ' looked up again for new offsets.
                            InsertCode( _
                                FilePath, " ", insertionPosition2, _
                                    cursorPosition2, insertionPosition2, c, jumpToCodeTab, saveToDisk)
                            Refresh(False)
                            ' fix the offsets of the methodinfo
                            oneClassInfo = FindClass(className)
                            oneMethodInfo = oneClassInfo.FindMethod(methodName)

                        End If
                    End If

                    'start of method
                    insertionPosition = oneMethodInfo.StartPosition
                    ' The removed text runs from the method start to its end offset, end excluded:
                    ' Substring(start, (end + 1) - start - 1), e.g. 200..480 removes 280
                    ' characters.
                    cursorPosition = oneMethodInfo.EndPosition + 1

                    Dim methodBody As String
                    methodBody = Me.Contents.Substring(insertionPosition, _
                        cursorPosition - insertionPosition - 1)
                    ' InsertCode replaces methodBody with "" at the method start, and
                    ' Refresh(False) then rebuilds the lists from the result.
                    success = InsertCode( _
                        FilePath, "", insertionPosition, insertionPosition, insertionPosition, methodBody, jumpToCodeTab, saveToDisk)
                    Refresh(False)

                    If displayStatusMsg Then
                        If success Then
                            Dim statusForm As Main.MainForm = Main.MainForm.Instance
                            If Not IsNothing(statusForm) Then
                                statusForm.objMainStatusBar.Text = "The " + methodName + " method has been deleted."
                            End If
                            success = True
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success

        End Function

        ''' <summary>
        ''' Returns the name of the first namespace, in list order, whose outer range contains the
        ''' offset with both ends inclusive, or "" when none does.
        ''' </summary>
        Friend Function NamespaceFromPosition(ByVal positionInFile As Integer) As String
            Dim reg As NamespaceInfo
            Dim found As Boolean = False
            For Each reg In Me.Namespaces
                Dim startPos As Integer = reg.StartPosition
                Dim endPos As Integer = reg.EndPosition
                If positionInFile >= startPos AndAlso positionInFile <= endPos Then
                    Return reg.Name
                End If
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Same search over _classes, the unnamed class included; its -1..-1 range only matches
        ''' offset -1. Where class ranges nest, the class added first wins.
        ''' </summary>
        Friend Function ClassnameFromPosition(ByVal positionInFile As Integer) As String
            Dim reg As ClassInfo
            Dim found As Boolean = False
            For Each reg In Me._classes
                Dim startPos As Integer = reg.StartPosition
                Dim endPos As Integer = reg.EndPosition
                If positionInFile >= startPos AndAlso positionInFile <= endPos Then
                    Return reg.Name
                End If
            Next
            Return ""
        End Function
#End Region

#Region " Exposed Properties "

        ''' <summary>
        ''' Default property, so parser("N") tells whether FindNamespace finds "N" under the case
        ''' rule.
        ''' </summary>
        Default Friend ReadOnly Property IsNamespaceDefined(ByVal namespaceName As String) As Boolean
            Get
                Dim namespaceCode As NamespaceInfo
                namespaceCode = Me.FindNamespace(namespaceName)
                Return Not IsNothing(namespaceCode)
            End Get
        End Property

        ''' <summary>
        ''' True when FindClass finds a class of that name under the case rule.
        ''' </summary>
        Friend ReadOnly Property IsClassDefined(ByVal className As String) As Boolean
            Get
                Dim classCode As ClassInfo
                classCode = Me.FindClass(className)
                Return Not IsNothing(classCode)
            End Get
        End Property

        ''' <summary>
        ''' True only when the class exists and FindMethod finds a method of that name in it.
        ''' </summary>
        Friend ReadOnly Property IsMethodDefined(ByVal className As String, ByVal methodName As String) As Boolean
            Get
                Dim result As Boolean
                result = False
                Dim classCode As ClassInfo
                classCode = Me.FindClass(className)
                If Not IsNothing(classCode) Then
                    Dim codeMethod As MethodInfo
                    codeMethod = classCode.FindMethod(methodName)
                    If Not IsNothing(codeMethod) Then result = True
                End If
                Return result
            End Get
        End Property

#End Region

#Region " Exposed Methods "

        ''' <summary>
        ''' Returns an Imports/Using entry by name; "FIRST" and "LAST", in any case, return the
        ''' first or last entry in parse order, and Nothing comes back when there are none.
        ''' </summary>
        Friend Function FindInclude(ByVal includeName As String) As IncludeInfo
            Dim thereAreIncludes As Integer
            thereAreIncludes = _includes.Count
            If thereAreIncludes < 1 Then Return Nothing

            Dim compS As String
            compS = includeName.ToUpper(CultureInfo.InvariantCulture)
            If compS = "FIRST" Then Return CType(_includes(0), IncludeInfo)
            If compS = "LAST" Then Return CType(_includes(thereAreIncludes - 1), IncludeInfo)
            ' The case rule is applied after the FIRST/LAST test, so an include literally named
            ' First or Last is returned by position rather than by name.
            If Not Me._IsCaseSensitive Then
                includeName = includeName.ToUpper(CultureInfo.InvariantCulture)
            End If
            Dim oneInc As IncludeInfo
            For Each oneInc In _includes
                compS = oneInc.Name
                If Not Me._IsCaseSensitive Then compS = compS.ToUpper(CultureInfo.InvariantCulture)
                If compS = includeName Then Return oneInc
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Finds the n-th region whose name equals regionName, or starts with it when matchStart is
        ''' set, optionally limited to regions lying strictly inside a class's outer range.
        ''' </summary>
        Friend Function FindRegion(ByVal regionName As String, _
            Optional ByVal className As String = "", _
            Optional ByVal getOccurrence As Integer = 1, _
            Optional ByVal matchStart As Boolean = False) As RegionInfo
            Dim oneClass As ClassInfo = Nothing
            ' If className names no class, oneClass stays Nothing and the search is not limited.
            If className <> "" Then oneClass = FindClass(className)
            Dim sc As StringComparison
            If Me._IsCaseSensitive Then
                sc = StringComparison.InvariantCulture
            Else
                sc = StringComparison.InvariantCultureIgnoreCase
            End If
            ' occurrence counts only regions that pass both the name and the class test, so
            ' getOccurrence 2 skips the first such region.
            Dim occurrence As Integer = 1
            Dim oneRegion As RegionInfo
            For Each oneRegion In _regions
                Dim compS As String = oneRegion.Name
                Dim success As Boolean
                If matchStart Then
                    success = compS.StartsWith(regionName, sc)
                Else
                    success = compS.Equals(regionName, sc)
                End If
                If success Then
                    ' And binds tighter than OrElse, so this reads: no class, or the region starts
                    ' after and ends before the class; e.g. class 100..900 admits region 150..400
                    ' but not 100..400.
                    If oneClass Is Nothing OrElse _
                        oneRegion.StartPosition > oneClass.StartPosition And _
                        oneRegion.EndPosition < oneClass.EndPosition Then
                        If occurrence = getOccurrence Then Return oneRegion
                        occurrence += 1
                    End If
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first namespace whose name matches, uppercasing both sides with the
        ''' invariant culture when the parser is not case-sensitive.
        ''' </summary>
        Friend Function FindNamespace(ByVal namespaceName As String) As NamespaceInfo
            If Not Me._IsCaseSensitive Then
                namespaceName = namespaceName.ToUpper(CultureInfo.InvariantCulture)
            End If
            Dim oneNamespace As NamespaceInfo
            For Each oneNamespace In _namespaces
                Dim compS As String
                compS = oneNamespace.Name
                If Not Me._IsCaseSensitive Then compS = compS.ToUpper(CultureInfo.InvariantCulture)
                If compS = namespaceName Then Return oneNamespace
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Same lookup over _classes; FindClass("") returns the unnamed class that collects methods
        ''' outside every class.
        ''' </summary>
        Friend Function FindClass(ByVal className As String) As ClassInfo
            If Not Me._IsCaseSensitive Then
                className = className.ToUpper(CultureInfo.InvariantCulture)
            End If
            Dim oneClass As ClassInfo
            For Each oneClass In _classes
                Dim compS As String
                compS = oneClass.Name
                If Not Me._IsCaseSensitive Then compS = compS.ToUpper(CultureInfo.InvariantCulture)
                If compS = className Then Return oneClass
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Reparses from disk when the file exists and its timestamp is later than the one recorded
        ''' by the last Refresh that read the file.
        ''' </summary>
        Friend Sub RefreshIfNecessary()
            Dim classPath As String = Me.FilePath
            If Not System.IO.File.Exists(classPath) Then Exit Sub
            Dim lastChanged As DateTime
            ' The timestamp comes from SharedUtils.UpdateDateIfInFuture, the same call Refresh
            ' uses, so both sides of the compare are taken the same way.
            lastChanged = SharedUtils.UpdateDateIfInFuture(Me.FilePath)
            If Not IsNothing(Me._lastChanged) AndAlso _
            DateTime.Compare(Me._lastChanged, lastChanged) < 0 Then
                Me.Refresh(True)
            End If
        End Sub
        Private Function IsFrameWork20() As Boolean

            Return ApplicationFunctions.IsFrameWork20()

        End Function
#End Region

#Region " Tab cursor interface "

        ''' <summary>
        ''' Moves the code-tab cursor through TabInterface, passing this parser with both offsets.
        ''' </summary>
        Friend Function SetCursorPosition( _
             ByVal cursorPosition As Integer, ByVal scrollPosition As Integer) As Boolean
            Return TabInterface.SetCursorPosition(Me, cursorPosition, scrollPosition)
        End Function

#End Region

#Region " ReadOnly Properties "

        Friend ReadOnly Property FilePath() As String
            Get
                Return _filePath
            End Get
        End Property

        ''' <summary>
        ''' The live text; it changes after every edit while the stored offsets change only on the
        ''' next parse.
        ''' </summary>
        Friend ReadOnly Property Contents() As String
            Get
                Return _contents
            End Get
        End Property
        ''' <summary>
        ''' Swaps in new text without reparsing, so every stored position refers to the old text
        ''' until Refresh(False) or another parse.
        ''' </summary>
        Friend Sub setContents(ByVal contents As String)
            Me._contents = contents
        End Sub

        Protected ReadOnly Property OriginalContents() As String
            Get
                Return _originalContents
            End Get
        End Property

        Friend ReadOnly Property Includes() As ArrayList
            Get
                Return _includes
            End Get
        End Property

        Friend ReadOnly Property Regions() As ArrayList
            Get
                Return _regions
            End Get
        End Property

        Friend ReadOnly Property Namespaces() As ArrayList
            Get
                Return _namespaces
            End Get
        End Property

        ''' <summary>
        ''' Returns named classes, optionally only those whose NamespaceName equals ns exactly; the
        ''' unnamed class is left out by the Name test, and an empty list is returned rather than
        ''' Nothing.
        ''' </summary>
        Friend ReadOnly Property Classes(Optional ByVal ns As String = "") As ArrayList
            Get
                Dim ctr As Integer
                Dim oneClass As ClassInfo
                Dim foundClasses As ArrayList = Nothing

                ' ctr only sizes the capacity of the new list: with five stored classes and the
                ' first hit at the second, the capacity is 5 - 2 = 3.
                ctr = 1 ' Skip the first one which holds the default section (no classes)
                For Each oneClass In _classes
                    'Temp fix: Trouble code crashes designer.  shouldn't store class
                    If oneClass.Name <> "" Then
                        If ns = "" OrElse oneClass.NamespaceName = ns Then
                            If foundClasses Is Nothing Then foundClasses = New ArrayList(_classes.Count - ctr)
                            foundClasses.Add(oneClass)
                        End If
                    End If
                    ctr += 1
                Next
                If foundClasses Is Nothing Then foundClasses = New ArrayList(0)
                Return foundClasses
            End Get
        End Property
        ''' <summary>
        ''' Sorts by start offset through BlockBoundary.CompareTo.
        ''' </summary>
        Friend Sub SortClasses()
            _classes.Sort()
        End Sub

        Friend ReadOnly Property IgnoredBlocks() As SortedList
            Get
                Return Me._ignoredBlocks
            End Get
        End Property

        Friend ReadOnly Property BlockTokens() As StackedTokens
            Get
                Return Me._blockTokens
            End Get
        End Property

        Friend ReadOnly Property LogicalErrors() As ArrayList
            Get
                Return Me._logicalErrors
            End Get
        End Property

        ''' <summary>
        ''' Empties the error list and sets the three first-position markers to -1, meaning not yet
        ''' seen.
        ''' </summary>
        Private Sub ResetLogicalErrors()
            _logicalErrors = New ArrayList(1)
            Me._firstNamespace = -1
            Me._firstImports = -1
            Me._firstClass = -1 ' class at 0 would mean actually the first
        End Sub

        ''' <summary>
        ''' Records layout problems after a parse: missing Using statements count only for C#,
        ''' missing namespaces and classes for every language, then order, regions, overlap, stray
        ''' methods and Section 1 classes are checked.
        ''' </summary>
        Private Sub IdentifyLogicalErrors()
            If _firstImports < 0 Then
                Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                    Case CodeLanguage.CSharp
                        Me._logicalErrors.Add("The Parser could not identify any Using statements")
                    Case CodeLanguage.JScript
                    Case CodeLanguage.VB
                End Select
            End If
            If _firstNamespace < 0 Then
                Me._logicalErrors.Add("The Parser could not identify any Namespace statement")
            End If
            If _firstClass < 0 Then
                Me._logicalErrors.Add("The Parser could not identify any Classes")
            End If
            ' Stops here when any message was added, so the order tests run only when a namespace
            ' and a class were found and, for C#, an import.
            If Me._logicalErrors.Count > 0 Then Exit Sub
            ' Imports must start before both the first namespace and the first class; e.g. imports
            ' at 300 with a namespace at 120 adds the message.
            If Me._firstImports > Me._firstNamespace OrElse _
               Me._firstImports > Me._firstClass Then
                Me._logicalErrors.Add("The Imports/Using statements must come before other code")
            End If
            If Me._firstNamespace > Me._firstClass Then
                Me._logicalErrors.Add("The Classes must come after the Namespace")
            End If
            Dim importsRegion As RegionInfo
            ' Region names are matched by prefix, so a region named "Using Statements" counts; VB
            ' and JScript add no message when it is missing.
            importsRegion = Me.FindRegion("Using", , , True)
            If IsNothing(importsRegion) Then
                Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                    Case CodeLanguage.CSharp
                        Me._logicalErrors.Add("The Parser could not identify any Using region")
                    Case CodeLanguage.JScript
                    Case CodeLanguage.VB
                End Select
            End If
            Dim section1 As RegionInfo
            section1 = Me.FindRegion("Section 1", , , True)
            If IsNothing(section1) Then
                Me._logicalErrors.Add( _
                    "The Parser could not identify any Section 1 region")
            End If
            Dim section2 As RegionInfo
            section2 = Me.FindRegion("Section 2", , , True)
            If IsNothing(section2) Then
                Me._logicalErrors.Add( _
                    "The Parser could not identify any Section 2 region")
            End If
            ' Without Section 2 the method stops here, skipping the overlap, stray-method and
            ' missing-class checks.
            If Not IsNothing(section1) Then
                If IsNothing(section2) Then Exit Sub
                If section1.BlocksAreNested(section2) Then
                    Me._logicalErrors.Add("The regions for Section 1, Section 2 should not overlap")
                End If
                Dim cInfo As ClassInfo
                ' The class with an empty name collects methods whose start fell outside every
                ' class, so its method count is the number reported.
                cInfo = Me.FindClass("")
                If Not IsNothing(cInfo) Then
                    Dim count As Integer
                    count = cInfo.Methods.Count
                    If count > 0 Then
                        Me._logicalErrors.Add("The parser found " + CStr(count) + _
                            " Methods that were not in any Class")
                    End If
                End If
                Dim classesMissing As ArrayList
                ' Names from Section 2 base classes, with "Base" trimmed, that have no class of
                ' that name anywhere in the text.
                classesMissing = Me.Section1ClassesMissing()
                If classesMissing.Count > 0 Then
                    Dim s As String
                    For Each s In classesMissing
                        Me._logicalErrors.Add("The class " + s + " is missing from Section 1")
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' The smaller non-negative of two offsets, treating negatives as unset: (-1, 120) gives
        ''' 120, (80, 120) gives 80, (-1, -1) gives -1.
        ''' </summary>
        Private Function GetFirstLocation(ByVal v1 As Long, ByVal v2 As Long) As Long
            If v1 < 0 Then Return v2
            If v2 < 0 Then Return v1
            If v1 < v2 Then Return v1
            Return v2
        End Function

        Private Function GetItemTemplateIDInTable(ByVal tableName As String) As String
            Return NamingPolicy.GetItemTemplateRecordControlId(tableName)

        End Function

        ''' <summary>
        ''' Collects the Name attribute of every attribute group whose Type is "TABLE" in any case,
        ''' in the dictionary's enumeration order.
        ''' </summary>
        Private Function GetListOfTableNamesFromComponentDefinition(ByVal cdf As Designer.Cdf.ComponentDefinition) As ArrayList
            Dim componentAttributeGroup As Designer.Cdf.ComponentAttributeGroup
            Dim tableName, componentAttributeGroupType As String

            Dim componentAttributeGroups As IDictionary = cdf.GetAttributeGroups()
            Dim tableList As ArrayList = New ArrayList

            For Each componentAttributeGroup In componentAttributeGroups.Values
                tableName = componentAttributeGroup.GetAttribute("Name", Nothing)
                componentAttributeGroupType = componentAttributeGroup.GetAttribute("Type", Nothing)

                If componentAttributeGroupType.ToUpper(CultureInfo.InvariantCulture).Equals("TABLE") Then
                    tableList.Add(tableName)

                End If
            Next
            Return tableList
        End Function

        ''' <summary>
        ''' True when the item-template record control id of any listed table matches className
        ''' under StringUtils.InvariantEquals; the loop keeps going after a match.
        ''' </summary>
        Private Function IsItemTemplate(ByVal tableList As ArrayList, ByVal className As String) As Boolean
            Dim loop1 As Integer
            Dim recordControlID, tableName As String
            Dim result As Boolean = False

            For loop1 = 0 To tableList.Count - 1
                tableName = CStr(tableList.Item(loop1))
                recordControlID = GetItemTemplateIDInTable(tableName)
                If StringUtils.InvariantEquals(recordControlID, className, True) Then
                    result = True
                End If

            Next
            Return result
        End Function

        ''' <summary>
        ''' Returns the text between the last backslash and the last dot of an existing file's path,
        ''' e.g. "C:\App\Orders.aspx.vb" gives "Orders.aspx"; "" for Nothing, a missing file, or no
        ''' dot after the last backslash.
        ''' </summary>
        Private Function GetFileNameFromFilePath(ByVal filePath As String) As String
            If Not IsNothing(filePath) Then
                If System.IO.File.Exists(filePath) Then
                    Dim fileNameUCase As String = ""
                    fileNameUCase = StringUtils.InvariantUCase(filePath)

                    Dim backSlash As String = ""
                    Dim dot As String = ""
                    backSlash = StringUtils.InvariantUCase("\")
                    dot = StringUtils.InvariantUCase(".")

                    Dim startIndex, endIndex As Integer

                    ' With no backslash LastIndexOf gives -1 and startIndex 0, so the name is
                    ' taken from the start of the path.
                    startIndex = fileNameUCase.LastIndexOf(backSlash) + 1
                    endIndex = fileNameUCase.LastIndexOf(dot)
                    If startIndex >= 0 And endIndex > startIndex Then
                        Return filePath.Substring(startIndex, endIndex - startIndex)
                    Else
                        Return ""
                    End If
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End Function

        ''' <summary>
        ''' Classifies a class against the page and its component definition: a class named after
        ''' the layout file is the page class, one named after a TABLE or RECORD attribute group is
        ''' a table or record control, and an item-template id is a record control. Any hit sets
        ''' classInAspxPage.
        ''' </summary>
        Friend Function GetClassType(ByVal className As String, _
       ByVal layoutPath As String, _
       ByVal cbf As Designer.Cdf.ComponentDefinition, _
       ByRef classInAspxPage As Boolean) As NodeTypes
            Dim componentAttributeGroup As Designer.Cdf.ComponentAttributeGroup
            Dim tableName, componentAttributeGroupType As String

            If layoutPath <> "" AndAlso className <> "" Then
                Dim pageName As String
                pageName = Path.GetFileNameWithoutExtension(layoutPath)
                ' Hyphens in the layout file name become underscores before the case-insensitive
                ' compare, e.g. "Edit-Order.aspx" matches class "EDIT_ORDER".
                pageName = pageName.Replace("-", "_")

                If pageName.ToUpper(CultureInfo.InvariantCulture).Equals( _
                                      className.ToUpper(CultureInfo.InvariantCulture)) Then
                    classInAspxPage = True
                    Return NodeTypes.PageClass
                End If
            End If

            ' Table names are gathered once up front so IsItemTemplate can test against all tables
            ' while the groups are walked.
            Dim tableList As ArrayList = GetListOfTableNamesFromComponentDefinition(cbf)
            Dim componentAttributeGroups As IDictionary = cbf.GetAttributeGroups()

            For Each componentAttributeGroup In componentAttributeGroups.Values
                tableName = componentAttributeGroup.GetAttribute("Name", Nothing)
                componentAttributeGroupType = componentAttributeGroup.GetAttribute("Type", Nothing)
                If tableName.ToUpper(CultureInfo.InvariantCulture).Equals(className.ToUpper(CultureInfo.InvariantCulture)) Then
                    If componentAttributeGroupType.ToUpper(CultureInfo.InvariantCulture).Equals("TABLE") Then
                        classInAspxPage = True
                        Return NodeTypes.TableControl
                    ElseIf componentAttributeGroupType.ToUpper(CultureInfo.InvariantCulture).Equals("RECORD") Then
                        classInAspxPage = True
                        Return NodeTypes.RecordControl
                    End If
                ElseIf IsItemTemplate(tableList, className) Then
                    classInAspxPage = True
                    Return NodeTypes.RecordControl
                End If

            Next
            ' Nothing converts to the enum's default value when no rule matched, and
            ' classInAspxPage keeps whatever the caller passed.
            Return Nothing
        End Function

        ''' <summary>
        ''' Same classification, but the component definition is loaded from layoutPath inside this
        ''' call.
        ''' </summary>
        Friend Function GetClassType(ByVal className As String, ByVal layoutPath As String, _
       ByRef classInAspxPage As Boolean) As NodeTypes
            Dim componentAttributeGroup As Designer.Cdf.ComponentAttributeGroup
            Dim tableName, componentAttributeGroupType As String

            If layoutPath <> "" AndAlso className <> "" Then
                Dim pageName As String
                pageName = Path.GetFileNameWithoutExtension(layoutPath)
                pageName = pageName.ToUpper(CultureInfo.InvariantCulture)

                ' No hyphen replacement here, so "Edit-Order.aspx" does not match a class named
                ' "Edit_Order".
                If pageName.Equals(className.ToUpper(CultureInfo.InvariantCulture)) Then
                    classInAspxPage = True
                    Return NodeTypes.PageClass
                End If
            End If
            Dim cbf As Designer.Cdf.ComponentDefinition
            ' Loaded on every call; AddClassInfo's first overload reaches this for each class it
            ' adds.
            cbf = PagePropertiesPageUtils.GetComponentDefinition(layoutPath)

            Dim tableList As ArrayList
            tableList = GetListOfTableNamesFromComponentDefinition(cbf)

            Dim componentAttributeGroups As IDictionary
            componentAttributeGroups = cbf.GetAttributeGroups()

            For Each componentAttributeGroup In componentAttributeGroups.Values
                tableName = componentAttributeGroup.GetAttribute("Name", Nothing)
                componentAttributeGroupType = componentAttributeGroup.GetAttribute("Type", Nothing)

                If tableName.ToUpper(CultureInfo.InvariantCulture).Equals(className.ToUpper(CultureInfo.InvariantCulture)) Then
                    If componentAttributeGroupType.ToUpper(CultureInfo.InvariantCulture).Equals("TABLE") Then
                        classInAspxPage = True
                        Return NodeTypes.TableControl
                    ElseIf componentAttributeGroupType.ToUpper(CultureInfo.InvariantCulture).Equals("RECORD") Then
                        classInAspxPage = True
                        Return NodeTypes.RecordControl
                    End If
                ElseIf IsItemTemplate(tableList, className) Then
                    classInAspxPage = True
                    Return NodeTypes.RecordControl
                End If
            Next

            Return Nothing

        End Function

        ''' <summary>
        ''' Delegates to ApplicationFunctions; GoldParseString and the first AddClassInfo overload
        ''' both derive the layout path through it.
        ''' </summary>
        Private Function GetLayoutPathFromFilePath(ByVal filePath As String) As String
            Return ApplicationFunctions.GetLayoutPathFromFilePath(filePath)
        End Function

#End Region

#Region " ReadOnly Protected Methods "

        ''' <summary>
        ''' Adds an include unless its outer start lies in an ignored block; the region, namespace,
        ''' class and method adders use the same guard.
        ''' </summary>
        Protected Sub AddIncludeInfo( _
             ByVal includeName As String, _
            ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary)
            If IsPositionIgnored(outerBlock.StartPosition) Then Exit Sub
            Dim r As New IncludeInfo(includeName, outerBlock, innerBlock)
            Me._includes.Add(r)
        End Sub

        Protected Sub AddRegionInfo( _
             ByVal regionName As String, _
            ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary)
            If IsPositionIgnored(outerBlock.StartPosition) Then Exit Sub
            Dim r As New RegionInfo(regionName, outerBlock, innerBlock)
            Me._regions.Add(r)
        End Sub


        Protected Sub AddNamespaceInfo( _
             ByVal namespaceName As String, _
             ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary)
            If IsPositionIgnored(outerBlock.StartPosition) Then Exit Sub
            Dim n As New NamespaceInfo(namespaceName, outerBlock, innerBlock)
            Me._namespaces.Add(n)
        End Sub


        ''' <summary>
        ''' Classifies the class first: when GetClassType does not tie it to the page, the parent
        ''' name, or the NamingPolicy default when the parent is empty, decides the type through
        ''' ClassInfo.ClassType. This runs even for a class whose start is ignored.
        ''' </summary>
        Protected Sub AddClassInfo( _
             ByVal namespaceName As String, _
             ByVal className As String, _
             ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary, _
             ByVal parentClassName As String)
            Dim classInaspxPage As Boolean = False
            Dim classType As NodeTypes
            ' The layout path is derived from FilePath here, and GetClassType loads its component
            ' definition on each call.
            classType = GetClassType(className, GetLayoutPathFromFilePath(FilePath), classInaspxPage)
            If classInaspxPage = False Then
                If parentClassName.Equals("") Then
                    parentClassName = NamingPolicy.GetBaseControlClassName(className)
                End If

                classType = ClassInfo.ClassType(parentClassName)
            End If
            If IsPositionIgnored(outerBlock.StartPosition) Then Exit Sub
            Dim c As New ClassInfo(namespaceName, className, classType, _
                outerBlock, innerBlock, parentClassName)
            Me._classes.Add(c)
        End Sub

        ''' <summary>
        ''' Overload used by GoldParseString, which loads the layout path and component definition
        ''' once per parse and passes them in.
        ''' </summary>
        Protected Sub AddClassInfo( _
             ByVal namespaceName As String, _
             ByVal className As String, _
             ByVal path As String, _
             ByVal cbf As Designer.Cdf.ComponentDefinition, _
             ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary, _
             ByVal parentClassName As String)

            Dim classInaspxPage As Boolean = False
            Dim classType As NodeTypes = GetClassType(className, path, cbf, classInaspxPage)

            If classInaspxPage = False Then
                If parentClassName.Equals("") Then
                    parentClassName = NamingPolicy.GetBaseControlClassName(className)
                End If
                classType = ClassInfo.ClassType(parentClassName)
            End If

            If IsPositionIgnored(outerBlock.StartPosition) Then Exit Sub
            Dim c As New ClassInfo(namespaceName, className, classType, _
                outerBlock, innerBlock, parentClassName)
            Me._classes.Add(c)
        End Sub


        ''' <summary>
        ''' Attaches a method to the class found by name; returns False when the start is ignored or
        ''' no class matches, while a className of "" finds the unnamed class.
        ''' </summary>
        Protected Function AddMethodInfo( _
             ByVal className As String, _
             ByVal methodName As String, _
            ByVal outerBlock As BlockBoundary, _
             ByVal innerBlock As BlockBoundary) As Boolean
            If IsPositionIgnored(outerBlock.StartPosition) Then
                Return False
            End If
            Dim c As ClassInfo
            c = FindClass(className)
            If IsNothing(c) Then Return False
            Return c.AddMethodInfo(methodName, outerBlock, innerBlock)
        End Function

        ''' <summary>
        ''' The first block registered at a start offset wins; a later block at the same offset is
        ''' dropped even if it is longer.
        ''' </summary>
        Protected Sub AddIgnoreBlock(ByVal boundary As BlockBoundary)
            If Not Me._ignoredBlocks.ContainsKey(boundary.StartPosition) Then
                Dim b As New IgnoreBlock(boundary)
                Me._ignoredBlocks.Add(boundary.StartPosition, b)
            End If
        End Sub

        ''' <summary>
        ''' Marks every match of the pattern, with ^ and $ working per line, as an ignored block
        ''' over its inclusive range: a match at 40 of length 12 gives 40..51.
        ''' </summary>
        Protected Sub FindCommentBoundariesForRegExp(ByVal regExpPattern As String)
            Dim regExMatchesCollection As MatchCollection
            Dim regExpMatch As System.Text.RegularExpressions.Match
            Dim eachBlockBound As BlockBoundary
            'get collection of Match objects
            regExMatchesCollection = Regex.Matches(Me.Contents, _
                regExpPattern, RegexOptions.Multiline)
            'mark each successful match as a block to ignore
            For Each regExpMatch In regExMatchesCollection
                If regExpMatch.Success Then
                    eachBlockBound = New BlockBoundary(regExpMatch.Index, regExpMatch.Index + regExpMatch.Length - 1)
                    Me.AddIgnoreBlock(eachBlockBound)
                End If
            Next
        End Sub

        ''' <summary>
        ''' True when the offset lies in any ignored block, both ends inclusive; e.g. with a block
        ''' 20..35, offsets 20 and 35 are ignored and 36 is not.
        ''' </summary>
        Protected ReadOnly Property IsPositionIgnored( _
             ByVal positionInFile As Integer) As Boolean
            Get
                Dim b As IgnoreBlock
                Dim boundaries As SortedList
                Dim result As Boolean
                boundaries = Me.IgnoredBlocks
                result = False
                For Each b In boundaries.Values
                    If positionInFile >= b.StartPosition Then
                        If positionInFile <= b.EndPosition Then
                            result = True
                            Exit For
                        ElseIf b.StartPosition > positionInFile Then
                            result = False
                            Exit For
                        End If
                    End If
                Next
                Return result
            End Get
        End Property


        ''' <summary>
        ''' Overridable switch read by DefaultRegExOptions; the base returns True.
        ''' </summary>
        Protected Overridable ReadOnly Property CaseSensitive() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Regex options used by the token and event-hookup searches: IgnoreCase only when a
        ''' subclass reports CaseSensitive False.
        ''' </summary>
        Protected ReadOnly Property DefaultRegExOptions() As RegexOptions
            Get
                If CaseSensitive Then
                    Return RegexOptions.None
                Else
                    Return RegexOptions.IgnoreCase
                End If
            End Get
        End Property

        'VB: '
        'C#: // or ///, or /* */
        'JS: //, /* */

        '
        'Handle every other line comment
        '
        Protected Overridable Sub FindSingleLineCommentBoundaries(ByVal contents As String)
            Dim regExExpression As String
            ' Matches leading blanks, the indicator, the rest of the line up to a CR, then an
            ' optional CR and LF, so the line ending is ignored too; e.g. "  ' note\r\n" in VB.
            regExExpression = "[ \t]*" & Me.SingleLineCommentIndicator & "[^\r]*\r?\n?"
            Me.FindCommentBoundariesForRegExp(regExExpression)
        End Sub

        'VB, C#, JS:
        '  "
        Private Sub FindStringBoundaries(ByVal contents As String)
            ' Marks string literals as ignored by pairing each double quote not already in an
            ' ignored block with the next such quote; an unclosed literal runs to the end of the
            ' text. It runs after the comment finders, so quotes inside comments are not paired.
            Dim start, [end] As Integer
            start = -1 'Started where search should take place
            [end] = -1
            Do
                start = Me.Contents.IndexOf("""", start + 1)
                'handles item if "" string is nested in condition of if statement
                Do While (start >= 0) AndAlso IsPositionIgnored(start)
                    start = Me.Contents.IndexOf("""", start + 1)

                Loop

                If start >= 0 Then

                    [end] = Me.Contents.IndexOf("""", start + 1)
                    ' The closing quote also skips ignored positions, so a quote inside an ignored
                    ' block cannot end the literal.
                    Do While ([end] >= 0) AndAlso Me.IsPositionIgnored([end])
                        [end] = Me.Contents.IndexOf("""", [end] + 1)
                    Loop

                    'handles case if end of string quote is not found
                    If [end] < 0 Then [end] = Me.Contents.Length - 1

                    ' The literal is ignored from its opening to its closing quote, both
                    ' inclusive.
                    Me.AddIgnoreBlock(New BlockBoundary(start, [end]))
                    ' The next search starts one past the closing quote; e.g. "ab" at 10..13
                    ' continues at 14.
                    start = [end]
                End If
            Loop While (start >= 0) AndAlso (start + 1 < contents.Length)
        End Sub

        'VB: ' not applicable
        'C#: /* */ 
        'JS: /* */
        Protected Overridable Sub FindMultiLineCommentBoundaries(ByVal contents As String)
            ' Do nothing
        End Sub

        ''' <summary>
        ''' Returns False and leaves _contents as it was when the file is missing; otherwise both
        ''' _contents and _originalContents take the file's text.
        ''' </summary>
        Private Function LoadFileContents() As Boolean
            If Not System.IO.File.Exists(Me.FilePath) Then Return False

            _contents = CommonUtils.ReadTextFile(Me.FilePath)
            _originalContents = Me._contents

            Return True
        End Function

        Friend Function GetNumberOfCarriageReturns(ByVal str As String) As Integer
            Return Me.NumberOfCarriageReturns(str)
        End Function

        ''' <summary>
        ''' Counts LF characters, so "a\r\nb\r\n" gives 2 and a lone CR is not counted.
        ''' </summary>
        Private ReadOnly Property NumberOfCarriageReturns(ByVal str As String) As Integer
            Get
                Dim regExExpression As String
                regExExpression = "\n"
                Dim matches As MatchCollection
                matches = Regex.Matches(str, regExExpression)
                Return matches.Count
            End Get
        End Property

        ''' <summary>
        ''' Case-insensitive test for whether the path contains the data-access or business-layer
        ''' directory from ApplicationFunctions anywhere in it.
        ''' </summary>
        Friend Function ContainsDataAccessOrBusinessPath(ByVal path As String) As Boolean

            Dim dataAccessPathUCase, businessPathUCase As String
            dataAccessPathUCase = StringUtils.InvariantUCase(ApplicationFunctions.GetDataAccessPath())
            businessPathUCase = StringUtils.InvariantUCase(ApplicationFunctions.GetBussinessLayerPath())

            Dim pathUCase As String
            pathUCase = StringUtils.InvariantUCase(path)

            If pathUCase.IndexOf(dataAccessPathUCase) >= 0 OrElse _
                     pathUCase.IndexOf(businessPathUCase) >= 0 Then
                Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' Case-insensitive substring test against the application base page path from
        ''' ProjectUtils.
        ''' </summary>
        Friend Function ContainsApplicationBasePath(ByVal path As String) As Boolean
            Dim pathUCase As String
            Dim applicationBasePathUCase As String
            pathUCase = StringUtils.InvariantUCase(path)
            applicationBasePathUCase = StringUtils.InvariantUCase(ProjectUtils.GetApplicationBasePagePath())
            If pathUCase.IndexOf(applicationBasePathUCase) >= 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' True when ".Controls.vb" or ".Controls.cs" appears anywhere in the path, in any case.
        ''' </summary>
        Friend Function ContainsControlsPath(ByVal path As String) As Boolean
            Dim pathUCase As String
            Dim controlsVbUcase, controlsCsUcase As String
            pathUCase = StringUtils.InvariantUCase(path)
            controlsVbUcase = StringUtils.InvariantUCase(".Controls.vb")
            controlsCsUcase = StringUtils.InvariantUCase(".Controls.cs")
            If pathUCase.IndexOf(controlsVbUcase) >= 0 OrElse pathUCase.IndexOf(controlsCsUcase) >= 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Case-insensitive substring test against the shared directory from ApplicationFunctions.
        ''' </summary>
        Friend Function ContainsSharedPath(ByVal path As String) As Boolean
            Dim pathUCase, sharedUcase As String

            pathUCase = StringUtils.InvariantUCase(path)
            sharedUcase = StringUtils.InvariantUCase(ApplicationFunctions.GetSharedDirectory())

            If pathUCase.IndexOf(sharedUcase) >= 0 Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Every edit except the direct rewrites in CommentOutClass, CommentOutNamespace,
        ''' DeleteNamespace, DeleteClass and RegionInsertAtEnd passes through here to
        ''' TabInterface.InsertCode, which gets this parser and can set the ByRef argument.
        ''' </summary>
        Private Function InsertCode( _
             ByVal path As String, _
            ByVal codeToInsert As String, ByVal insertionPosition As Integer, _
            ByVal cursorPosition As Integer, ByVal scrollPosition As Integer, _
            Optional ByVal codeToReplace As String = "", _
            Optional ByVal jumpToCodeTab As Boolean = True, _
            Optional ByVal saveToDisk As Boolean = False, _
            Optional ByRef lineNumberAfterTelescope As Integer = 0) As Boolean
            Return TabInterface.InsertCode(Me, path, codeToInsert, _
                insertionPosition, cursorPosition, scrollPosition, _
                codeToReplace, jumpToCodeTab, saveToDisk, lineNumberAfterTelescope)

        End Function

        ''' <summary>
        ''' Replaces a whole region, optionally one inside a named class, with newcode; the region's
        ''' outer text up to its end offset is what gets replaced.
        ''' </summary>
        Friend Function ReplaceRegion( _
             ByVal regionname As String, _
             ByVal classname As String, ByVal newcode As String, _
            Optional ByVal jumpToCodeTab As Boolean = True, _
            Optional ByVal saveToDisk As Boolean = False, _
            Optional ByVal displayStatusMsg As Boolean = True, _
            Optional ByVal reparse As Boolean = True) As Boolean

            If _filePath = "" Then
                ' if there's no file path yet, it makes no sense to jump to the Code as no code yet, 
                ' and it makes no sense to save to disk as no file path; change options
                jumpToCodeTab = False
                saveToDisk = False
            End If

            Dim contentsSnapshot As String = Contents
            Dim length As Long = Len(contentsSnapshot)
            Dim success As Boolean = False
            Dim region As RegionInfo
            region = Me.FindRegion(regionname, classname)
            If Not IsNothing(region) Then
                Dim insertionPosition As Integer
                Dim cursorPosition As Integer

                ' Insertion goes at the region's outer start, so the replaced text begins with the
                ' region's opening marker.
                insertionPosition = region.StartPosition
                cursorPosition = insertionPosition + newcode.Length - 3
                '
                ' Insert the  buffer
                '
                Dim t As String  'code being replaced
                ' All set, insert! Need to adjust cursorPositions if we are inserting
                ' before these positions
                Dim abStart, abEnd As Integer
                abStart = region.StartPosition
                abEnd = region.EndPosition
                ' Throws when the region is empty or inverted or ends past the text, e.g. start
                ' 400 with end 400, or end 9000 in an 8000-character text.
                If abStart >= abEnd Or abEnd > length Then
                    Throw New Exception("Region locations do not match code length")
                End If
                ' t spans the start to the end offset, end excluded; e.g. 400..650 gives 250
                ' characters. The cursor lands three characters before the end of newcode.
                t = contentsSnapshot.Substring(abStart, abEnd - abStart)
                success = InsertCode( _
                    FilePath, newcode, insertionPosition, cursorPosition, -1, t, jumpToCodeTab, saveToDisk)
                If displayStatusMsg Then
                    If success Then
                        Dim statusForm As Main.MainForm = Main.MainForm.Instance
                        If Not IsNothing(statusForm) Then
                            statusForm.objMainStatusBar.Text = "The " + regionname + " has been replaced."
                        End If
                    End If
                End If
            End If
            If reparse Then
                If Not success Then
                    If Not jumpToCodeTab Then
                        _contents = contentsSnapshot
                        ParseString()
                    End If
                End If
            End If
            Return success
        End Function

        ''' <summary>
        ''' Inserts newcode at the end of the first region named exactly rname, but in the string
        ''' passed in, using this parser's offsets, so code must line up with _contents; code comes
        ''' back unchanged when no region matches.
        ''' </summary>
        Friend Function RegionInsertAtEnd( _
             ByVal rname As String, _
             ByVal newcode As String, _
             ByVal code As String) As String
            Dim length As Integer = code.Length

            Dim region As RegionInfo
            For Each region In Me.Regions
                If region.Name = rname Then
                    Dim position As Integer
                    position = region.innerBlock.EndPosition
                    ' An offset equal to the length is allowed and appends at the very end.
                    If position > length Then _
                        Throw New Exception("Region locations do not match code length")
                    code = code.Substring(0, position) + _
                             newcode + code.Substring(position)
                    Exit For
                End If
            Next
            Return code
        End Function

        ''' <summary>
        ''' Same insertion applied to _contents directly, without reparsing, so offsets after the
        ''' insertion point are stale until the next parse.
        ''' </summary>
        Friend Sub RegionInsertAtEnd( _
             ByVal rname As String, ByVal newcode As String)
            Dim length As Integer
            length = Me.Contents.Length
            Dim region As RegionInfo
            Dim position As Integer
            For Each region In Me.Regions
                If region.Name = rname Then
                    position = region.innerBlock.EndPosition
                    If position > length Then _
                        Throw New Exception("Region locations do not match code length")
                    Me._contents = Me._contents.Substring(0, position) + _
                                 newcode + Me._contents.Substring(position)
                    Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes _contents to FilePath as UTF8 unless the file already holds the same text; when
        ''' allowOverride is False and the file is read-only, the path goes into
        ''' DeploymentTools.ReadOnlyFiles instead of being written.
        ''' </summary>
        Friend Sub SaveToDisk(Optional ByVal incrementDelegate As Designer.BuildStatusDialog.IncrementCounterDelegate = Nothing, _
                              Optional ByVal allowOverride As Boolean = True)
            Dim targetPath As String
            targetPath = FilePath
            If PageUtils.AreFileAndStringIdentical(targetPath, Me._contents) Then Exit Sub
            ' ReadOnly is tested as a bit of the file attributes; with allowOverride True the
            ' write is attempted regardless.
            If Not allowOverride AndAlso ((File.GetAttributes(targetPath) And FileAttributes.ReadOnly) > 0) Then
                DeploymentTools.ReadOnlyFiles.Add(targetPath)
            Else
                SharedUtils.WriteTextFile(FilePath, Me._contents, False, True, "UTF8")
                ' The delegate, when given, is told that one code file was written.
                If Not IsNothing(incrementDelegate) Then
                    incrementDelegate.Invoke(Designer.BuildStatusDialog.Increment.CodeFile)
                End If
            End If
        End Sub

#End Region

#Region " Private Implementation "

        ''' <summary>
        ''' Rebuilds the lists from _contents without rereading the file; _ignoredBlocks is not
        ''' cleared here.
        ''' </summary>
        Private Sub ParseString()
            _includes = New ArrayList(1)
            _regions = New ArrayList(1)
            _namespaces = New ArrayList(1)
            _classes = New ArrayList(3)
            ResetLogicalErrors()
            ' GoldParseString ends in Return True unless it throws, so when it completes the
            ' regex-based finders below are skipped.
            If GoldParseString() Then Exit Sub
            ' Comments come first, then strings, so each later finder sees the earlier blocks
            ' through IsPositionIgnored before the boundary finders run.
            Me.FindMultiLineCommentBoundaries(Me._contents)
            Me.FindSingleLineCommentBoundaries(Me._contents)
            Me.FindStringBoundaries(Me._contents)
            Me.FindBlockTokens(Me._contents, Me._blockTokens)
            Me.FindNamespaceBoundaries(Me._contents)

            Me.FindClassBoundaries(Me._contents)
            Dim outerBlock, innerBlock As BlockBoundary
            ' add dummy class for namespace top-level code
            outerBlock = New BlockBoundary(-1, -1)
            ' A class with an empty name and a -1..-1 range, added after the real classes and
            ' before methods, so methods outside any class can be attached to it.
            innerBlock = New BlockBoundary(-1, -1)
            Me.AddClassInfo("", "", outerBlock, innerBlock, "")
            Me.FindMethodBoundaries(Me._contents)
        End Sub

#Region "GoldParser - control code"
        ''' <summary>
        ''' Parses _contents with GoldParser and fills the lists in four passes over the same
        ''' result: regions, namespaces and block tokens; Using includes; classes; then methods,
        ''' with the unnamed class added between the last two.
        ''' </summary>
        Private Function GoldParseString() As Boolean
            ' The grammar is picked only while GoldAPI2 has none, so later parses reuse whichever
            ' grammar file was loaded first, whatever the current language setting.
            If GoldParser.GoldAPI2.GrammarFile = "" _
                        Or GoldParser.GoldAPI2.GrammarFile Is Nothing Then
                Dim cgtFile As String = Nothing
                Select Case AppInfoSettings.Current.GetCodeLanguageFromString()
                    Case CodeLanguage.CSharp
                        cgtFile = CompiledGrammarFileCSharp
                        GoldParser.GoldAPI2.CodeLanguage = GoldParser.GoldAPI2.Language.CSharp
                    Case CodeLanguage.VB
                        cgtFile = CompiledGrammarFileVB
                        GoldParser.GoldAPI2.CodeLanguage = GoldParser.GoldAPI2.Language.VB
                End Select
                cgtFile = CommonUtils.GetCodeGrammarPath("", cgtFile)
                GoldParser.GoldAPI2.GrammarFile = cgtFile
                If GoldParser.GoldAPI2.GrammarFile Is Nothing Then
                    Throw New Exception( _
                        "Parser has no grammar file")
                End If
                GoldParser.GoldAPI2.LogFile = Nothing
            End If

            Dim errors As ArrayList
            Dim compDef As Designer.Cdf.ComponentDefinition

            ' ParseContent returns a list of error strings; any entry makes this method throw.
            errors = GoldParser.GoldAPI2.ParseContent(Me._contents, Nothing, True)
            Dim outerBlock, innerBlock As BlockBoundary
            Dim layoutPath As String
            Dim parsedSource As String
            ' The error report names the file path, or the whole text when there is no path.
            parsedSource = Me.FilePath
            If parsedSource = "" Then
                parsedSource = Me.Contents
            End If
            If errors.Count > 0 Then
                Dim sb As StringBuilder
                sb = New StringBuilder("Code parsing failed:")
                Dim s As String
                For Each s In errors
                    sb.Append(vbCrLf + s)
                Next
                sb.Append(vbCrLf + parsedSource)
                Dim e As String
                e = sb.ToString()
                GoldParser.GoldAPI2.LogResult(e)
                ' The message is logged through GoldAPI2 before being thrown, so a caller that
                ' catches it still leaves a record.
                Throw New Exception(e)
            End If

            ' A new token list for this parse; each namespace, class and method adds a begin token
            ' at Begin1..Begin2 and an end token at End1..End2.
            _blockTokens = New StackedTokens
            Dim sBlock As GoldParser.SourceBlock
            ' first identify NameSpace
            For Each sBlock In GoldParser.GoldAPI2.ParseResult
                Select Case sBlock.BnfName
                    'assign start/end and inner start/end
                    Case "Region"
                        ' For every block kind here the inner range is Begin2..End1 and the outer
                        ' range Begin1..End2.
                        innerBlock = New BlockBoundary(CInt(sBlock.Begin2), CInt(sBlock.End1))
                        outerBlock = New BlockBoundary(CInt(sBlock.Begin1), CInt(sBlock.End2))
                        Me.AddRegionInfo(sBlock.ItemName, outerBlock, innerBlock)
                        ' Regions whose names start with "Imports" also count toward the first
                        ' imports position.
                        If sBlock.ItemName.StartsWith("Imports") Then
                            Me._firstImports = Me.GetFirstLocation(Me._firstImports, sBlock.Begin1)
                        End If

                    Case "NameSpace", "Class", "Method"
                        Me._blockTokens.AddToken(True, CInt(sBlock.Begin1), CInt(sBlock.Begin2))
                        Me._blockTokens.AddToken(False, CInt(sBlock.End1), CInt(sBlock.End2))
                        Select Case sBlock.BnfName
                            Case "NameSpace"
                                innerBlock = New BlockBoundary(CInt(sBlock.Begin2), CInt(sBlock.End1))
                                outerBlock = New BlockBoundary(CInt(sBlock.Begin1), CInt(sBlock.End2))
                                Me.AddNamespaceInfo(sBlock.ItemName, outerBlock, innerBlock)
                                Me._firstNamespace = Me.GetFirstLocation(Me._firstNamespace, sBlock.Begin1)
                        End Select
                End Select
            Next
            ' Using blocks become includes and also set the first imports position.
            For Each sBlock In GoldParser.GoldAPI2.ParseResult
                Select Case sBlock.BnfName
                    'assign start/end and inner start/end
                    Case "Using"
                        innerBlock = New BlockBoundary(CInt(sBlock.Begin2), CInt(sBlock.End1))
                        outerBlock = New BlockBoundary(CInt(sBlock.Begin1), CInt(sBlock.End2))
                        Me.AddIncludeInfo(sBlock.ItemName, outerBlock, innerBlock)
                        Me._firstImports = Me.GetFirstLocation(Me._firstImports, sBlock.Begin1)
                End Select
            Next

            ' The layout path and its component definition are loaded once here and passed to each
            ' class.
            layoutPath = Me.GetLayoutPathFromFilePath(Me.FilePath)
            compDef = PagePropertiesPageUtils.GetComponentDefinition(layoutPath)

            For Each sBlock In GoldParser.GoldAPI2.ParseResult
                Select Case sBlock.BnfName
                    'assign start/end and inner start/end
                    Case "Class"
                        innerBlock = New BlockBoundary(CInt(sBlock.Begin2), CInt(sBlock.End1))
                        outerBlock = New BlockBoundary(CInt(sBlock.Begin1), CInt(sBlock.End2))

                        Dim namespaceName As String
                        ' The namespace is found from the class's inner start, which is why
                        ' namespaces had to be added in the first pass.
                        namespaceName = Me.NamespaceFromPosition(CInt(sBlock.Begin2))
                        Me.AddClassInfo( _
                                namespaceName, _
                                sBlock.ItemName, _
                                layoutPath, _
                                compDef, _
                                outerBlock, _
                                innerBlock, _
                                sBlock.ParentName)

                        Me._firstClass = Me.GetFirstLocation(Me._firstClass, sBlock.Begin1)
                End Select
            Next
            ' add dummy class for namespace top-level code
            innerBlock = New BlockBoundary(-1, -1)
            outerBlock = New BlockBoundary(-1, -1)
            ' Added after the named classes, so Classes() drops it by its empty name and
            ' FindClass("") finds it.
            Me.AddClassInfo("", "", outerBlock, innerBlock, "")

            Dim className As String

            For Each sBlock In GoldParser.GoldAPI2.ParseResult
                Select Case sBlock.BnfName
                    Case "Method"
                        ' find the class name 
                        className = Me.ClassnameFromPosition(CInt(sBlock.Begin1))

                        ' A method outside every class gets className "" and lands in the unnamed
                        ' class, where IdentifyLogicalErrors counts it.
                        innerBlock = New BlockBoundary(CInt(sBlock.Begin2), CInt(sBlock.End1))
                        outerBlock = New BlockBoundary(CInt(sBlock.Begin1), CInt(sBlock.End2))
                        Me.AddMethodInfo(className, sBlock.ItemName, outerBlock, innerBlock)
                End Select
            Next
            ' Runs after every list is complete, since its checks read regions, classes and the
            ' first-position markers.
            Me.IdentifyLogicalErrors()
            Return True
        End Function

#End Region

#Region " Refresh "

        ''' <summary>
        ''' Clears every list and the ignored blocks, rereads the file when readFile is set and it
        ''' exists, records its timestamp, and reparses; with readFile False the current _contents
        ''' is parsed.
        ''' </summary>
        Friend Sub Refresh(Optional ByVal readFile As Boolean = True)
            Me._includes = New ArrayList(1)
            Me._regions = New ArrayList(1)
            Me._namespaces = New ArrayList(1)
            Me._classes = New ArrayList(3)
            Me._ignoredBlocks = New SortedList(3)
            ResetLogicalErrors()
            ' The timestamp is taken only on a successful read, so RefreshIfNecessary compares
            ' against the last disk load.
            If readFile AndAlso LoadFileContents() Then
                Me._lastChanged = SharedUtils.UpdateDateIfInFuture(Me.FilePath)
            End If
            Me.ParseString()
        End Sub

        ''' <summary>
        ''' Collects methods lying in any region whose name starts with sectionPrefix into a
        ''' SortedList keyed by name. onlyBase keeps only names ending in "_Base", keyed without it;
        ''' needMethodInfo stores the MethodInfo, otherwise the key itself. The first method met for
        ''' a key wins.
        ''' </summary>
        Friend Function GetSectionMethods(ByVal sectionPrefix As String, _
                ByVal onlyBase As Boolean, Optional ByVal needMethodInfo As Boolean = False) As SortedList
            Dim getMethodsList As New SortedList
            Dim appendSuffix As String


            ' Classes() leaves out the unnamed class, so methods outside every class are never
            ' returned.
            For Each c As ClassInfo In Me.Classes

                For Each mInfo As MethodInfo In c.Methods
                    If IsMethodInSection(sectionPrefix, mInfo) Then
                        If onlyBase Then
                            ' E.g. "LoadData_Base" is kept under "LoadData", while "LoadData"
                            ' alone is skipped.
                            If mInfo.Name.EndsWith(BASE_METHOD_SUFFIX) Then
                                appendSuffix = mInfo.Name.Substring(0, mInfo.Name.Length - BASE_METHOD_SUFFIX.Length) 'trim "_Base"
                                If Not getMethodsList.ContainsKey(appendSuffix) Then
                                    If needMethodInfo Then
                                        getMethodsList.Add(appendSuffix, mInfo)
                                    Else
                                        getMethodsList.Add(appendSuffix, appendSuffix)
                                    End If
                                End If
                            End If
                        Else
                            If Not getMethodsList.ContainsKey(mInfo.Name) Then
                                If needMethodInfo Then
                                    getMethodsList.Add(mInfo.Name, mInfo)
                                Else
                                    getMethodsList.Add(mInfo.Name, mInfo.Name)
                                End If
                            End If
                        End If
                    End If
                Next
            Next
            Return getMethodsList
        End Function

        ''' <summary>
        ''' True when the method's outer range lies within, ends inclusive, any region whose name
        ''' starts with the prefix.
        ''' </summary>
        Friend Function IsMethodInSection(ByVal sectionPrefix As String, ByVal mInfo As MethodInfo) As Boolean
            Dim reg As RegionInfo
            For Each reg In Me.Regions
                If reg.Name.StartsWith(sectionPrefix) Then
                    If mInfo.StartPosition >= reg.StartPosition AndAlso mInfo.EndPosition <= reg.EndPosition Then
                        Return True
                    End If
                End If
            Next
            Return False

        End Function

        ''' <summary>
        ''' Same collection for classes in the section; onlyBase keeps names starting with "Base"
        ''' and keys them without it, so "BaseOrdersTableControl" becomes "OrdersTableControl".
        ''' </summary>
        Friend Function GetSectionClasses(ByVal sectionPrefix As String, _
            ByVal onlyBase As Boolean, Optional ByVal needClassInfo As Boolean = False) As SortedList
            Dim getClassesList As New SortedList
            Dim appendSuffix As String
            For Each c As ClassInfo In Me.Classes
                If Me.IsClassInSection(sectionPrefix, c) Then
                    If onlyBase Then
                        If c.Name.StartsWith(BASE_CLASS_PREFIX) Then
                            appendSuffix = c.Name.Substring(BASE_CLASS_PREFIX.Length) 'trim "Base"
                            If Not getClassesList.ContainsKey(appendSuffix) Then
                                If needClassInfo Then
                                    getClassesList.Add(appendSuffix, c)
                                Else
                                    getClassesList.Add(appendSuffix, appendSuffix)
                                End If
                            End If
                        End If
                    Else
                        If Not getClassesList.ContainsKey(c.Name) Then
                            If needClassInfo Then
                                getClassesList.Add(c.Name, c)
                            Else
                                getClassesList.Add(c.Name, c.Name)
                            End If
                        End If
                    End If
                End If
            Next
            Return getClassesList
        End Function

        Friend Function Section1ClassesMissing() As ArrayList
            Dim result As New ArrayList
            Dim baseClassNames As SortedList
            ' The values here are the trimmed names, since needClassInfo is False.
            baseClassNames = Me.GetSectionClasses("Section 2", True)
            Dim oneClass As ClassInfo
            For Each d As DictionaryEntry In baseClassNames
                Dim baseClassName As String
                baseClassName = d.Value.ToString
                oneClass = Me.FindClass(baseClassName)
                If IsNothing(oneClass) Then
                    result.Add(baseClassName)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' True when the class's outer range lies within any region whose name starts with the
        ''' prefix, ends inclusive.
        ''' </summary>
        Friend Function IsClassInSection(ByVal sectionPrefix As String, ByVal cInfo As ClassInfo) As Boolean
            Dim reg As RegionInfo
            For Each reg In Me.Regions
                If reg.Name.StartsWith(sectionPrefix) Then
                    If cInfo.StartPosition >= reg.StartPosition AndAlso _
                    cInfo.EndPosition <= reg.EndPosition Then
                        Return True
                    End If
                End If
            Next
            Return False

        End Function

#End Region

#End Region

#Region " nested types "

        ' This nested class is used to store boundaries such
        ' as class and method code boundaries.
        Friend Class BlockBoundary
            Implements IComparable

            ''' <summary>
            ''' Both offsets index into _contents; -1,-1 marks the unnamed class and a boundary that
            ''' was not found.
            ''' </summary>
            Friend StartPosition As Integer
            Friend EndPosition As Integer

            Friend Sub New(ByVal startPosition As Integer, ByVal endPosition As Integer)
                MyBase.New()
                Me.StartPosition = startPosition
                Me.EndPosition = endPosition
            End Sub

            ''' <summary>
            ''' Orders by start offset only, which SortClasses and SortMethods rely on; equal starts
            ''' compare as 0.
            ''' </summary>
            Friend Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
                Dim start1, start2 As Integer
                start1 = Me.StartPosition
                start2 = CType(obj, BlockBoundary).StartPosition
                If start1 < start2 Then Return -1
                If start1 > start2 Then Return 1
                Return 0
            End Function

            ''' <summary>
            ''' When this block starts first, True if the other starts before this one ends;
            ''' otherwise True if this one ends before the other. E.g. 10..50 against 40..80 gives
            ''' True, 60..70 against 40..80 True, 90..100 against 40..80 False.
            ''' </summary>
            Friend Function BlocksAreNested(ByVal otherBlock As BlockBoundary) As Boolean
                If Me.StartPosition < otherBlock.StartPosition Then
                    Return otherBlock.StartPosition < Me.EndPosition
                Else
                    Return Me.EndPosition < otherBlock.EndPosition
                End If
            End Function

        End Class

        ' This nested class is used to store information related to 
        ' a Region of code. The information includes the region name,
        ' the start and end position within the file.
        Friend Class RegionInfo
            Inherits NamedBlockBoundary

            ''' <summary>
            ''' Body range inside the region markers, Begin2..End1 in GoldParseString.
            ''' </summary>
            Private _innerBlock As BlockBoundary
            Friend Sub New( _
                    ByVal regionName As String, ByVal outerBlock As BlockBoundary, _
                    ByVal innerBlock As BlockBoundary)
                MyBase.New(regionName, outerBlock)
                Me._innerBlock = innerBlock
            End Sub

            Friend ReadOnly Property innerBlock() As BlockBoundary
                Get
                    Return Me._innerBlock
                End Get
            End Property

        End Class

        ' This nested class is used to store information related to 
        ' a Class. Information includes the class name, the start 
        ' and end position within the file, and a method list.
        Friend Class ClassInfo
            Inherits NamedBlockBoundary

            ''' <summary>
            ''' Namespace found from the inner start when the class was added; "" when no namespace
            ''' contains it.
            ''' </summary>
            Private _namespaceName As String
            Private _parentClassName As String
            ''' <summary>
            ''' Methods in the order they were added; SortMethods reorders them by start offset.
            ''' </summary>
            Private _methods As ArrayList
            Private _type As NodeTypes
            Private _innerBlock As BlockBoundary
#Region "constructors"
            Friend Sub New( _
                    ByVal namespaceName As String, ByVal className As String, _
                ByVal type As NodeTypes, _
                ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary, _
                ByVal parentClassName As String)
                MyBase.New(className, outerBlock)
                Me._namespaceName = namespaceName
                Me._type = type
                Me._parentClassName = parentClassName
                Me._methods = New ArrayList
                Me._innerBlock = innerBlock
            End Sub
#End Region
            Friend ReadOnly Property NamespaceName() As String
                Get
                    Return Me._namespaceName
                End Get
            End Property

            Friend ReadOnly Property ParentClassName() As String
                Get
                    Return Me._parentClassName
                End Get
            End Property

            Friend ReadOnly Property Methods() As ArrayList
                Get
                    Return Me._methods
                End Get
            End Property

            Friend Sub SortMethods()
                _methods.Sort()
            End Sub

            Friend ReadOnly Property Type() As NodeTypes
                Get
                    Return _type
                End Get
            End Property

            ''' <summary>
            ''' Adds and returns True every time; duplicate names are kept, and FindMethod then
            ''' returns the first.
            ''' </summary>
            Friend Function AddMethodInfo( _
                 ByVal methodName As String, _
                ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary) As Boolean
                Dim m As New MethodInfo(methodName, Me.Name, outerBlock, innerBlock)
                Me._methods.Add(m)
                Return True
            End Function

            ''' <summary>
            ''' Returns the first method whose Name equals methodName under the = operator, or
            ''' Nothing.
            ''' </summary>
            Friend Function FindMethod(ByVal methodName As String) As MethodInfo
                Dim oneMethod As MethodInfo
                For Each oneMethod In Me._methods
                    If oneMethod.Name = methodName Then Return oneMethod
                Next
                Return Nothing
            End Function

            Friend ReadOnly Property innerBlock() As BlockBoundary
                Get
                    Return Me._innerBlock
                End Get
            End Property

            ''' <summary>
            ''' Classifies a parent class name: after invariant uppercasing it must start with
            ''' "BASE", then the first matching suffix test wins. Longer suffixes are tested first,
            ''' so "BaseOrdersTableRecordControl" is a TableControl rather than a RecordControl or
            ''' Control.
            ''' </summary>
            Friend Shared ReadOnly Property ClassType(ByVal parentClassName As String) As NodeTypes
                Get
                    parentClassName = StringUtils.InvariantUCase(parentClassName)
                    If parentClassName.StartsWith(StringUtils.InvariantUCase(BASE_CLASS_PREFIX)) Then
                        If parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.TableRecordBaseControl)) Then
                            Return NodeTypes.TableControl
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.TableBaseControl)) Then
                            Return NodeTypes.TableControl
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.RecordBaseControl)) Then
                            Return NodeTypes.RecordControl
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.RecordBase)) Then
                            Return NodeTypes.Record
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.BaseControl)) Then
                            Return NodeTypes.Control
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.SqlTable)) Then
                            Return NodeTypes.SqlTable
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.SqlView)) Then
                            Return NodeTypes.SqlView
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.SqlQuery)) Then
                            Return NodeTypes.SqlQuery
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.PageBase)) Then
                            Return NodeTypes.PageClass
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.View)) Then
                            Return NodeTypes.View
                        ElseIf parentClassName.IndexOf(StringUtils.InvariantUCase(AnchorClassNameSuffixes.Table)) >= 0 Then
                            Return NodeTypes.Table
                        ElseIf parentClassName.EndsWith(StringUtils.InvariantUCase(AnchorClassNameSuffixes.Query)) Then
                            Return NodeTypes.Query
                        Else
                            Return NodeTypes.Invalid
                        End If
                    Else
                        Return NodeTypes.Invalid
                    End If
                End Get
            End Property

            ''' <summary>
            ''' True when ClassType gives Record, Table, BaseTable or PageClass; e.g.
            ''' "BaseCustomersRecord" is Record and so counts.
            ''' </summary>
            Friend Shared ReadOnly Property IsAPageClass(ByVal parentClassName As String) As Boolean
                Get
                    Dim nodeType As NodeTypes = ClassInfo.ClassType(parentClassName)
                    If nodeType = NodeTypes.Record OrElse _
                            nodeType = NodeTypes.Table OrElse _
                                nodeType = NodeTypes.BaseTable OrElse _
                                     nodeType = NodeTypes.PageClass Then
                        Return True
                    End If
                    Return False
                End Get
            End Property
        End Class

        ' This nested class is used to store information related to 
        ' a Method. Information includes the method name, the start 
        ' and end position within the file, the class the method belongs
        ' to.
        Friend Class MethodInfo
            Inherits NamedBlockBoundary

            ''' <summary>
            ''' Name of the owning class, taken from ClassInfo.Name when the method is added.
            ''' </summary>
            Private _className As String
            Private _innerBlock As BlockBoundary
            Friend Sub New( _
                 ByVal methodName As String, _
                 ByVal className As String, _
                ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary)
                MyBase.New(methodName, outerBlock)
                Me._innerBlock = innerBlock
                Me._className = className
            End Sub

            Friend ReadOnly Property className() As String
                Get
                    Return Me._className
                End Get
            End Property

            Friend ReadOnly Property innerBlock() As BlockBoundary
                Get
                    Return Me._innerBlock
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Common base that copies the start and end offsets from the given boundary and adds a
        ''' read-only name.
        ''' </summary>
        Friend MustInherit Class NamedBlockBoundary
            Inherits BlockBoundary

            Private _name As String

            Protected Sub New(ByVal name As String, ByVal boundary As BlockBoundary)
                MyBase.New(boundary.StartPosition, boundary.EndPosition)
                Me._name = name
            End Sub

            Friend ReadOnly Property Name() As String
                Get
                    Return Me._name
                End Get
            End Property

        End Class

        ' This nested class is used to store information related to 
        ' an Imports/Using statement. The information includes the name,
        ' the start and end position within the file.
        Friend Class IncludeInfo
            Inherits NamedBlockBoundary

            ''' <summary>
            ''' Inner range of the Using/Imports block, Begin2..End1.
            ''' </summary>
            Private _innerBlock As BlockBoundary
            Friend Sub New( _
                    ByVal regionName As String, ByVal outerBlock As BlockBoundary, _
                    ByVal innerBlock As BlockBoundary)
                MyBase.New(regionName, outerBlock)
                Me._innerBlock = innerBlock
            End Sub

            Friend ReadOnly Property innerBlock() As BlockBoundary
                Get
                    Return Me._innerBlock
                End Get
            End Property

        End Class

        ''' <summary>
        ''' Keeps begin and end tokens keyed by start offset so they iterate in file order, and
        ''' finds a block's range by nesting depth.
        ''' </summary>
        Friend Class StackedTokens

            Private _tokens As New SortedList

            Friend Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Builds the token list from two regex patterns over the parser's text, start tokens
            ''' first.
            ''' </summary>
            Friend Sub New(ByVal startToken As String, ByVal endToken As String, _
                    ByVal parser As CodeParser)
                MyBase.New()
                ParseTokens(True, startToken, parser)
                ParseTokens(False, endToken, parser)
            End Sub

            Friend Sub ParseAdditionalTokens(ByVal startToken As String, ByVal endToken As String, _
                    ByVal parser As CodeParser)
                ParseTokens(True, startToken, parser)
                ParseTokens(False, endToken, parser)
            End Sub

            ''' <summary>
            ''' Keeps the first token at a given start offset; a second token at the same offset is
            ''' dropped.
            ''' </summary>
            Friend Sub AddToken(ByVal isStartToken As Boolean, _
                    ByVal tokenStart As Integer, ByVal tokenEnd As Integer)
                Dim t As New TokenInfo(isStartToken, tokenStart, tokenEnd)
                If Not Me._tokens.Contains(tokenStart) Then _
                    Me._tokens.Add(tokenStart, t)
            End Sub

            ''' <summary>
            ''' Depth at an offset: begin tokens before it minus end tokens, never below zero; a
            ''' token starting exactly at the offset is not counted. E.g. begins at 10 and 30 with
            ''' an end at 50 give depth 2 at 40 and 1 at 60.
            ''' </summary>
            Private ReadOnly Property NestingLevel(ByVal positionInFile As Integer) As Integer
                Get
                    Dim oneToken As TokenInfo
                    Dim level As Integer
                    level = 0
                    With Me._tokens
                        For Each oneToken In .Values
                            If oneToken.TokenStart >= positionInFile Then
                                Return level
                            End If
                            If oneToken.MarksBeginningOfBlock Then
                                level += 1
                            Else
                                If level > 0 Then level -= 1
                            End If
                        Next
                    End With
                    Return level
                End Get
            End Property


            ''' <summary>
            ''' Finds the first block opening at or after the offset at the same depth, and its
            ''' matching close. With getInnerBlock the range runs from the end of the begin token to
            ''' the start of the end token, otherwise from the begin token's start to the end
            ''' token's end; e.g. begin 10..15 and end 90..97 give 15..90 or 10..97.
            ''' </summary>
            Friend ReadOnly Property BoundaryFromPosition( _
                 ByVal positionInFile As Integer, _
                 Optional ByVal getInnerBlock As Boolean = True) As BlockBoundary
                Get
                    Dim oneToken As TokenInfo
                    Dim curNestingLevel, targetNestingLevel As Integer
                    Dim innerBlockStart, innerBlockEnd As Integer
                    innerBlockStart = -1
                    innerBlockEnd = -1
                    ' The target depth is the depth at the offset itself, so blocks nested deeper
                    ' than that are passed over.
                    targetNestingLevel = Me.NestingLevel(positionInFile)
                    curNestingLevel = 0
                    With Me._tokens
                        For Each oneToken In .Values
                            If oneToken.MarksBeginningOfBlock Then
                                ' Only the first begin token at the target depth and at or after
                                ' the offset opens the block, while curNestingLevel counts every
                                ' begin token.
                                If innerBlockStart = -1 AndAlso _
                                        curNestingLevel = targetNestingLevel AndAlso _
                                        oneToken.TokenStart >= positionInFile Then
                                    If getInnerBlock Then
                                        ' If any other item is added, or subtracted, 
                                        ' it may throw off the Region-based items 
                                        ' (IncludeInfo, RegionInfo, NamespaceInfo, ClassInfo, or MethodInfo)
                                        innerBlockStart = oneToken.TokenEnd
                                    Else
                                        ' methodinfo, namespaceInfo, regioninfo
                                        innerBlockStart = oneToken.TokenStart
                                    End If
                                End If
                                curNestingLevel += 1
                            Else
                                If curNestingLevel > 0 Then curNestingLevel -= 1
                                ' The close is the end token that brings the depth back to the
                                ' target level after an opening was found.
                                If innerBlockStart <> -1 AndAlso innerBlockEnd = -1 AndAlso _
                                        curNestingLevel = targetNestingLevel Then
                                    If getInnerBlock Then
                                        innerBlockEnd = oneToken.TokenStart
                                        Exit For
                                    Else
                                        ' methodinfo, namespaceInfo, regioninfo
                                        innerBlockEnd = oneToken.TokenEnd
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End With
                    ' Without a matching close both ends come back as -1.
                    If innerBlockEnd = -1 Then innerBlockStart = -1
                    Return New BlockBoundary(innerBlockStart, innerBlockEnd)
                End Get
            End Property

            ''' <summary>
            ''' Scans the parser's text for tokenString from indexFrom on, rebasing each match
            ''' index, and skips matches inside ignored blocks.
            ''' </summary>
            Private Sub ParseTokens( _
                                     ByVal isStartToken As Boolean, ByVal tokenString As String, _
                                     ByVal parser As CodeParser)
                Dim tokenMatch As Match
                Dim indexFrom, endLocation As Integer
                indexFrom = 0
                Do While True
                    ' Searching a substring means the match index is relative; adding indexFrom
                    ' makes it absolute, e.g. a match at 5 from indexFrom 100 sits at 105.
                    tokenMatch = Regex.Match(parser.Contents.Substring(indexFrom), tokenString, _
                        parser.DefaultRegExOptions)
                    If Not tokenMatch.Success OrElse tokenMatch.Index < 0 Then Exit Do
                    If Not parser.IsPositionIgnored(indexFrom + tokenMatch.Index) Then
                        Dim ti As TokenInfo
                        Dim beginLocation As Integer
                        beginLocation = indexFrom + tokenMatch.Index
                        endLocation = beginLocation + tokenMatch.Length
                        ti = New TokenInfo(isStartToken, beginLocation, endLocation)
                        Dim pos As Integer
                        pos = indexFrom + tokenMatch.Index
                        If Me._tokens.Contains(pos) = False Then _
                            Me._tokens.Add(pos, ti)
                    End If
                    ' A zero-length match at the current offset ends the scan, since advancing by
                    ' zero would repeat the same match.
                    If tokenMatch.Index <= 0 AndAlso tokenMatch.Length <= 0 Then Exit Do
                    indexFrom += tokenMatch.Index + tokenMatch.Length
                Loop
            End Sub


        End Class

        ''' <summary>
        ''' One begin or end marker: whether it opens a block, plus its start and exclusive end
        ''' offsets.
        ''' </summary>
        Friend Class TokenInfo
            Private _marksBeginningOfBlock As Boolean
            Private _tokenStart As Integer
            Private _tokenEnd As Integer

            Friend ReadOnly Property MarksBeginningOfBlock() As Boolean
                Get
                    Return Me._marksBeginningOfBlock
                End Get
            End Property

            Friend ReadOnly Property TokenStart() As Integer
                Get
                    Return Me._tokenStart
                End Get
            End Property

            Friend ReadOnly Property TokenEnd() As Integer
                Get
                    Return Me._tokenEnd
                End Get
            End Property

            Friend Sub New(ByVal marksBeginningOfBlock As Boolean, _
                    ByVal tokenStartPosition As Integer, ByVal tokenEndPosition As Integer)
                MyBase.New()
                Me._marksBeginningOfBlock = marksBeginningOfBlock
                Me._tokenStart = tokenStartPosition
                Me._tokenEnd = tokenEndPosition
            End Sub
        End Class

        ' This is a utility class to hold some strings
        Friend Class AnchorClassNameSuffixes
            ''' <summary>
            ''' Suffix strings ClassInfo.ClassType tests against parent names; several share a
            ''' value, e.g. RecordBase, BaseRecord and Record are all "Record".
            ''' </summary>
            Friend Const TableRecordBaseControl As String = "TableRecordControl"
            Friend Const TableBaseControl As String = "TableControl"
            Friend Const RecordBaseControl As String = "RecordControl"
            Friend Const RecordBase As String = "Record"
            Friend Const BaseRecord As String = "Record"
            Friend Const BaseControl As String = "Control"
            Friend Const PageBase As String = "Page"
            Friend Const Record As String = "Record"
            Friend Const Table As String = "Table"
            Friend Const SqlTable As String = "SqlTable"
            Friend Const View As String = "View"
            Friend Const SqlView As String = "SqlView"
            Friend Const Query As String = "Query"
            Friend Const SqlQuery As String = "SqlQuery"
            Friend Const TableBase As String = "Table"
            Friend Const Unsupported As String = "Unsupported"
        End Class

        ''' <summary>
        ''' Ignored range copied from a boundary, kept as its own type apart from the named blocks.
        ''' </summary>
        Friend Class IgnoreBlock
            Inherits BlockBoundary

            Friend Sub New(ByVal boundary As BlockBoundary)
                MyBase.New(boundary.StartPosition, boundary.EndPosition)
            End Sub

        End Class

        ' This nested class is used to store information related to 
        ' a Namespace. Information includes the namespace name, the start 
        ' and end position within the file.
        Friend Class NamespaceInfo
            Inherits NamedBlockBoundary

            ''' <summary>
            ''' Inner range of the namespace, Begin2..End1 in GoldParseString.
            ''' </summary>
            Private _innerBlock As BlockBoundary
            Friend Sub New( _
                 ByVal namespaceName As String, _
                ByVal outerBlock As BlockBoundary, ByVal innerBlock As BlockBoundary)
                MyBase.New(namespaceName, outerBlock)
                Me._innerBlock = innerBlock
            End Sub

            Friend ReadOnly Property innerBlock() As BlockBoundary
                Get
                    Return Me._innerBlock
                End Get
            End Property

        End Class

#End Region

    End Class

End Namespace
