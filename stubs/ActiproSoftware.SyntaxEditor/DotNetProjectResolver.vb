' Stands in for ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom: the project resolver that gathers the
' types of a project's source files and referenced assemblies for IntelliSense, the semantic parser
' service, and the type drop-down list. Types are found by their declarations; members are not read.
Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions

Namespace ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom

    Public Class DotNetProjectResolver
        Implements IDisposable

        Private ReadOnly _references As New ArrayList()

        Public Sub New()
            SourceProjectContent = New SourceProjectContent()
        End Sub

        ''' <summary>Folder where the type list of each referenced assembly is cached.</summary>
        Public Property CachePath As String
        Public ReadOnly Property SourceProjectContent As SourceProjectContent

        ''' <summary>Full names of the referenced assemblies, in the order they were added.</summary>
        Public ReadOnly Property ExternalReferences As ICollection
            Get
                Return _references.ToArray()
            End Get
        End Property

        Public Sub AddExternalReferenceForMSCorLib()
            AddExternalReference(GetType(Object).Assembly)
        End Sub

        Public Sub AddExternalReference(ByVal path As String)
            AddExternalReference(Assembly.LoadFrom(path))
        End Sub

        Public Sub AddExternalReference(ByVal assembly As Assembly)
            If _references.Contains(assembly.FullName) Then Return
            _references.Add(assembly.FullName)
            If CachePath <> "" Then
                Dim names As New ArrayList()
                For Each type As Type In assembly.GetExportedTypes()
                    names.Add(type.FullName)
                Next
                File.WriteAllLines(CacheFile(assembly.FullName), CType(names.ToArray(GetType(String)), String()))
            End If
        End Sub

        Public Sub RemoveExternalReference(ByVal fullName As String)
            _references.Remove(fullName)
        End Sub

        ''' <summary>Deletes the cached type lists of assemblies that are no longer referenced.</summary>
        Public Sub PruneCache()
            Dim kept As New ArrayList()
            For Each fullName As String In _references
                kept.Add(CacheFile(fullName))
            Next
            For Each cached As String In Directory.GetFiles(CachePath, "*.types")
                If Not kept.Contains(cached) Then File.Delete(cached)
            Next
        End Sub

        Private Function CacheFile(ByVal fullName As String) As String
            Return Path.Combine(CachePath, New AssemblyName(fullName).Name & ".types")
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            _references.Clear()
            SourceProjectContent.Clear()
        End Sub
    End Class

    ''' <summary>The types declared in each loaded source file.</summary>
    Public Class SourceProjectContent
        Private ReadOnly _files As New Hashtable(StringComparer.OrdinalIgnoreCase)

        Public Sub LoadForFile(ByVal language As SyntaxLanguage, ByVal filename As String)
            Dim types As String() = ScanTypes(language, File.ReadAllText(filename))
            SyncLock _files
                _files(filename) = types
            End SyncLock
        End Sub

        Public Sub Clear()
            SyncLock _files
                _files.Clear()
            End SyncLock
        End Sub

        Public Sub Clear(ByVal filename As String)
            SyncLock _files
                _files.Remove(filename)
            End SyncLock
        End Sub

        ''' <summary>The type names declared in a loaded file, or Nothing when it is not loaded.</summary>
        Public Function GetTypeNames(ByVal filename As String) As String()
            SyncLock _files
                Return CType(_files(filename), String())
            End SyncLock
        End Function

        Friend Shared Function ScanTypes(ByVal language As SyntaxLanguage, ByVal source As String) As String()
            Dim pattern As String
            If TypeOf language Is Addons.CSharp.CSharpSyntaxLanguage Then
                pattern = "\b(?:class|struct|interface|enum)\s+(\w+)"
            Else
                pattern = "^[ \t]*(?:(?:Public|Private|Protected|Friend|Partial|MustInherit|NotInheritable|Shadows)\s+)*(?:Class|Module|Structure|Interface|Enum)\s+(\w+)"
            End If
            Dim options As RegexOptions = RegexOptions.Multiline
            If Not TypeOf language Is Addons.CSharp.CSharpSyntaxLanguage Then options = options Or RegexOptions.IgnoreCase
            Dim names As New ArrayList()
            For Each m As Match In Regex.Matches(source, pattern, options)
                names.Add(m.Groups(1).Value)
            Next
            Return CType(names.ToArray(GetType(String)), String())
        End Function
    End Class

    ''' <summary>The background parser of open documents; the stand-in parses on demand, so there is nothing to start or stop.</summary>
    Public Class SemanticParserService
        Public Shared Sub Start()
        End Sub

        Public Shared Sub [Stop]()
        End Sub
    End Class

    ''' <summary>Lists the types declared in the text of the editor it is attached to.</summary>
    Public Class TypeMemberDropDownList
        Inherits ComboBox

        Private _syntaxEditor As SyntaxEditor

        Public Sub New()
            DropDownStyle = ComboBoxStyle.DropDownList
        End Sub

        Public Property SyntaxEditor As SyntaxEditor
            Get
                Return _syntaxEditor
            End Get
            Set(ByVal value As SyntaxEditor)
                If _syntaxEditor IsNot Nothing Then RemoveHandler _syntaxEditor.DocumentTextChanged, AddressOf FillTypes
                _syntaxEditor = value
                AddHandler _syntaxEditor.DocumentTextChanged, AddressOf FillTypes
                FillTypes(Nothing, Nothing)
            End Set
        End Property

        Private Sub FillTypes(ByVal sender As Object, ByVal e As DocumentModificationEventArgs)
            Items.Clear()
            Items.AddRange(SourceProjectContent.ScanTypes(_syntaxEditor.Document.Language, _syntaxEditor.Document.Text))
        End Sub
    End Class
End Namespace
