' Loads XML language definitions into a SyntaxEditor and remembers a caret position for each file
' the user leaves. LoadSyntaxFile accepts only C# or VB. It passes the matching Language value to
' LoadLanguageDefinition and can point a DirectoryInfo at that language's customization subfolder.
' VisitingTracker is a singleton created on first use. Its Hashtable maps each filename to a caret
' offset: ExitVisitedFile writes entries, and CaretForFile and Visited read them back.
Option Strict Off
Option Explicit On
Imports System
Imports System.Collections
Imports System.Diagnostics
Imports System.IO
Imports System.Management

Public Class SyntaxEditorUtils
    Public Enum Language
        None
        Assembly
        BatchFile
        CSharp
        CSS
        HTML
        INIFile
        Java
        JScript
        SQL
        VBScript
        VBDotNet
        XML
        CustomDynamic
        ASPNET
    End Enum

    Public Shared Sub LoadLanguageDefinition(ByVal language As Language, ByVal languagePath As String, ByRef editor As SyntaxEditor)
        Dim customizationFile As String

        ' This tests the language being loaded, not the one the document already holds.
        editor.Document.AutoCaseCorrectEnabled = (language = SyntaxEditorUtils.Language.VBDotNet)

        Try
            ' The path is languagePath\ActiproSoftware.<enum name>.xml, so Language.CSharp loads
            ' "ActiproSoftware.CSharp.xml".
            customizationFile = languagePath & "\" & "ActiproSoftware." & language.ToString & ".xml"

            editor.Document.LoadLanguageFromXml(customizationFile, 0)

            ' Force outlining
            editor.Document.Outlining.Mode = OutliningMode.Automatic
            ' Parsing flags are set only after a successful load, and Language.None turns both
            ' off.
            editor.Document.SemanticParsingEnabled = (language <> SyntaxEditorUtils.Language.None)
            editor.Document.LexicalParsingEnabled = (language <> SyntaxEditorUtils.Language.None)

        Catch ex As Exception
            Trace.WriteLine("AN EXCEPTION OCCURRED WHILE LOADING A LANGUAGE DEFINITION:")
            Trace.WriteLine(ex.Message)
            ' A stack trace is written only for errors other than an invalid definition.
            If Not (TypeOf ex Is InvalidLanguageDefinitionException) Then
                Trace.WriteLine(ex.StackTrace)
            End If
            ' After any failure the document falls back to having no language, so the editor stays
            ' usable.
            editor.Document.ResetLanguage()
        End Try
    End Sub

    Public Shared Sub LoadSyntaxFile(ByVal editor As SyntaxEditor, ByVal lang As Management.CodeLanguage, ByVal languagePath As String, ByVal customizationDirectory As String, ByRef rootInfo As DirectoryInfo)
        Dim directory As String = ""

        Select Case lang
            Case Is = CodeLanguage.CSharp
                LoadLanguageDefinition(Language.CSharp, languagePath, editor)
                directory = "\cs"
            Case Is = CodeLanguage.VB
                LoadLanguageDefinition(Language.VBDotNet, languagePath, editor)
                directory = "\vb"
            Case Else
                ' Any other language throws before a definition is loaded or rootInfo is touched.
                Throw New Exception("Invalid code language setting: " & CInt(lang) & ".  Code language is not VB or CSharp")
        End Select

        ' rootInfo is replaced only when the caller passed one in. The leading backslash is
        ' trimmed because Path.Combine returns a rooted second argument on its own, so "custom"
        ' and "\cs" give "custom\cs".
        If Not IsNothing(rootInfo) Then
            rootInfo = New System.IO.DirectoryInfo(System.IO.Path.Combine(customizationDirectory, directory.TrimStart("\"c)))
        End If
    End Sub

End Class

Public Class VisitingTracker
    Private _visitedFile As Hashtable

    Private Sub New()
        _visitedFile = New Hashtable
    End Sub

    ''' <summary>
    ''' Shared by every caller of GetInstance and created on its first call.
    ''' </summary>
    Private Shared _instance As VisitingTracker

    Public Shared Function GetInstance() As VisitingTracker
        If IsNothing(_instance) Then
            _instance = New VisitingTracker
        End If
        Return _instance
    End Function

    ''' <summary>
    ''' The old entry is removed first because Hashtable.Add throws on a duplicate key. Documents
    ''' without a filename are not tracked.
    ''' </summary>
    Public Sub ExitVisitedFile(ByVal editor As SyntaxEditor)
        If Not IsNothing(editor.Document.Filename) Then
            RemoveVisitedFile(editor.Document.Filename)
            _visitedFile.Add(editor.Document.Filename, editor.Caret.Offset)
        End If
    End Sub

    ''' <summary>
    ''' The scan uses case-sensitive String.Equals. Removing during enumeration works here only
    ''' because the method exits right after the removal.
    ''' </summary>
    Public Sub RemoveVisitedFile(ByVal filename As String)
        Dim key As String
        Dim enumerator As IDictionaryEnumerator = _visitedFile.GetEnumerator
        While enumerator.MoveNext
            key = CType(enumerator.Key, String)
            If key.Equals(filename) Then
                _visitedFile.Remove(key)
                Exit Sub
            End If
        End While
    End Sub

    Public Function CaretForFile(ByVal filename As String) As Integer
        Dim key As String
        Dim enumerator As IDictionaryEnumerator = _visitedFile.GetEnumerator
        While enumerator.MoveNext
            key = CType(enumerator.Key, String)
            If key.Equals(filename) Then
                Return CType(enumerator.Value, Integer)
            End If
        End While
        ' An unvisited file gets offset 0, the start of the document.
        Return 0
    End Function

    Public Function Visited(ByVal filename As String) As Boolean
        Dim key As String
        Dim enumerator As IDictionaryEnumerator = _visitedFile.GetEnumerator
        While enumerator.MoveNext
            key = CType(enumerator.Key, String)
            If key.Equals(filename) Then
                Return True
            End If
        End While
        Return False
    End Function

End Class
