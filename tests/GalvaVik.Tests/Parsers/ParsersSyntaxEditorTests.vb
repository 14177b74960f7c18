' These tests exercise three parts of the syntax-editor support on a SyntaxEditor control. The
' first is loading language definitions from the repository's LanguageSyntax folder. The second is
' the shared VisitingTracker, which remembers a caret offset per file name. The third is
' AdvanceDotNetProjectResolver, which reads a web application folder into a SourceProjectContent
' and follows later file changes. The resolver test builds a throwaway application and polls with
' WaitFor until background loading shows the expected type names. It then rewrites and deletes
' files and polls again for the updated results.
Imports System.Threading
Imports System.Windows.Forms
Imports ActiproSoftware.SyntaxEditor

' The syntax-editor add-on (005) on the editor stand-in. Needs DISPLAY and MONO_IOMAP=all (.ci/run).
<Collection("WinForms")>
Public Class ParsersSyntaxEditorTests

    ''' <summary>
    ''' Built from RepoRoot, so definitions come from the source tree rather than from the test
    ''' output folder.
    ''' </summary>
    Private Shared Function LanguageFolder() As String
        Return Path.Combine(RepoRoot(), "009_GalvaVik", "LanguageSyntax")
    End Function

    <Fact>
    Public Sub LanguageDefinitionLoadedIntoEditor()
        Dim editor As New SyntaxEditor()
        ' A successful load must set three things: language key SQL, semantic parsing on, and
        ' automatic outlining.
        SyntaxEditorUtils.LoadLanguageDefinition(SyntaxEditorUtils.Language.SQL, LanguageFolder(), editor)
        Assert.Equal("SQL", editor.Document.Language.Key)
        Assert.True(editor.Document.SemanticParsingEnabled)
        Assert.Equal(OutliningMode.Automatic, editor.Document.Outlining.Mode)

        ' root is expected to come back pointing at the language's vb folder under the given base
        ' path, so its value after the call is what the assertion checks.
        Dim root As DirectoryInfo = New DirectoryInfo(".")
        SyntaxEditorUtils.LoadSyntaxFile(editor, System.Management.CodeLanguage.VB, LanguageFolder(), "/custom", root)
        Assert.Equal("VBDotNet", editor.Document.Language.Key)
        Assert.Equal(Path.Combine("/custom", "vb"), root.ToString())
    End Sub

    <Fact>
    Public Sub MissingLanguageDefinitionLeavesPlainText()
        Dim editor As New SyntaxEditor()
        ' No Java definition is expected in the folder, so the editor must fall back to PlainText
        ' without throwing. By contrast, LoadSyntaxFile for JScript with an empty base path and no
        ' root must throw.
        SyntaxEditorUtils.LoadLanguageDefinition(SyntaxEditorUtils.Language.Java, LanguageFolder(), editor)
        Assert.Equal("PlainText", editor.Document.Language.Key)
        Assert.Throws(Of Exception)(Sub() SyntaxEditorUtils.LoadSyntaxFile(editor, System.Management.CodeLanguage.JScript, LanguageFolder(), "", Nothing))
    End Sub

    <Fact>
    Public Sub CaretRestoredForFileVisitedAgain()
        Dim editor As New SyntaxEditor()
        editor.Document.Text = "Public Class Orders" & vbCrLf & "End Class"
        editor.Document.Filename = "Orders.vb"
        ' The file is exited twice, at offsets 7 and then 12. The later offset must win, and a
        ' name never exited must report 0.
        editor.Caret.Offset = 7
        VisitingTracker.GetInstance().ExitVisitedFile(editor)
        editor.Caret.Offset = 12
        VisitingTracker.GetInstance().ExitVisitedFile(editor)
        Assert.True(VisitingTracker.GetInstance().Visited("Orders.vb"))
        Assert.Equal(12, VisitingTracker.GetInstance().CaretForFile("Orders.vb"))
        Assert.Equal(0, VisitingTracker.GetInstance().CaretForFile("Customers.vb"))
        ' VisitingTracker is a single shared instance, so the entry is removed to keep it from
        ' leaking into other tests.
        VisitingTracker.GetInstance().RemoveVisitedFile("Orders.vb")
        Assert.False(VisitingTracker.GetInstance().Visited("Orders.vb"))
    End Sub

    ''' <summary>
    ''' Polls up to 100 times, sleeping 100 ms between tries, so it gives up after about ten
    ''' seconds. It returns True at the first passing check.
    ''' </summary>
    Private Shared Function WaitFor(check As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 100
            If check() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

    <Fact>
    Public Sub ResolverLoadsApplicationAndFollowsChanges()
        ' A GUID suffix in N format gives each run its own folder under the temp path.
        Dim appDir As String = Path.Combine(Path.GetTempPath(), "resolver" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(appDir, "App_Code", "Business Layer"))
        Directory.CreateDirectory(Path.Combine(appDir, "App_Code", "Data Access Layer"))
        Directory.CreateDirectory(Path.Combine(appDir, "Bin"))
        Dim business As String = Path.Combine(appDir, "App_Code", "Business Layer", "Orders.vb")
        Dim data As String = Path.Combine(appDir, "App_Code", "Data Access Layer", "OrdersTable.cs")
        Dim page As String = Path.Combine(appDir, "Default.aspx.vb")
        File.WriteAllText(business, "Public Class Orders" & vbCrLf & "End Class")
        File.WriteAllText(data, "public class OrdersTable { }")
        File.WriteAllText(page, "Partial Public Class DefaultPage" & vbCrLf & "End Class")
        File.WriteAllText(Path.Combine(appDir, "Web.config"), "<configuration><add namespace=""System.Xml""/></configuration>")
        ' A Bin assembly plus a namespace in Web.config are set up so the later check can expect
        ' at least two external references.
        File.Copy(GetType(Xml.XmlDocument).Assembly.Location, Path.Combine(appDir, "Bin", "System.Xml.dll"))

        Dim form As Form = New Form()
        Dim resolver As New AdvanceDotNetProjectResolver(form, New StatusBar(), Path.GetDirectoryName(GetType(Xml.XmlDocument).Assembly.Location), True)
        Try
            ' Backslash paths as the designer writes them (MONO_IOMAP maps them on Mono).
            resolver.InitializeIntellisense(appDir, 0, 5)
            Dim content As Addons.DotNet.Dom.SourceProjectContent = resolver.SourceProjectContent
            ' Type names arrive from background loading, and Nothing means the file has not been
            ' parsed yet. That is why the test waits rather than reading once.
            Assert.True(WaitFor(Function() content.GetTypeNames(page) IsNot Nothing AndAlso content.GetTypeNames(business) IsNot Nothing))
            Assert.Equal(New String() {"Orders"}, content.GetTypeNames(business))
            Assert.Equal(New String() {"DefaultPage"}, content.GetTypeNames(page))
            ' The C# file under Data Access Layer is awaited separately, since it may finish later
            ' than the VB files.
            Assert.True(WaitFor(Function() content.GetTypeNames(data) IsNot Nothing))
            Assert.Equal(New String() {"OrdersTable"}, content.GetTypeNames(data))
            Assert.True(WaitFor(Function() resolver.ExternalReferences.Count >= 2))

            ' Saved as an editor saves in one step: written beside it as a .tmp file, whose events the resolver passes over,
            ' and put in its place (Renamed). A rewrite's Created, Changed and Deleted come here in any order within a batch,
            ' and the resolver takes every second Created or Changed (as a save on Windows raises two).
            File.WriteAllText(business & ".tmp", "Public Class Orders" & vbCrLf & "End Class" & vbCrLf & "Public Module OrdersRules" & vbCrLf & "End Module")
            ' Passing Nothing as the backup name replaces the file without keeping a copy of the
            ' old one.
            File.Replace(business & ".tmp", business, Nothing)
            ' If(..., {}) covers the moment when the entry is absent between removal and re-parse.
            ' The wait ends when the second type, OrdersRules, appears.
            Assert.True(WaitFor(Function() If(content.GetTypeNames(business), {}).Length = 2))
            Assert.Equal("OrdersRules", content.GetTypeNames(business)(1))

            File.Delete(page)
            ' A deleted file must drop out entirely, so its lookup returns Nothing again.
            Assert.True(WaitFor(Function() content.GetTypeNames(page) Is Nothing))
        Finally
            ' Loading is stopped before Dispose, and both run even when an assertion fails, so
            ' background work does not outlive the test.
            resolver.StopIntellisenseLoading()
            resolver.Dispose()
        End Try
    End Sub
End Class
