' Checks the IML parser from tokens onward. Tests feed a TokenManager by hand with start tags,
' empty tags, end tags and passthrough text. Most then run filters and the well-formedness and
' attribute checks. Several build a Lanrodex element tree to serialize or validate. PolicyManager
' holds the policy that the filters, checks and validations read. Tests that depend on it load the
' shipped policy or write their own through LoadPolicy before working with tokens. Problems come
' back as lists of ImlParseMessage, and the tests inspect each message's token and raw text.
Imports System.Collections
Imports System.Xml
Imports GalvaVik.Designer.ImlParser

' The IML parser (003), fed through TokenManager as 009's scanner feeds it.
Public Class ParsersImlTests

    ''' <summary>
    ''' Builds the path to a schema or policy shipped in the repository tree that RepoRoot locates.
    ''' </summary>
    Private Shared Function ShippedXml(name As String) As String
        Return Path.Combine(RepoRoot(), "009_GalvaVik", "Designer", "XML", name)
    End Function

    ''' <summary>
    ''' Wraps the prefix XML in a LexerPolicy inside a ParserConfigurationXml root and writes it to
    ''' a temp file. It then validates the file against the shipped schema and reads it. Errors from
    ''' both steps are returned together, so an empty list means both passed.
    ''' </summary>
    Private Shared Function LoadPolicy(prefixXml As String) As IList
        Dim policy As String = Path.GetTempFileName()
        File.WriteAllText(policy, "<ParserConfigurationXml xmlns=""http://www.galvavik.com/designer/""><LexerPolicy>" & prefixXml & "</LexerPolicy></ParserConfigurationXml>")
        PolicyManager.Init(ShippedXml("ParserConfigurationXML.xsd"), policy)
        Dim errors As New ArrayList(PolicyManager.ValidatePolicy())
        errors.AddRange(PolicyManager.ReadPolicy())
        Return errors
    End Function

    ''' <summary>
    ''' Expects name then value, repeated. SortedList orders the pairs by name, and its Add throws
    ''' on a repeated name.
    ''' </summary>
    Private Shared Function Attrs(ParamArray pairs() As String) As SortedList
        Dim list As New SortedList()
        For i As Integer = 0 To pairs.Length - 1 Step 2
            list.Add(pairs(i), pairs(i + 1))
        Next
        Return list
    End Function

    ' <p><gen:Table Name="Orders">x<gen:FieldValue name="City"/></gen:Table></p>
    Private Shared Function OrdersTokens() As TokenManager
        ' Each position is line and column. Each column is the previous column plus the length of
        ' the previous token's text: 4 plus the 25 characters of the table start tag gives 29.
        Dim tm As New TokenManager()
        tm.PassthroughText(1, 1, "<p>")
        tm.StartFullTag("gen:Table", Attrs("Name", "Orders"), 1, 4, "<gen:Table Name=""Orders"">")
        tm.PassthroughText(1, 29, "x")
        tm.EmptyTag("gen:FieldValue", Attrs("name", "City"), 1, 30, "<gen:FieldValue name=""City""/>")
        tm.EndFullTag("gen:Table", 1, 59, "</gen:Table>")
        tm.PassthroughText(1, 71, "</p>")
        Return tm
    End Function

    <Fact>
    Public Sub MarkupParsedIntoTreeAndWrittenBack()
        ' The shipped policy has to pass both schema validation and reading, and it configures the
        ' GEN prefix.
        PolicyManager.Init(ShippedXml("ParserConfigurationXML.xsd"), ShippedXml("Parser.policy"))
        Assert.Empty(PolicyManager.ValidatePolicy())
        Assert.Empty(PolicyManager.ReadPolicy())
        Assert.True(PolicyManager.IsConfiguedPrefix("GEN"))

        Dim tm As TokenManager = OrdersTokens()
        ' Filters run before the checks and before the tree is built, the order each test here
        ' keeps.
        tm.ApplyFilters()
        Assert.Empty(tm.CheckWellFormedness())
        Assert.Empty(tm.CheckAttributes())
        Dim root As New LanrodexRootElement(New LanrodexElementFactory().ConstructDom(tm.GetTokenList()))
        Assert.Empty(PolicyManager.RunSemanticValidations(root))
        root.ValidateMarkupElements()

        ' The "<p>" text comes first at top level, so the table is at index 1. It reports its tag
        ' and attribute names in upper case without the prefix.
        Dim table As LanrodexMarkupElement = CType(root.GetTopLevelElements()(1), LanrodexMarkupElement)
        Assert.Equal("TABLE", table.GetTag())
        Assert.Equal("Orders", table.GetAttributes()("NAME"))
        ' The two children are the text "x" and the field value.
        Assert.Equal(2, table.GetImmediateChildren().Count)

        Dim serializer As New LanrodexXmlSerializer()
        ' Visit turns the tree into an XmlElement whose GEN names are in the serializer's
        ' namespace, so XPath needs that namespace bound to a prefix. GetImlDocument writes it
        ' back as markup with upper-case GEN names.
        Dim dom As XmlElement = serializer.Visit(root)
        Dim ns As New XmlNamespaceManager(dom.OwnerDocument.NameTable)
        ns.AddNamespace("GEN", LanrodexXmlSerializer.NameSpaceUri)
        Dim field As XmlElement = CType(dom.SelectSingleNode("GEN:TABLE[@GEN:NAME='Orders']/GEN:FIELDVALUE", ns), XmlElement)
        Assert.Equal("City", field.GetAttribute("GEN:NAME"))
        Assert.Equal("<p><GEN:TABLE NAME=""Orders"">x<GEN:FIELDVALUE NAME=""City""/></GEN:TABLE></p>", serializer.GetImlDocument(dom))
    End Sub

    <Fact>
    Public Sub ForEachExpandedIntoRenamedGroups()
        ' The policy declares only the GEN prefix. These tokens carry empty text.
        Assert.Empty(LoadPolicy("<Prefix><Name>GEN</Name></Prefix>"))
        Dim tm As New TokenManager()
        tm.StartFullTag("GEN:FOREACH", Attrs("NAME", "Fields"), 1, 1, "")
        tm.EmptyTag("GEN:FIELDVALUE", Attrs("NAME", "City"), 1, 2, "")
        tm.EmptyTag("GEN:FIELDLABEL", Attrs("NAME", "Label"), 1, 3, "")
        tm.EndFullTag("GEN:FOREACH", 1, 4, "")
        tm.ApplyFilters()
        Dim dom As XmlElement = New LanrodexXmlSerializer().Visit(New LanrodexRootElement(New LanrodexElementFactory().ConstructDom(tm.GetTokenList())))
        Dim forEach As XmlElement = CType(dom.FirstChild, XmlElement)

        ' Maps City to the names of its copies, and one copy of the loop body is made for each
        ' name. Label, which is not in the map, becomes Label1 and then Label2.
        Dim names As New Hashtable()
        names("City") = New ArrayList(New String() {"Town", "Village"})
        Dim copies As ArrayList = LanrodexAppUtil.SplitForEach(forEach, names, New ArrayList(New String() {"G1"}))
        ' The first copy sits in group G1; the second, with no group name, goes straight to the list.
        Assert.Equal(3, copies.Count)
        Dim group As XmlElement = CType(copies(0), XmlElement)
        Assert.Equal("G1", group.GetAttribute("GEN:NAME"))
        Assert.Equal("Town", CType(group.ChildNodes(0), XmlElement).GetAttribute("GEN:NAME"))
        Assert.Equal("Label1", CType(group.ChildNodes(1), XmlElement).GetAttribute("GEN:NAME"))
        Assert.Equal("Village", CType(copies(1), XmlElement).GetAttribute("GEN:NAME"))
        Assert.Equal("Label2", CType(copies(2), XmlElement).GetAttribute("GEN:NAME"))

        ' Each pair is a prefix and a suffix placed around the original name, turning City into
        ' A_City_1. The result has GEN:TYPE ForEach, and the renamed copy sits under its second
        ' child.
        Dim pairs As New ArrayList()
        pairs.Add(New String() {"A_", "_1"})
        Dim v2 As XmlElement = LanrodexAppUtil.SplitForEachV2(forEach, pairs)
        Assert.Equal("ForEach", v2.GetAttribute("GEN:TYPE"))
        Assert.Equal("A_City_1", CType(v2.ChildNodes(1).FirstChild, XmlElement).GetAttribute("GEN:NAME"))
    End Sub

    <Fact>
    Public Sub CaseFilterLowersWhenAsked()
        Dim tm As TokenManager = OrdersTokens()
        ' False makes the filter lower tag and attribute names. It works on the raw token list
        ' without ApplyFilters. Index 1 is the start tag and index 4 the matching end tag.
        Dim tokens As IList = New ImlCaseNormalizationFilter(False).Apply(tm.GetTokenList())
        Dim tag As ImlToken = CType(tokens(1), ImlToken)
        Assert.Equal("gen:table", tag.prefixedName)
        Assert.True(tag.attributes.Contains("name"))
        Assert.Equal("gen:table", CType(tokens(4), ImlToken).prefixedName)
    End Sub

    <Fact>
    Public Sub PolicyOutsideTheSchemaIsReported()
        ' Sometimes is outside the schema's Presence values, so validation reports it and
        ' LoadPolicy returns a non-empty list.
        Assert.NotEmpty(LoadPolicy("<Prefix><Name>GEN</Name><AttributeRestriction><Name>NAME</Name><Presence>Sometimes</Presence></AttributeRestriction></Prefix>"))
    End Sub

    <Fact>
    Public Sub AttributeRestrictionsAreChecked()
        ' NAME is required and must be a letter followed by word characters. STYLE is prohibited.
        Assert.Empty(LoadPolicy("<Prefix><Name>GEN</Name>" &
            "<AttributeRestriction><Name>NAME</Name><Presence>Required</Presence><ValueRestriction>[A-Za-z]\w*</ValueRestriction></AttributeRestriction>" &
            "<AttributeRestriction><Name>STYLE</Name><Presence>Prohibited</Presence></AttributeRestriction></Prefix>"))
        Dim tm As New TokenManager()
        ' The three buttons are a valid one, one with STYLE and no NAME, and one whose NAME starts
        ' with a digit. The second gives two messages, missing NAME then disallowed STYLE, and the
        ' third gives one, so there are three, in line order.
        tm.EmptyTag("GEN:BUTTON", Attrs("NAME", "Ok"), 1, 1, "")
        tm.EmptyTag("GEN:BUTTON", Attrs("STYLE", "x"), 2, 1, "")
        tm.EmptyTag("GEN:BUTTON", Attrs("NAME", "1st"), 3, 1, "")
        tm.ApplyFilters()
        Dim errors As IList = tm.CheckAttributes()
        Assert.Equal(3, errors.Count)
        Assert.Equal(2, CType(errors(0), ImlParseMessage).token.beginLine)
        Assert.Contains("required", CType(errors(0), ImlParseMessage).rawErrorMessage)
        Assert.Contains("not allowed", CType(errors(1), ImlParseMessage).rawErrorMessage)
        Assert.Equal(3, CType(errors(2), ImlParseMessage).token.beginLine)
    End Sub

    <Fact>
    Public Sub UnsupportedTagsFollowTheirAction()
        ' With the PassThrough action, the unsupported Marquee tag becomes a text element in the
        ' tree, and semantic validation reports nothing.
        Assert.Empty(LoadPolicy("<Prefix><Name>GEN</Name><SupportedTags><Tags>Table, FieldValue</Tags></SupportedTags><UnSupportedTags><Action>PassThrough</Action></UnSupportedTags></Prefix>"))
        Dim tm As New TokenManager()
        tm.EmptyTag("GEN:FieldValue", Attrs(), 1, 1, "<GEN:FieldValue/>")
        tm.EmptyTag("GEN:Marquee", Attrs(), 1, 18, "<GEN:Marquee/>")
        tm.ApplyFilters()
        Dim root As New LanrodexRootElement(New LanrodexElementFactory().ConstructDom(tm.GetTokenList()))
        Assert.IsType(GetType(LanrodexTextElement), root.GetTopLevelElements()(1))
        Assert.Empty(PolicyManager.RunSemanticValidations(root))

        ' Reloading changes the policy used for the tree already built. FieldValue is now
        ' unsupported, and the Error action gives one message naming the tag in upper case.
        Assert.Empty(LoadPolicy("<Prefix><Name>GEN</Name><SupportedTags><Tags>Table</Tags></SupportedTags><UnSupportedTags><Action>Error</Action></UnSupportedTags></Prefix>"))
        Dim errors As IList = PolicyManager.RunSemanticValidations(root)
        Assert.Single(errors)
        Assert.Contains("GEN:FIELDVALUE", CType(errors(0), ImlParseMessage).rawErrorMessage)
    End Sub

    <Fact>
    Public Sub MalformedMarkupIsReported()
        Dim tm As New TokenManager()
        ' RECORD is never closed, and TABLE's end tag arrives while RECORD is open. The first of
        ' the three messages is placed at that end tag and names RECORD.
        tm.StartFullTag("GEN:TABLE", Attrs(), 1, 1, "<GEN:TABLE>")
        tm.StartFullTag("GEN:RECORD", Attrs(), 2, 3, "<GEN:RECORD>")
        tm.EndFullTag("GEN:TABLE", 3, 1, "</GEN:TABLE>")
        Dim errors As IList = tm.CheckWellFormedness()
        Assert.Equal(3, errors.Count)
        Dim mismatch As ImlParseMessage = CType(errors(0), ImlParseMessage)
        Assert.Equal(3, mismatch.token.beginLine)
        Assert.Contains("GEN:RECORD", mismatch.rawErrorMessage)

        ' The exception keeps the very same list, and its message gives the mismatched end tag's
        ' line, column and text.
        Dim ex As New ImlParseException(errors)
        Assert.Same(errors, ex.GetErrorOrWarnMessages())
        Assert.Contains("at Line 3, Column 1: </GEN:TABLE>", ex.Message)

        ' A prefix with no tag name gets through token and tree building, and
        ' ValidateMarkupElements then throws with that token's line in the first message.
        Dim nameless As New TokenManager()
        nameless.EmptyTag("GEN:", Attrs(), 4, 2, "<GEN: />")
        Dim root As New LanrodexRootElement(New LanrodexElementFactory().ConstructDom(nameless.GetTokenList()))
        Dim thrown As ImlParseException = Assert.Throws(Of ImlParseException)(Sub() root.ValidateMarkupElements())
        Assert.Equal(4, CType(thrown.GetErrorOrWarnMessages()(0), ImlParseMessage).token.beginLine)
    End Sub
End Class
