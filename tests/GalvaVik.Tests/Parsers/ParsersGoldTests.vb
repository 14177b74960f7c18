' Exercises the code-block parser through the shared GoldAPI2 members. UseGrammar resets them and
' sets the language and grammar file. ParseContent returns a list of errors and fills ParseResult
' with SourceBlock entries. Block finds one entry by BNF name and item name. Every test calls
' UseGrammar first, so Reset runs before each parse. Each block has two begin and two end offsets
' into the source string, and the tests compute the expected offsets with IndexOf on the literal
' text.
Imports System.Collections
Imports GalvaVik.Designer.GoldParser

' The code-block parser control (006) on the GOLD engine replacement.
Public Class ParsersGoldTests

    ''' <summary>
    ''' The grammar tables are read from the repository tree that RepoRoot locates.
    ''' </summary>
    Private Shared Function GrammarFolder() As String
        Return Path.Combine(RepoRoot(), "009_GalvaVik", "LanguageGrammar")
    End Function

    ''' <summary>
    ''' Reset runs before the settings, so the language and grammar file are applied to cleared
    ''' state. The grammar file is chosen by language: VB.cgt for VB, CSharp.cgt otherwise.
    ''' </summary>
    Private Shared Sub UseGrammar(language As GoldAPI2.Language, folder As String)
        GoldAPI2.Reset()
        GoldAPI2.CodeLanguage = language
        GoldAPI2.GrammarFile = Path.Combine(folder, If(language = GoldAPI2.Language.VB, "VB.cgt", "CSharp.cgt"))
    End Sub

    ''' <summary>
    ''' Returns the first block whose two names both match exactly, or Nothing. The recovery test
    ''' uses Nothing to show that a block was dropped.
    ''' </summary>
    Private Shared Function Block(bnf As String, name As String) As SourceBlock
        For Each b As SourceBlock In GoldAPI2.ParseResult
            If b.BnfName = bnf AndAlso b.ItemName = name Then Return b
        Next
        Return Nothing
    End Function

    ' The block's outer and inner bounds: from its first line to after its last, inner from after the first line.
    Private Shared Sub AssertBounds(source As String, b As SourceBlock, first As String, last As String)
        ' IndexOf finds the first occurrence, so first and last must each appear once in the
        ' source. For example, with "End Sub" at offset 100 the expected End1 is 100 and End2 is
        ' 107.
        Assert.Equal(source.IndexOf(first), CInt(b.Begin1))
        Assert.Equal(source.IndexOf(first) + first.Length, CInt(b.Begin2))
        Assert.Equal(source.IndexOf(last), CInt(b.End1))
        Assert.Equal(source.IndexOf(last) + last.Length, CInt(b.End2))
    End Sub

    ''' <summary>
    ''' Six blocks parse from this source: the Imports, the namespace, the region, the class and the
    ''' two methods. Lines end in CR LF, which counts as two characters in the offsets.
    ''' </summary>
    Private Const VBSource As String =
        "Imports System.Text" & vbCrLf &
        "Namespace Shop" & vbCrLf &
        "#Region ""Orders""" & vbCrLf &
        "    Public Class Orders" & vbCrLf &
        "        Public Sub Load()" & vbCrLf &
        "        End Sub" & vbCrLf &
        "        Public Function Total() As Integer" & vbCrLf &
        "            Return 0" & vbCrLf &
        "        End Function" & vbCrLf &
        "    End Class" & vbCrLf &
        "#End Region" & vbCrLf &
        "End Namespace" & vbCrLf

    <Fact>
    Public Sub VBFileBlocksComeBackWithNamesAndPositions()
        UseGrammar(GoldAPI2.Language.VB, GrammarFolder())
        Assert.Empty(GoldAPI2.ParseContent(VBSource))
        ' The Imports block comes first in ParseResult. It is reported under the BNF name Using,
        ' with the imported name as its item name.
        Assert.Equal(6, GoldAPI2.ParseResult.Count)
        Assert.Equal("Using", CType(GoldAPI2.ParseResult(0), SourceBlock).BnfName)
        Assert.Equal("System.Text", CType(GoldAPI2.ParseResult(0), SourceBlock).ItemName)
        AssertBounds(VBSource, Block("NameSpace", "Shop"), "Namespace Shop", "End Namespace")
        AssertBounds(VBSource, Block("Region", "Orders"), "#Region ""Orders""", "#End Region")
        AssertBounds(VBSource, Block("Class", "Orders"), "Public Class Orders", "End Class")
        AssertBounds(VBSource, Block("Method", "Load"), "Public Sub Load()", "End Sub")
        AssertBounds(VBSource, Block("Method", "Total"), "Public Function Total() As Integer", "End Function")
    End Sub

    <Fact>
    Public Sub CSharpFileBlocksComeBackWithNamesAndPositions()
        ' Lines end in LF only. In C#, inner parts start after an opening brace rather than after
        ' the whole first line.
        Dim source As String =
            "using System.Text;" & vbLf &
            "namespace Shop {" & vbLf &
            "#region Orders" & vbLf &
            "    public class Orders {" & vbLf &
            "        public void Load() {" & vbLf &
            "        }" & vbLf &
            "        public int Total() { return 0; }" & vbLf &
            "    }" & vbLf &
            "#endregion" & vbLf &
            "}" & vbLf
        UseGrammar(GoldAPI2.Language.CSharp, GrammarFolder())
        Assert.Empty(GoldAPI2.ParseContent(source))
        Assert.Equal(6, GoldAPI2.ParseResult.Count)
        Assert.Equal("System.Text", Block("Using", "System.Text").ItemName)
        Dim ns As SourceBlock = Block("NameSpace", "Shop")
        Assert.Equal(0L + source.IndexOf("namespace"), ns.Begin1)
        ' For the namespace, Begin2 is just past the first "{" and End1 is on the last "}" in the
        ' source, which is the namespace's closing brace.
        Assert.Equal(0L + source.IndexOf("{") + 1, ns.Begin2)
        Assert.Equal(0L + source.LastIndexOf("}"), ns.End1)
        AssertBounds(source, Block("Region", "Orders"), "#region Orders", "#endregion")
        Dim cls As SourceBlock = Block("Class", "Orders")
        Assert.Equal(0L + source.IndexOf("public class Orders {") + "public class Orders {".Length, cls.Begin2)
        ' The class ends at the brace just before #endregion, and End2 is only one past End1, so
        ' it covers that brace and not the line break.
        Assert.Equal(0L + source.IndexOf("}" & vbLf & "#endregion"), cls.End1)
        Assert.Equal(cls.End1 + 1, cls.End2)
        Dim total As SourceBlock = Block("Method", "Total")
        Assert.Equal(0L + source.IndexOf("public int Total() {") + "public int Total() {".Length, total.Begin2)
        ' For a one-line method, End1 is the first "}" after "return 0;", on the same line the
        ' method starts.
        Assert.Equal(0L + source.IndexOf("}", source.IndexOf("return 0;")), total.End1)
    End Sub

    <Fact>
    Public Sub SyntaxErrorIsReported()
        UseGrammar(GoldAPI2.Language.VB, GrammarFolder())
        ' Leaving the expression open makes the VB parse end without its closing block. In C#, an
        ' unterminated comment gives the comment error instead.
        Dim errors As ArrayList = GoldAPI2.ParseContent(VBSource.Replace("Return 0", "Return (0 +"))
        Assert.Contains("Parser closing block missing", errors.Cast(Of String)())

        UseGrammar(GoldAPI2.Language.CSharp, GrammarFolder())
        errors = GoldAPI2.ParseContent("namespace Shop { } /* not closed")
        Assert.Contains("Comment Error", errors.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub ErrorInsideSafeBlockIsRecovered()
        ' A control file that names the class block as a safe token: an error in a method drops the
        ' method, keeps the class and the parse succeeds, the error going to the trace only.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "gold" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.Copy(Path.Combine(GrammarFolder(), "VB.cgt"), Path.Combine(folder, "VB.cgt"))
        File.WriteAllText(Path.Combine(folder, "ParserControl.xml"),
            File.ReadAllText(Path.Combine(GrammarFolder(), "ParserControl.xml")).Replace("<Language>VB</Language>", "<Language>VB</Language><SafeToken>TypeBlock</SafeToken>"))
        UseGrammar(GoldAPI2.Language.VB, folder)
        ' Load, which parses before the broken expression, survives, and only Total is lost.
        Assert.Empty(GoldAPI2.ParseContent(VBSource.Replace("Return 0", "Return (0 +")))
        Assert.NotNull(Block("Class", "Orders"))
        Assert.Null(Block("Method", "Total"))
        Assert.NotNull(Block("Method", "Load"))
        Assert.Single(GoldAPI2.TraceList)
    End Sub

    <Fact>
    Public Sub HeaderCommentsBecomeCommentBlocks()
        UseGrammar(GoldAPI2.Language.VB, GrammarFolder())
        ' Two comment lines come before the code, and a third is put inside Total. The list passed
        ' to ParseContent names the NameSpace and Region blocks.
        Dim source As String = "' Orders page" & vbCrLf & "' generated" & vbCrLf & VBSource.Replace("Return 0", "' inside" & vbCrLf & "Return 0")
        Assert.Empty(GoldAPI2.ParseContent(source, New ArrayList(New String() {"NameSpace", "Region"})))
        Dim comments As List(Of SourceBlock) = GoldAPI2.ParseResult.Cast(Of SourceBlock)().Where(Function(b) b.BnfName = "Comment").ToList()
        ' The comment inside the method lies in a block that is not ignored, so only the header stays.
        Assert.Single(comments)
        ' The header comment block starts at offset 0 and its outer end is where Imports begins,
        ' so it includes the last line break. It is also the first entry of ParseResult.
        Assert.Equal(0L, comments(0).Begin1)
        Assert.Equal(0L + source.IndexOf("Imports"), comments(0).End2)
        Assert.Same(comments(0), GoldAPI2.ParseResult(0))
    End Sub
End Class
