' Parses the Page markup and checks that printing, lookups and edits leave every other character
' as written. The markup mixes a page directive, a table holding a GEN field, a comment and a
' data-bound asp:Label, then a top-level GEN button and a closing div that has no opening tag. The
' later tests build attribute arrays and a DataLayout by hand without the parser.
Imports System.Collections
Imports GalvaVik.Designer
Imports GalvaVik.Parser

''' <summary>
''' The rules the layout grid rests on: the page parser that reads and rewrites cell markup, the
''' attribute arrays of cells, rows and tables, and the block counts of a layout's table.
''' </summary>
Public Class LayoutGridParserTests

    Private Const Page As String =
        "<%@ Page Language=""VB"" %>" & vbCrLf &
        "<table class=x><tr><td>Name: <GEN:FIELDVALUE NAME=""A""/><!-- note -->" &
        "<asp:Label ID=""L1"" runat=""server"" Text='<%# Eval(""x"") %>'></asp:Label><br></td></tr></table>" & vbCrLf &
        "<GEN:BUTTON NAME=""C""/><span>text</span></div>"

    <Fact>
    Public Sub PrintingGivesBackTheTextAsWritten()
        Dim p As New ASPXParser
        p.Parse(Page)
        Assert.Equal(Page, p.ToString())
        Assert.Equal(Page.Trim(), p.Print(True))
    End Sub

    <Fact>
    Public Sub GenAndAspTagsAreFoundByLevelAndByIdentifier()
        Dim p As New ASPXParser
        p.Parse(Page)
        Dim top As New List(Of String)
        For Each t As Tag In p.GenAndAspInCurrentDomLevel
            top.Add(t.Identifier)
        Next
        ' C is the only tag outside the table, so it alone is at the current level; all three GEN
        ' and asp tags count across levels, and GetTagById ignores case (l1 finds L1).
        Assert.Equal({"C"}, top.ToArray())
        Assert.Equal(3, p.GenAndAspInAllDomLevel.Count)
        Assert.Equal("asp:Label", p.GetTagById("l1").Name)
        Assert.Equal("td", p.GetTagById("A").Parent.Name)
    End Sub

    <Fact>
    Public Sub ChangingATagRewritesOnlyThatTag()
        Dim p As New ASPXParser
        p.Parse(Page)
        p.GetTagById("L1").UpdateAttribute("Text", "Hello")
        p.Remove(p.GetTagById("A"), True)
        ' Only the removed tag and the edited attribute change; the attribute keeps its single
        ' quotes around the new value.
        Assert.Equal(Page.Replace("<GEN:FIELDVALUE NAME=""A""/>", "").Replace("Text='<%# Eval(""x"") %>'", "Text='Hello'"), p.ToString())
    End Sub

    <Fact>
    Public Sub UnnamedGenTagsGetUniqueNamesUnlessTurnedOff()
        Dim p As New ASPXParser
        p.Parse("<GEN:BUTTON NAME=""BUTTON1""/><GEN:BUTTON/>")
        ' The unnamed button gets the next number after BUTTON1 and is printed anew with a space
        ' before the slash, while the named tag keeps its text.
        Assert.Equal("<GEN:BUTTON NAME=""BUTTON1""/><GEN:BUTTON NAME=""BUTTON2"" />", p.ToString())

        p.AutoGenerateUniqueName = False
        p.Parse("<GEN:BUTTON/>")
        Assert.False(CType(p.GenAndAspInAllDomLevel(0), Tag).HasIdentifier)
    End Sub

    <Fact>
    Public Sub AttributeArraysIgnoreCaseAndChangeInPlace()
        Dim attrs() As AttributeType = {New AttributeType("Style", "color:red"), New AttributeType("colspan", "2")}
        Assert.Equal("color:red", AttributeType.GetAttributeValue(attrs, "STYLE"))
        AttributeType.AddOrUpdateAttribute(attrs, "id", "cell1")
        AttributeType.RemoveAttribute(attrs, "style")
        ' The array is changed through ByRef: AddOrUpdateAttribute appends id at the end, and
        ' RemoveAttribute matches style whatever its case.
        Assert.Equal({"colspan", "id"}, attrs.Select(Function(a) a.Name).ToArray())
        Assert.Equal(2, AttributeType.GetAttributeIntValue(attrs, "colspan", 1))
        ' rowspan is absent, so the given default 1 comes back.
        Assert.Equal(1, AttributeType.GetAttributeIntValue(attrs, "rowspan", 1))
    End Sub

    <Fact>
    Public Sub LayoutTableCountsBlocksAcrossSpans()
        ' Row 0: a cell spanning two rows, then one cell; row 1: two cells beside the span.
        Dim tall As New ColumnControl
        tall.AddAttribute("rowspan", "2")
        Dim dl As New DataLayout
        Dim r0 As New RowControl
        r0.Cell = {tall, New ColumnControl()}
        Dim r1 As New RowControl
        r1.Cell = {New ColumnControl(), New ColumnControl()}
        dl.Row = {r0, r1}
        ' The rowspan of the tall cell carries into row 1, so the table is 3 blocks wide, while
        ' row 0's own cells are 2.
        Assert.Equal(2, dl.GetNumOfBlockInRow())
        Assert.Equal(3, dl.GetNumOfBlockInCol(Nothing))
        Assert.Equal(2, dl.GetNumOfBlockInCol(r0))

        Dim copy As DataLayout = dl.Clone()
        ' The clone keeps the rowspan attribute, which reads back as RowSpan 2.
        Assert.Equal(2, copy.Row(0).Cell(0).RowSpan)
    End Sub
End Class
