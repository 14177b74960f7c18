' Provides the Quick Editor's cell editor: a syntax-highlighted HTML text box plus a formatting
' toolbar for one grid cell. SetCell loads a cell's text and attribute list. Toolbar actions then
' rewrite either the cell's style attribute or the selected text, wrapping it in span, b, i or u
' tags, and UpdateToolbarState reflects the current style back onto the buttons and combo boxes.
' Style edits go on their own undo/redo stacks, whose entries record the editor's text undo/redo
' counts so that Undo and Redo can interleave style history with text history. CommitChanges
' writes the edited style and text back to the cell, compares identified tags between the old and
' new text, and raises events so the host can react.
Imports System.Drawing.Design
Imports GalvaVik.Designer.Project
Imports GalvaVik.Designer.SystemPartNode
Imports System.ComponentModel
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Util
Imports GalvaVik.Designer.Cdf.Constants
Imports System.Drawing.Imaging
Imports GalvaVik.Designer.Layout
Imports GalvaVik.Designer.Layout.PageModel
Imports GalvaVik.Designer.CdfValue
Imports GalvaVik.Designer.FileManagers
Imports GalvaVik.Designer.SharedControls
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.Text
Imports ActiproSoftware.Text.RegularExpressions
Imports GalvaVik.CSharpUtilities.Converter
Imports GalvaVik.CSharpUtilities.MenuManagers
Imports System.Web

''' <summary>
''' Holds one cell at a time. Toolbar edits change only the local attribute array and editor text
''' until CommitChanges pushes them into the cell.
''' </summary>
Public Class CellEditor
    ''' <summary>
    ''' Raised only by CommitChanges, when identified begin-and-end tags appear in or disappear from
    ''' the cell text, together with the layout section of the grid's upper-left selected cell.
    ''' </summary>
    Public Event GenTagChangingOnQuickEditor(ByVal e As CustomDataGrid.ChangeOnQEEventArgs)
    ''' <summary>
    ''' Raised by CommitChanges after a style or text change has been written, carrying a fresh
    ''' DataLayout plus the grid's current and first displayed cells.
    ''' </summary>
    Public Event LayoutChanged(ByVal e As CustomDataGrid.LayoutChangedArgs)

    Private _grid As Grid
    Private _cell As GridCell
    ''' <summary>
    ''' The loaded cell's attribute list. Toolbar actions edit it through AttributeType and Utils
    ''' helpers, and CommitChanges hands it back with _cell.SetAttributes. It is Nothing while no
    ''' cell is loaded.
    ''' </summary>
    Private _attributes As AttributeType()
    ''' <summary>
    ''' Style and text as last loaded or committed; HasChanges and CommitChanges compare the live
    ''' values against these to decide whether anything needs writing.
    ''' </summary>
    Private _prevStyle As String = ""
    Private _prevCellValue As String = ""

    Private _gridEditor As DataGridEditor

    ''' <summary>
    ''' Set only while ReplaceSelection rewrites the document, so the SelectionChanged handler skips
    ''' UpdateToolbarState mid-replace; callers refresh the toolbar themselves once they know the
    ''' change succeeded.
    ''' </summary>
    Private _replacingCellContent As Boolean = False

    ''' <summary>
    ''' One entry of the style history: the style attribute to restore, plus the editor's text undo
    ''' and redo stack counts at the moment the entry was made. Undo and Redo match these counts
    ''' against the live ones to decide whether the style entry or the text history comes next.
    ''' </summary>
    Private Class UndoRedoBuffer
        Private _undoCount As Integer
        Private _redoCount As Integer
        Private _style As String

        Sub New(ByVal style As String, ByVal undoCount As Integer, ByVal redoCount As Integer)
            _style = style
            _undoCount = undoCount
            _redoCount = redoCount
        End Sub
        Public ReadOnly Property Style() As String
            Get
                Return _style
            End Get
        End Property
        Public ReadOnly Property UndoCount() As Integer
            Get
                Return _undoCount
            End Get
        End Property
        Public ReadOnly Property RedoCount() As Integer
            Get
                Return _redoCount
            End Get
        End Property
    End Class
    ''' <summary>
    ''' Editor redo count captured at the last style change. CanRedo answers False while the
    ''' editor's redo count still equals it, so text redos that were pending before that style
    ''' change are no longer offered; a new text edit resets it to 0.
    ''' </summary>
    Private _redoBufferToLock As Integer = 0
    ''' <summary>
    ''' True only inside Undo and Redo, so the text changes they cause do not clear the style redo
    ''' stack in editor_DocumentTextChanged.
    ''' </summary>
    Private _IsUndoingOrRedoing As Boolean
    ''' <summary>
    ''' True while UpdateToolbarState is pushing values into the combo boxes, so the
    ''' SelectedIndexChanged handlers do not treat those programmatic updates as user edits.
    ''' </summary>
    Private _isUpdatingToolBarState As Object = False

    ''' <summary>
    ''' Raised on focus, selection, text and toolbar changes so the host can re-query CanUndo and
    ''' CanRedo and refresh its own buttons.
    ''' </summary>
    Public Event RequireUndoRedoButtonChange()
    ''' <summary>
    ''' Leaves _grid and _gridEditor unset, so btnExpandCollapse_Click and the proforma checks in
    ''' CommitChanges need the two-argument constructor.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub

    'The CellEditor lives in the Quick Editor. It is used by the PageEditor to edit individual cell content.
    'When the Page Editor is not available,  we use the CellEditor to edit the entire header / footer / body sections.
    'In that case, it is possible that the 1st table control doesn't have any GridCell objects. So we need to
    'pass in a DataGridEditor because we need to be able to parse / unparse a regular table control.

    'This is *deliberately* different from the GridEditor. Only take out the features that can
    'not be customized related
    Public Sub New(ByVal grid As GalvaVik.Designer.CustomDataGrid.Grid, ByVal gridEditor As GalvaVik.Designer.CustomDataGrid.DataGridEditor)
        InitializeComponent()
        ' The grid passed in here is the one checked by Utils.IsProforma in CommitChanges, while
        ' commands and layouts go through the loaded cell's own Grid.
        _grid = grid

        'Set the syntax language for the cell editor
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GalvaVik.Designer.CustomDataGrid.DataGridEditor))
        ' The HTML syntax definition is read from the DataGridEditor's resources, so this editor
        ' highlights cell markup with the same language definition XML stored there; the object is
        ' late-bound until cast to SyntaxLanguage.
        Dim language As Object = New ActiproSoftware.SyntaxEditor.HtmlDynamicSyntaxLanguage
        language.DefinitionXml = resources.GetString("HtmlDynamicSyntaxLanguage1.DefinitionXml")
        Me.editor.Document.Language = CType(language, ActiproSoftware.SyntaxEditor.SyntaxLanguage)

        _gridEditor = gridEditor

        ' All three toolbar combo boxes complete typed text from their own item lists; typed
        ' values are applied on Enter by the KeyDown handlers, list picks by the
        ' SelectedIndexChanged handlers.
        Me.fontFaceCB.ComboBox.FlatStyle = FlatStyle.Standard
        Me.fontFaceCB.ComboBox.AutoCompleteSource = AutoCompleteSource.ListItems
        Me.fontFaceCB.ComboBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend

        Me.fontSizeCB.ComboBox.FlatStyle = FlatStyle.Standard
        Me.fontSizeCB.ComboBox.AutoCompleteSource = AutoCompleteSource.ListItems
        Me.fontSizeCB.ComboBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend

        Me.widthCB.ComboBox.FlatStyle = FlatStyle.Standard
        Me.widthCB.ComboBox.AutoCompleteSource = AutoCompleteSource.ListItems
        Me.widthCB.ComboBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend
    End Sub

    ''' <summary>
    ''' Focus moving into a toolbar combo box may change which control's undo/redo the host should
    ''' offer, so it is told to refresh.
    ''' </summary>
    Private Sub fontFaceCB_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles fontFaceCB.GotFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub fontFaceCB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fontFaceCB.KeyDown
        ' Typed font names are applied only on Enter, after IsInputValid rejects characters that
        ' would break the style declaration the name is written into.
        If e.KeyCode = Keys.Enter Then
            If Not IsInputValid(fontFaceCB.Text) Then
                MessageBox.Show("You have entered an invalid font name.", "Invalid font", MessageBoxButtons.OK)
                Return
            End If
            Dim changeSuccessful As Boolean
            Dim sel As String = editor.SelectedView.SelectedText
            Dim font As String = fontFaceCB.Text
            ' The placeholder text shown for an unset font maps to an empty value, which
            ' UpdateSpanStyleAttribute treats as removing the property.
            If font = "Default font type" Then
                font = ""
            End If
            ' With no selection the font applies to the whole cell's style attribute and is
            ' recorded for undo; with a selection the selected markup is wrapped in or updated
            ' through a span instead.
            If sel.Length = 0 Then
                changeSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("font-family", font)
            Else
                changeSuccessful = UpdateStyleAttributeToSelection("font-family", font)
            End If
            If changeSuccessful Then
                UpdateToolbarState()
            End If
            editor.Focus()
        End If
    End Sub

    ''' <summary>
    ''' True when the style or the editor text differs from the values captured by SetCell or the
    ''' last CommitChanges. With no cell, or when neither differs, the function ends without a
    ''' Return and so yields the Boolean default, False.
    ''' </summary>
    Public Function HasChanges() As Boolean
        If _cell Is Nothing Then Return False
        If Not _prevStyle = AttributeType.GetAttributeValue(_attributes, "style") Then Return True
        If Not _prevCellValue = editor.Text Then Return True

    End Function

    'when this cell editor was opened to handle regular dynamic text links or users wanted to
    'change a grid def into a proforma, we want to get a chance to commit any change users
    'have made in the regular cell editor in order not to lose any potential changes.
    Public Sub CommitChanges()
        ' Nothing to write back when no cell is loaded, as after SetCell(Nothing).
        If _cell Is Nothing Then Return

        Dim cellGrid As Grid = _cell.Grid
        Dim aspxParser As New Parser.ASPXParser
        aspxParser.AutoGenerateUniqueName = False
        Dim newTags As ArrayList = New ArrayList
        Dim oldCellTags As New ArrayList
        ' The tags the cell held before editing are taken from the content of the cell that spans
        ' this one, which is also where the new text is written at the end.
        If Not _cell.SpannedBy.StringValue = "" Then
            aspxParser.Parse(_cell.SpannedBy.StringValue)
            oldCellTags = aspxParser.AllTagsInAllDomLevel
        End If

        Dim toBeRemoved As New ArrayList
        Dim toBeAdded As New ArrayList
        Dim shouldPrint As Boolean = False
        Dim shouldRefresh As Boolean = False
        ' For a grid that Utils.IsProforma accepts, style edits are not committed: the editor text
        ' and style are put back to the baseline, the toolbar is redrawn, a PromptRecreatePage
        ' command is sent, and the method returns before any text is processed.
        If Not _prevStyle = AttributeType.GetAttributeValue(_attributes, "style") Then
            If Utils.IsProforma(_grid) Then
                Me.editor.Text = _prevCellValue
                AttributeType.AddOrUpdateAttribute(_attributes, "style", _prevStyle)
                UpdateToolbarState()
                cellGrid.RaiseSendCommand(New DataGridCommand(CommandType.PromptRecreatePage, Nothing))
                Return
            End If
            ' Writes the locally edited attributes into the cell and moves the style baseline
            ' forward, so a second call finds no style difference.
            _cell.SetAttributes(_attributes, False)
            shouldRefresh = True
            _prevStyle = AttributeType.GetAttributeValue(_attributes, "style")
        End If

        ' Proforma grids get the same treatment for text edits: the text reverts and
        ' PromptRecreatePage is sent instead of committing.
        If Not _prevCellValue = editor.Text Then
            If Utils.IsProforma(_grid) Then
                Me.editor.Text = _prevCellValue
                cellGrid.RaiseSendCommand(New DataGridCommand(CommandType.PromptRecreatePage, Nothing))
                Return
            End If
            If editor.Text <> "" Then
                aspxParser.Parse(editor.Text)
                newTags = aspxParser.AllTagsInAllDomLevel

                ' A begin-and-end tag counts as the same tag in both texts only when name and
                ' identifier both match and both sides have an identifier. Old tags without such a
                ' match are collected for removal; tags of any other type are ignored here.
                For Each oldTag As Parser.Tag In oldCellTags
                    Dim exists As Boolean = False
                    If oldTag.TagType = Parser.TagType.BeginAndEndTag Then
                        For Each newTag As Parser.Tag In newTags

                            If newTag.Name = oldTag.Name AndAlso newTag.HasIdentifier AndAlso oldTag.HasIdentifier AndAlso newTag.Identifier = oldTag.Identifier Then
                                exists = True
                            End If
                        Next
                        If Not exists Then
                            toBeRemoved.Add(oldTag)
                        End If
                    End If
                Next

                ' The mirror pass: new begin-and-end tags with no matching old tag are collected
                ' as additions.
                For Each newTag As Parser.Tag In newTags
                    Dim exists As Boolean = False
                    If newTag.TagType = Parser.TagType.BeginAndEndTag Then
                        For Each oldTag As Parser.Tag In oldCellTags
                            If newTag.Name = oldTag.Name AndAlso newTag.HasIdentifier AndAlso oldTag.HasIdentifier AndAlso newTag.Identifier = oldTag.Identifier Then
                                exists = True
                            End If
                        Next
                        If Not exists Then
                            toBeAdded.Add(newTag)
                        End If
                    End If
                Next

                'add dup identifirs
                Dim ht As Hashtable = New Hashtable
                ' Any identifier seen a second time in the new text is also treated as an
                ' addition. For example, two tags both carrying identifier X put the second one in
                ' the additions list even if X already existed in the old text.
                For Each strongTag As Parser.Tag In newTags
                    If strongTag.HasIdentifier Then
                        If ht.Contains(strongTag.Identifier) Then
                            toBeAdded.Add(strongTag)
                        Else
                            ht.Add(strongTag.Identifier, "")
                        End If
                    End If
                Next
                ' Only a parsed, non-empty text is reprinted into the editor below.
                shouldPrint = True
            Else
                ' Clearing the text counts every old tag as removed, whatever its type, and
                ' nothing is reprinted.
                toBeRemoved.AddRange(oldCellTags)
            End If

            ' The event is raised only when some tag was added or removed, so plain text edits do
            ' not notify the tag consumers.
            If toBeAdded.Count > 0 OrElse toBeRemoved.Count > 0 Then
                Dim added As Parser.Tag() = toBeRemoved.ToArray(GetType(Parser.Tag))
                Dim removed As Parser.Tag() = toBeAdded.ToArray(GetType(Parser.Tag))
                ' The layout section is taken from the grid's upper-left selected cell, not from
                ' _cell itself.
                Dim layoutSection As SectionNameType = cellGrid.GetCellSection(cellGrid.GetUpperLeftSelectedCell())
                Dim arg As CustomDataGrid.ChangeOnQEEventArgs = New CustomDataGrid.ChangeOnQEEventArgs(removed, added, layoutSection)
                RaiseEvent GenTagChangingOnQuickEditor(arg)

                ' When the text was parsed, the editor is refilled with the parser's printed form
                ' before saving, so the stored text is the parser's output rather than the raw
                ' typing.
                If shouldPrint Then
                    editor.Text = aspxParser.Print(False)
                End If
            End If

            ' The text goes into the spanning cell, then becomes the new baseline so HasChanges
            ' reports False until the next edit.
            _cell.SpannedBy.StringValue = editor.Text
            _prevCellValue = editor.Text
            shouldRefresh = True
            _grid.Refresh()
        End If

        ' Style and text commits share one layout notification, built from the cell's grid,
        ' followed by a current-tag refresh on the editor's grid.
        If shouldRefresh Then
            Dim dl As DataLayout = cellGrid.GetDataLayout(False, False, False)
            RaiseEvent LayoutChanged(New LayoutChangedArgs(dl, _grid.CurrentCell, _grid.FirstDisplayedCell))
            _grid.RaiseCurrentTagChangedIfNecessary(True)
        End If
    End Sub

    Private Sub fontSizeCB_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles fontSizeCB.GotFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub widthCB_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles widthCB.GotFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub fontSizeCB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles fontSizeCB.KeyDown
        If e.KeyCode = Keys.Enter Then
            If Not IsInputValid(fontSizeCB.Text) Then
                MessageBox.Show("You have entered an invalid font size.", "Invalid font size", MessageBoxButtons.OK)
                Return
            End If
            Dim changeSuccessful As Boolean

            Dim val As String = fontSizeCB.Text
            If val = "Default font size" Then
                val = ""
            End If
            val = Utils.AppendUnitForInteger(val, "pt")
            Dim sel As String = editor.SelectedView.SelectedText
            If sel.Length = 0 Then
                changeSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("font-size", val)
            Else
                changeSuccessful = UpdateStyleAttributeToSelection("font-size", val)
            End If
            If changeSuccessful Then
                UpdateToolbarState()
            End If
            editor.Focus()
        End If
    End Sub

    ''' <summary>
    ''' A text edit made by the user invalidates pending style redos: the style redo stack is
    ''' cleared and the redo lock reset. Text changes made by Undo or Redo leave both alone.
    ''' </summary>
    Private Sub editor_DocumentTextChanged(ByVal sender As Object, ByVal e As ActiproSoftware.SyntaxEditor.DocumentModificationEventArgs) Handles editor.DocumentTextChanged
        If Not _IsUndoingOrRedoing Then
            _redoBufferToLock = 0
            _redoStack.Clear()
            RaiseEvent RequireUndoRedoButtonChange()
        End If
    End Sub

    Private Sub editor_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editor.GotFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    Private Sub editor_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editor.LostFocus
        RaiseEvent RequireUndoRedoButtonChange()
    End Sub

    ''' <summary>
    ''' Moving the selection switches the toolbar between cell-level and selection-level formatting,
    ''' except while ReplaceSelection is rewriting the text.
    ''' </summary>
    Private Sub editor_SelectionChanged(ByVal sender As Object, ByVal e As ActiproSoftware.SyntaxEditor.SelectionEventArgs) Handles editor.SelectionChanged
        RaiseEvent RequireUndoRedoButtonChange()
        If Not _replacingCellContent Then UpdateToolbarState()
    End Sub

    ''' <summary>
    ''' Characters that would end or break a CSS declaration or the surrounding style="..."
    ''' attribute if typed into a font, size or width box.
    ''' </summary>
    Public _invalidStrings() As String = {";", ":", "=", ControlChars.Quote, "'", ">", "<"}
    ''' <summary>
    ''' Returns False if the input contains any character from _invalidStrings. For example,
    ''' "Arial;color:red" is rejected because of ';' and ':'.
    ''' </summary>
    Private Function IsInputValid(ByVal input As String) As Boolean
        For Each val As String In _invalidStrings
            If input.Contains(val) Then
                Return False
            End If
        Next
        Return True
    End Function

    Private tagRegex As String = "<\w+(\s+\w+\s*=\s*[\w|" + ControlChars.Quote + "|']+)*\s*>"
    ''' <summary>
    ''' Finds a tag named tagName that wraps the whole html, looking through outer wrappers. The
    ''' first opening tag must be paired with the last closing tag; if names differ, or parsing
    ''' fails, the result is Nothing. Example: "&lt;b&gt;&lt;span
    ''' style='x'&gt;t&lt;/span&gt;&lt;/b&gt;" with "span" strips "&lt;b&gt;" and "&lt;/b&gt;",
    ''' recurses on "&lt;span style='x'&gt;t&lt;/span&gt;", and returns the span tag.
    ''' </summary>
    Private Function GetTag(ByVal tagName As String, ByVal html As String) As Parser.Tag
        'Find the first tag
        Dim tagEndIndex As Integer = html.IndexOf(">")
        Dim firstTag As String = ""
        ' A '>' at index 0 or 1 cannot close a named tag, and plain text without '>' has no tag,
        ' so both give Nothing; an empty string gives Nothing too.
        If tagEndIndex > 1 Then
            firstTag = html.Substring(0, tagEndIndex + 1)
        Else
            Return Nothing
        End If

        Dim theTag As Parser.Tag = Nothing
        Try
            Dim aspxParser As New Parser.ASPXParser
            aspxParser.Parse(firstTag)
            ' Only the opening tag is parsed; any parse error leaves theTag Nothing, and a tag
            ' whose type is not BeginAndEndTag also ends the search.
            theTag = CType(aspxParser.GetRoot, Parser.Tag).ChildTags.LastTag
        Catch
        End Try
        If theTag Is Nothing OrElse Not theTag.TagType = Parser.TagType.BeginAndEndTag Then Return Nothing

        ' The last "</...>" in the string is taken as the candidate closing tag; a "</" at
        ' position 0 is not considered, leaving the name empty so no match is possible.
        Dim lastEndTag As String = ""
        Dim lastEndTagName As String = ""
        'get the last end tag
        If html.LastIndexOf("</") > 0 Then
            lastEndTag = html.Substring(html.LastIndexOf("</"), html.Length - html.LastIndexOf("</"))
            lastEndTagName = lastEndTag.Replace("</", "").Replace(">", "").Trim()
        End If


        ' Inner content is searched only while the outermost tag names match; mixed content such
        ' as "<b>x</b>y" stops the search.
        If Not theTag Is Nothing AndAlso theTag.Name = lastEndTagName Then
            If theTag.Name = tagName Then
                Return theTag
            Else
                'Recursively process the inner tag
                html = html.Remove(0, firstTag.Length)
                html = html.Remove(html.Length - lastEndTag.Length, lastEndTag.Length)
                Return GetTag(tagName, html)
            End If
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Reads one CSS property from the style attribute of the wrapping tag GetTag finds. Returns ""
    ''' when there is no such tag, no style attribute, or no such property. Example: tag "span",
    ''' property "font-size", html "&lt;span style='font-size:10pt'&gt;a&lt;/span&gt;" gives "10pt".
    ''' </summary>
    Private Function GetStyleSubAttributeFromHTML(ByVal tagName As String, ByVal subAttrName As String, ByVal html As String) As String
        Dim css As System.Web.UI.CssStyleCollection = Global.GalvaVik.CSharpUtilities.CssStyleTools.Create()
        Dim theTag As Parser.Tag = GetTag(tagName, html)

        If theTag Is Nothing Then Return ""
        Dim styleAts As String = theTag.GetAttribute("style")
        If Not styleAts = "" Then
            Dim css2 As System.Web.UI.CssStyleCollection = Global.GalvaVik.CSharpUtilities.CssStyleTools.Create()
            css2.Value = styleAts
            Dim value As String = css2(subAttrName)
            If value Is Nothing Then
                Return ""
            Else
                Return value
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Wraps the cell's style in a synthetic empty span so the same HTML path reads it. Example:
    ''' style "font-weight:bold" becomes &lt;span style="font-weight:bold"&gt;&lt;/span&gt; and
    ''' "font-weight" returns "bold". An empty style yields "".
    ''' </summary>
    Private Function GetStyleSubAttributeFromCell(ByVal subAttrName As String) As String
        If _cell Is Nothing Then Return ""
        Dim styleAttr As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim html As String = "<span style=" + ControlChars.Quote + styleAttr + ControlChars.Quote + "></span>"
        Return GetStyleSubAttributeFromHTML("span", subAttrName, html)
    End Function

    'hacks to get the border width value
    Private Function GetBorderWidthFromCell() As String
        ' Gives a single border width only when all four sides agree. For example, top, bottom,
        ' left and right all "1px" give "1px"; top "1px" with bottom "2px" gives "".
        If _cell Is Nothing Then Return ""
        Dim styleAttr As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim html As String = "<span style=" + ControlChars.Quote + styleAttr + ControlChars.Quote + "></span>"
        Dim borderWidth As String = GetStyleSubAttributeFromHTML("span", "border-top-width", html)

        Dim borderWidthB As String = GetStyleSubAttributeFromHTML("span", "border-bottom-width", html)
        Dim borderWidthL As String = GetStyleSubAttributeFromHTML("span", "border-left-width", html)
        Dim borderWidthR As String = GetStyleSubAttributeFromHTML("span", "border-right-width", html)
        If borderWidth = borderWidthB AndAlso borderWidth = borderWidthL AndAlso borderWidth = borderWidthR Then
            Return borderWidth
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Removes a wrapping tag from the selection and reports whether the selected text actually
    ''' changed; nothing changes when the selection is not wrapped in that tag.
    ''' </summary>
    Private Function RemoveTagFromSelectedText(ByVal tagName As String) As Boolean
        Dim oldVal As String = editor.SelectedView.SelectedText
        Dim modifiedHtml As String = RemoveTag(tagName, editor.SelectedView.SelectedText)
        ReplaceSelection(modifiedHtml)
        Dim newVal As String = editor.SelectedView.SelectedText
        Return Not oldVal = newVal
    End Function

    'Recursively removes everything surrounded by the specified tag from the html
    Private Function RemoveTag(ByVal tagName As String, ByVal html As String) As String
        'Find the first tag
        Dim tagEndIndex As Integer = html.IndexOf(">")
        Dim firstTag As String = ""
        ' Text without a usable first tag is returned unchanged. Example: "<i><b>x</b></i>" with
        ' "b" keeps "<i>" and "</i>", recurses on "<b>x</b>", strips it to "x", and returns
        ' "<i>x</i>".
        If tagEndIndex > 1 Then
            firstTag = html.Substring(0, tagEndIndex + 1)
        Else
            Return html
        End If

        Dim theTag As Parser.Tag = Nothing
        Dim aspxParser As New Parser.ASPXParser
        Try
            aspxParser.Parse(firstTag)
            theTag = CType(aspxParser.GetRoot, Parser.Tag).ChildTags.LastTag
        Catch
        End Try

        Dim lastEndTag As String = ""
        Dim lastEndTagName As String = ""
        'next get the last end tag
        If html.LastIndexOf("</") > 0 Then
            lastEndTag = html.Substring(html.LastIndexOf("</"), html.Length - html.LastIndexOf("</"))
            lastEndTagName = lastEndTag.Replace("</", "").Replace(">", "").Trim()
        End If

        'if we found only two tags and they are the two tags that we are looking for
        'then it's a string wrapped in matching <b>...</b> begin/end tags.
        If Not theTag Is Nothing AndAlso theTag.Name = lastEndTagName Then
            ' Only the matching wrapper is dropped; the content between its tags is kept. Outer
            ' wrappers of other names are re-attached around the recursive result.
            If theTag.Name = tagName Then
                html = html.Remove(0, firstTag.Length)
                html = html.Remove(html.Length - lastEndTag.Length, lastEndTag.Length)
                Return html
            Else
                'Recursively process the inner tag
                html = html.Remove(0, firstTag.Length)
                html = html.Remove(html.Length - lastEndTag.Length, lastEndTag.Length)
                Return firstTag + RemoveTag(tagName, html) + lastEndTag
            End If
        End If

        'otherwise, just return the html
        Return html
    End Function

    'Updates the style attribute from the current viewSettings selection
    Public Function UpdateStyleAttributeToSelection(ByVal prefix As String, ByVal postfix As String) As Boolean
        ' Rewrites the selected markup through UpdateSpanStyleAttribute and reports whether it
        ' changed. Selection edits go into the editor's own text undo history rather than the
        ' style stacks.
        Dim oldVal As String = editor.SelectedView.SelectedText
        ReplaceSelection(UpdateSpanStyleAttribute(prefix, postfix, editor.SelectedView.SelectedText))
        Dim newVal As String = editor.SelectedView.SelectedText
        Return Not oldVal = newVal
    End Function

    ''' <summary>
    ''' Style-only history for the cell, filled with UndoRedoBuffer entries; both stacks are cleared
    ''' whenever SetCell loads another cell.
    ''' </summary>
    Private _undoStack As New Stack
    Private _redoStack As New Stack

    ''' <summary>
    ''' Sets or removes one CSS property in the cell's style attribute by routing it through a
    ''' synthetic span. Example: empty style, "font-size", "12pt" builds &lt;span
    ''' style="font-size:12pt"&gt;&lt;/span&gt;, and stripping the wrapper leaves "font-size:12pt".
    ''' Returns False when the style is unchanged, in which case no undo entry is made.
    ''' </summary>
    Public Function UpdateUndoRedoAndStyleAttributeOnCell(ByVal prefix As String, ByVal postfix As String, Optional ByVal updateUndoRedoBuffer As Boolean = True) As Boolean

        Dim styleAttr As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim html As String = ""
        If styleAttr <> "" Then
            html = "<span style=" + ControlChars.Quote + styleAttr + ControlChars.Quote + "></span>"
        End If
        Dim newHtml As String = UpdateSpanStyleAttribute(prefix, postfix, html)
        ' Stripping the exact wrapper text recovers the bare style. If the span was dropped
        ' because its style became empty, nothing is left and UpdateStyleAttributeOnCell removes
        ' the attribute.
        Dim newStyle As String = newHtml.Replace("<span style=" + ControlChars.Quote, "").Replace(ControlChars.Quote + "></span>", "")
        Dim retVal As Boolean = UpdateStyleAttributeOnCell(newStyle)
        If retVal Then
            If updateUndoRedoBuffer Then
                ' The entry stores the style before the change and the editor's current counts, so
                ' a later Undo can tell whether any text edit happened since. The redo lock keeps
                ' older text redos from being offered.
                Dim buff As New UndoRedoBuffer(styleAttr, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
                _redoStack.Clear()
                _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
                _undoStack.Push(buff)
            End If
            Return True
        End If
        Return False
    End Function


    'wrapper so that we can call UpdateUndoRedoAndStyleAttributeOnCell recursivly
    Public Function UpdateUndoRedoAndStyleAttributeOnCell(ByVal prefix() As String, ByVal postfix() As String, Optional ByVal updateUndoRedoBuffer As Boolean = True) As Boolean
        ' Applies several property changes as one undoable step: each pair runs without its own
        ' undo entry, then a single entry holding the style captured before the first change is
        ' pushed. The postfix array must be at least as long as prefix.
        Dim styleAttr As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim retVal As Boolean = False
        For i As Integer = 0 To prefix.Length - 1
            ' The non-short-circuit Or makes every pair run even after one has already changed the
            ' style.
            retVal = retVal Or UpdateUndoRedoAndStyleAttributeOnCell(prefix(i), postfix(i), False)
        Next
        If retVal Then
            If updateUndoRedoBuffer Then
                Dim buff As New UndoRedoBuffer(styleAttr, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
                _redoStack.Clear()
                _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
                _undoStack.Push(buff)
            End If
            Return True
        End If
        Return False
    End Function
    'sets the style attribute of the current cell.  Returns true if the
    'style attribute was changed, false otherwise
    Public Function UpdateStyleAttributeOnCell(ByVal style As String) As Boolean
        ' The only writer of the style attribute for cell-level edits and for Undo and Redo. An
        ' empty style removes the attribute rather than storing "", and the result is True only
        ' when the value differed.
        Dim oldStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        If Not oldStyle = style Then
            If style = "" Then
                AttributeType.RemoveAttribute(_attributes, "style")
            Else
                AttributeType.AddOrUpdateAttribute(_attributes, "style", style)
            End If
            Return True
        End If
        Return False
    End Function
    'Updates the style attribute of a <span style=..> tag and returns the new html
    Public Function UpdateSpanStyleAttribute(ByVal prefix As String, ByVal postfix As String, ByVal html As String) As String
        ' Sets prefix:postfix on the outermost span in html, or removes the property when postfix
        ' is "". With no span and a value, the whole html is wrapped in a new span; with no span
        ' and no value, html comes back unchanged.
        Dim tagName As String = "span"

        'If there is no such tag in the current html string, then simply append
        If GetTag("span", html) Is Nothing AndAlso Not postfix = "" Then
            ' Example: prefix "color", postfix "red", html "abc" gives <span
            ' style="color:red">abc</span>.
            html = "<span style=" & ControlChars.Quote & prefix & ":" & postfix & ControlChars.Quote & ">" & html & "</span>"
        Else

            'Find the first tag
            Dim tagEndIndex As Integer = html.IndexOf(">")
            Dim firstTag As String = ""
            ' Reached with an empty string when removing a property from a cell with no style;
            ' html comes back unchanged, so the caller sees no change.
            If tagEndIndex > 1 Then
                firstTag = html.Substring(0, tagEndIndex + 1)
            Else
                Return html
            End If

            Dim parentTag As Parser.Tag = Nothing
            Dim aspxParser As New Parser.ASPXParser
            Try
                aspxParser.Parse(firstTag)
                parentTag = CType(aspxParser.GetRoot, Parser.Tag).ChildTags.LastTag
            Catch
            End Try

            Dim lastEndTag As String = ""
            Dim lastEndTagName As String = ""
            'next get the last end tag
            If html.LastIndexOf("</") > 0 Then
                lastEndTag = html.Substring(html.LastIndexOf("</"), html.Length - html.LastIndexOf("</"))
                lastEndTagName = lastEndTag.Replace("</", "").Replace(">", "").Trim()
            End If

            'if we found only two tags and they are the two tags that we are looking for 
            'then it's a string wrapped in matching <b>...</b> begin/end tags.
            If Not parentTag Is Nothing AndAlso parentTag.Name = lastEndTagName Then
                If parentTag.Name = tagName Then
                    Dim extCss As System.Web.UI.CssStyleCollection = Global.GalvaVik.CSharpUtilities.CssStyleTools.Create()
                    Dim valHasSemiColonAtTheEnd As Boolean = False
                    Dim oldV As String = parentTag.GetAttribute("style")
                    ' A style that already ended with ';' keeps its trailing semicolon after the
                    ' edit; otherwise any trailing ';' left by the collection is trimmed below, so
                    ' the original ending is preserved.
                    If Not oldV = "" AndAlso oldV(oldV.Length - 1) = Chr(59) Then
                        valHasSemiColonAtTheEnd = True
                    End If
                    ' Mono's CssStyleCollection.Add appends to the text as it stands: end it with ';'.
                    extCss.Value = If(oldV = "" OrElse valHasSemiColonAtTheEnd, oldV, oldV & ";")
                    If postfix = "" Then
                        extCss.Remove(prefix)
                    Else
                        extCss.Add(prefix, postfix)
                    End If

                    ' A span whose last style property was removed loses its style attribute; it
                    ' is then kept only if other attributes remain.
                    If extCss.Value = "" Then
                        parentTag.RemoveAttribute("style")
                    Else
                        If Not valHasSemiColonAtTheEnd Then
                            extCss.Value = extCss.Value.TrimEnd(";")
                        End If

                        parentTag.UpdateAttribute("style", extCss.Value)
                    End If

                    ' A span that still has attributes is reprinted from the parser in place of
                    ' the original opening tag, keeping the rest of html; a span with no
                    ' attributes is dropped together with its closing tag.
                    If parentTag.Attributes.Count > 0 Then
                        html = html.Remove(0, firstTag.Length)
                        html = aspxParser.PrintWithoutTrim + html
                    Else
                        html = html.Remove(0, firstTag.Length)
                        html = html.Remove(html.Length - lastEndTag.Length, lastEndTag.Length)
                    End If

                    Return html
                Else
                    'Recursively process the inner tag
                    html = html.Remove(0, firstTag.Length)
                    html = html.Remove(html.Length - lastEndTag.Length, lastEndTag.Length)
                    ' Outer wrappers of other names are kept as written and the span inside them
                    ' is updated recursively.
                    Return firstTag + UpdateSpanStyleAttribute(prefix, postfix, html) + lastEndTag
                End If
            End If
        End If

        Return html

    End Function

    ''' <summary>
    ''' Surrounds the selection with the given markup; since the text always grows, callers treat it
    ''' as a successful change.
    ''' </summary>
    Public Sub WrapSelectedText(ByVal wrapOpenText As String, ByVal wrapCloseText As String)
        Dim selectedText As String = editor.SelectedView.SelectedText
        ReplaceSelection(wrapOpenText + selectedText + wrapCloseText)
    End Sub

    Public Sub ReplaceSelection(ByVal newVal As String)
        ' An unchanged replacement is skipped so no text undo entry or change event is produced.
        If newVal = editor.SelectedView.SelectedText Then Return
        Dim range As ActiproSoftware.SyntaxEditor.TextRange = editor.SelectedView.Selection.TextRange
        Dim offset As Integer = range.FirstOffset
        Dim length As Integer = range.Length
        ' The replacement is reselected afterwards so callers can compare before/after
        ' SelectedText and the toolbar describes the new markup. The flag keeps the intermediate
        ' selection events from refreshing the toolbar.
        _replacingCellContent = True
        editor.Document.ReplaceText(DocumentModificationType.Smart, range, newVal)
        editor.SelectedView.Selection.SelectRange(offset, newVal.Length)
        _replacingCellContent = False
    End Sub

    ''' <summary>
    ''' Loads a cell, or disables the control when given Nothing. Both style stacks are cleared
    ''' because their entries hold another cell's styles and counts from the old text. The text is
    ''' trimmed before it becomes the baseline, so surrounding whitespace alone does not count as a
    ''' change.
    ''' </summary>
    Public Sub SetCell(ByVal cell As GridCell)
        _cell = cell
        _undoStack.Clear()
        _redoStack.Clear()
        If cell Is Nothing Then
            Me.Enabled = False
            editor.Text = ""
            _prevCellValue = ""
            _attributes = Nothing
        Else
            editor.Text = cell.StringValue.Trim()
            _attributes = cell.Attributes
            _prevStyle = AttributeType.GetAttributeValue(_attributes, "style")
            Me.Enabled = True
            _prevCellValue = editor.Text
        End If
        UpdateToolbarState()
    End Sub

    ''' <summary>
    ''' Shadows the control's Text to read and write the editor's content; setting it also refreshes
    ''' the toolbar. It does not move the HasChanges baseline.
    ''' </summary>
    Public Shadows Property Text() As String
        Get
            Return editor.Text
        End Get
        Set(ByVal value As String)
            editor.Text = value
            UpdateToolbarState()
        End Set
    End Property

    Public ReadOnly Property SelectedText() As String
        Get
            Return editor.SelectedView.SelectedText
        End Get
    End Property

    Public Property ScrollBarType() As ActiproSoftware.SyntaxEditor.ScrollBarType
        Get
            Return editor.ScrollBarType
        End Get
        Set(ByVal value As ActiproSoftware.SyntaxEditor.ScrollBarType)
            editor.ScrollBarType = value
        End Set
    End Property

    Public ReadOnly Property CanPaste() As Boolean
        Get
            Return editor.SelectedView.CanPaste
        End Get
    End Property

    ''' <summary>
    ''' Does nothing without a cell. Layout is suspended while every indicator is rewritten, and the
    ''' undo/redo refresh is raised at the end.
    ''' </summary>
    Public Sub UpdateToolbarState()
        If _cell Is Nothing Then
            Return
        End If
        _isUpdatingToolBarState = True
        Me.SuspendLayout()
        If _attributes Is Nothing Then
            cellAttributesTextLb.Text = ""
        Else
            Dim tooltip As String = ""
            ' The label shows the attribute list as an opening tag: th for header rows, td
            ' otherwise. Example: style "color:red;width:5px" is shown as <td style="color: red;
            ' width: 5px" >.
            If _cell.Grid.GetRowSection(_cell.Row) = RowSectionType.HeaderSection Then
                tooltip = "<th "
            Else
                tooltip = "<td "
            End If

            For Each att As AttributeType In _attributes
                tooltip += att.Name + "=" + ControlChars.Quote + att.AttributeValue.Replace(":", ": ").Replace(";", ";  ") + ControlChars.Quote + " "
            Next
            tooltip += ">"
            cellAttributesTextLb.Text = tooltip
        End If
        cellAttrTooltips.SetToolTip(cellAttributesTextLb, cellAttributesTextLb.Text)

        'Check if we should reflect formats at the cell level or selection level
        Dim curSelection As String = editor.SelectedView.SelectedText
        ' Bold, italic, underline, font and size describe the cell style when nothing is selected,
        ' and the selected markup otherwise.
        If curSelection.Length = 0 Then 'If selection is empty then just look at the cell level attributes
            boldBtn.Checked = GetStyleSubAttributeFromCell("font-weight").ToLower().Trim() = "bold"
            italicBtn.Checked = GetStyleSubAttributeFromCell("font-style").ToLower().Trim() = "italic"
            underlineBtn.Checked = GetStyleSubAttributeFromCell("text-decoration").ToLower().Trim() = "underline"

            Dim currentFontName As String = GetStyleSubAttributeFromCell("font-family")
            If currentFontName = "" Then
                fontFaceCB.Text = "Default font type"
            Else
                fontFaceCB.Text = currentFontName
            End If

            Dim currentFontSize As String = GetStyleSubAttributeFromCell("font-size")
            If currentFontSize = "" Then
                fontSizeCB.Text = "Default font size"
            Else
                fontSizeCB.Text = currentFontSize
            End If
        Else
            ' With a selection, a button shows as checked only when GetTag finds that tag wrapping
            ' the whole selection, possibly inside other wrappers.
            boldBtn.Checked = Not GetTag("b", curSelection) Is Nothing
            italicBtn.Checked = Not GetTag("i", curSelection) Is Nothing
            underlineBtn.Checked = Not GetTag("u", curSelection) Is Nothing

            Dim currentFontName As String = GetStyleSubAttributeFromHTML("span", "font-family", curSelection)
            If currentFontName = "" Then
                fontFaceCB.Text = "Default font type"
            Else
                fontFaceCB.Text = currentFontName
            End If

            Dim currentFontSize As String = GetStyleSubAttributeFromHTML("span", "font-size", curSelection)
            If currentFontSize = "" Then
                fontSizeCB.Text = "Default font size"
            Else
                fontSizeCB.Text = currentFontSize
            End If
        End If

        'for now just look at the actual cell
        Dim currentWidth As String = GetStyleSubAttributeFromCell("width")
        If currentWidth = "" Then
            widthCB.Text = "Default width"
        Else
            widthCB.Text = currentWidth
        End If

        ' The border button starts with its resource image and takes the image of the first
        ' drop-down menu item whose Tag equals the cell's border-width, ignoring case and spaces.
        ' Example: "1px solid" would match a Tag of "1PX SOLID".
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(CellEditor))
        Dim currentBorderWidth As String = GetStyleSubAttributeFromCell("border-width")
        borderBtn.Image = CType(resources.GetObject("borderBtn.Image"), System.Drawing.Image)
        For Each item As ToolStripItem In borderBtn.DropDownItems
            If item.GetType Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                Dim btnTag As String = ""
                If Not (item.Tag Is Nothing) Then
                    btnTag = item.Tag.ToString()
                End If
                If currentBorderWidth.ToLower().Replace(" ", "") = btnTag.ToLower().Replace(" ", "") Then

                    borderBtn.Image = item.Image
                    Exit For
                End If
            End If
        Next

        ' Alignment states come from the attribute list through Utils, not from the selection.
        leftJustifyBtn.Checked = Utils.GetTextAlignment(_attributes) = TextAlignmentType.Left
        centerJustifyBtn.Checked = Utils.GetTextAlignment(_attributes) = TextAlignmentType.Center
        rightJustifyBtn.Checked = Utils.GetTextAlignment(_attributes) = TextAlignmentType.Right
        justifyJustifyBtn.Checked = Utils.GetTextAlignment(_attributes) = TextAlignmentType.Justify

        topJustifyBtn.Checked = Utils.GetVerticalAlignment(_attributes) = VerticalAlignmentType.Top
        middleJustifyBtn.Checked = Utils.GetVerticalAlignment(_attributes) = VerticalAlignmentType.Middle
        bottomJustifyBtn.Checked = Utils.GetVerticalAlignment(_attributes) = VerticalAlignmentType.Bottom


        Me.ResumeLayout()
        RaiseEvent RequireUndoRedoButtonChange()

        _isUpdatingToolBarState = False
    End Sub


    ''' <summary>
    ''' The undo entry is built before the alignment is applied so it holds the prior style, and is
    ''' pushed only if Utils reports a change. Undo restores only the style attribute recorded in
    ''' the entry.
    ''' </summary>
    Private Sub leftJustifyBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles leftJustifyBtn.Click
        Dim oldStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim buff As New UndoRedoBuffer(oldStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
        If Utils.SetTextAlignment(_attributes, TextAlignmentType.Left) Then
            _redoStack.Clear()
            _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
            _undoStack.Push(buff)
            UpdateToolbarState()
        End If
        editor.Focus()
    End Sub

    ''' <summary>
    ''' Same undo pattern as left alignment, for right alignment.
    ''' </summary>
    Private Sub rightJustifyBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rightJustifyBtn.Click
        Dim oldStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim buff As New UndoRedoBuffer(oldStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
        If Utils.SetTextAlignment(_attributes, TextAlignmentType.Right) Then
            _redoStack.Clear()
            _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
            _undoStack.Push(buff)
            UpdateToolbarState()
        End If
        editor.Focus()
    End Sub

    ''' <summary>
    ''' Same undo pattern as left alignment, for centering.
    ''' </summary>
    Private Sub centerJustifyBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles centerJustifyBtn.Click
        Dim oldStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim buff As New UndoRedoBuffer(oldStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
        If Utils.SetTextAlignment(_attributes, TextAlignmentType.Center) Then
            _redoStack.Clear()
            _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
            _undoStack.Push(buff)
            UpdateToolbarState()
        End If
        editor.Focus()
    End Sub

    ''' <summary>
    ''' Same undo pattern as left alignment, for full justification.
    ''' </summary>
    Private Sub justifyJustifyBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles justifyJustifyBtn.Click
        Dim oldStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim buff As New UndoRedoBuffer(oldStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
        If Utils.SetTextAlignment(_attributes, TextAlignmentType.Justify) Then
            _redoStack.Clear()
            _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
            _undoStack.Push(buff)
            UpdateToolbarState()
        End If
        editor.Focus()
    End Sub

    ''' <summary>
    ''' Vertical alignment follows the same pattern, through Utils.SetVerticalAlignment.
    ''' </summary>
    Private Sub topJustifyBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles topJustifyBtn.Click
        Dim oldStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim buff As New UndoRedoBuffer(oldStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
        If Utils.SetVerticalAlignment(_attributes, VerticalAlignmentType.Top) Then
            _redoStack.Clear()
            _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
            _undoStack.Push(buff)
            UpdateToolbarState()
        End If
        editor.Focus()
    End Sub

    ''' <summary>
    ''' Same pattern as top alignment, for middle.
    ''' </summary>
    Private Sub middleJustifyBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles middleJustifyBtn.Click
        Dim oldStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim buff As New UndoRedoBuffer(oldStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
        If Utils.SetVerticalAlignment(_attributes, VerticalAlignmentType.Middle) Then
            _redoStack.Clear()
            _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
            _undoStack.Push(buff)
            UpdateToolbarState()
        End If
        editor.Focus()
    End Sub

    ''' <summary>
    ''' Same pattern as top alignment, for bottom.
    ''' </summary>
    Private Sub bottomJustifyBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bottomJustifyBtn.Click
        Dim oldStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim buff As New UndoRedoBuffer(oldStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
        If Utils.SetVerticalAlignment(_attributes, VerticalAlignmentType.Bottom) Then
            _redoStack.Clear()
            _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
            _undoStack.Push(buff)
            UpdateToolbarState()
        End If
        editor.Focus()
    End Sub

    ''' <summary>
    ''' List picks follow the same cell-or-selection rule as Enter in the font box but skip
    ''' IsInputValid, since the value comes from the list.
    ''' </summary>
    Private Sub fontFaceCB_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles fontFaceCB.SelectedIndexChanged
        If Not _isUpdatingToolBarState Then
            Dim changeSuccessful As Boolean
            Dim sel As String = editor.SelectedView.SelectedText
            Dim font As String = fontFaceCB.Text
            If font = "Default font type" Then
                font = ""
            End If
            If sel.Length = 0 Then
                changeSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("font-family", font)
            Else
                changeSuccessful = UpdateStyleAttributeToSelection("font-family", font)
            End If
            If changeSuccessful Then
                UpdateToolbarState()
            End If
            editor.Focus()
        End If
    End Sub


    ''' <summary>
    ''' List picks use the item text as it stands; only the Enter path passes the size through
    ''' Utils.AppendUnitForInteger with "pt".
    ''' </summary>
    Private Sub fontSizeCB_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles fontSizeCB.SelectedIndexChanged
        If Not _isUpdatingToolBarState Then
            Dim changeSuccessful As Boolean
            Dim sel As String = editor.SelectedView.SelectedText
            Dim fontSize As String = fontSizeCB.Text
            If fontSize = "Default font size" Then
                fontSize = ""
            End If
            If sel.Length = 0 Then
                changeSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("font-size", fontSize)
            Else
                changeSuccessful = UpdateStyleAttributeToSelection("font-size", fontSize)
            End If
            If changeSuccessful Then
                UpdateToolbarState()
            End If
            editor.Focus()
        End If
    End Sub

    ''' <summary>
    ''' List picks are applied as they stand; only the Enter path passes the width through
    ''' Utils.AppendUnitForInteger with "px".
    ''' </summary>
    Private Sub widthCB_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles widthCB.SelectedIndexChanged
        If Not _isUpdatingToolBarState Then
            Dim changeSuccessful As Boolean
            Dim curSelection As String = editor.SelectedView.SelectedText
            Dim newWidth As String = widthCB.Text
            If newWidth = "Default width" Then
                newWidth = ""
            End If
            'even if the curSelection is not empty, we still set the width attribute
            'at the cell level as width is not a wrapping style
            changeSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("width", newWidth)
            If changeSuccessful Then
                UpdateToolbarState()
            End If
            editor.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Toggles against the button's current checked state. With no selection it adds or removes
    ''' font-weight on the cell; with a selection it adds or removes a &lt;b&gt; wrapper in the
    ''' text.
    ''' </summary>
    Private Sub boldBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles boldBtn.Click
        Dim curSelection As String = editor.SelectedView.SelectedText
        Dim bSuccessful As Boolean
        If curSelection.Length = 0 Then
            If boldBtn.Checked Then
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("font-weight", "")
            Else
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("font-weight", "bold")
            End If
        Else
            ' Removing works only when a <b> wraps the whole selection; text bolded only in part
            ' stays checked off, so the click wraps it again.
            If boldBtn.Checked Then
                bSuccessful = RemoveTagFromSelectedText("b")
            Else
                WrapSelectedText("<b>", "</b>")
                bSuccessful = True
            End If
        End If
        If bSuccessful Then
            UpdateToolbarState()
        End If

        editor.Focus()
    End Sub

    ''' <summary>
    ''' Same toggle as bold, using font-style and the &lt;i&gt; tag.
    ''' </summary>
    Private Sub italicBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles italicBtn.Click
        Dim curSelection As String = editor.SelectedView.SelectedText
        Dim bSuccessful As Boolean
        If curSelection.Length = 0 Then
            If italicBtn.Checked Then
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("font-style", "")
            Else
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("font-style", "italic")
            End If
        Else
            If italicBtn.Checked Then
                bSuccessful = RemoveTagFromSelectedText("i")
            Else
                WrapSelectedText("<i>", "</i>")
                bSuccessful = True
            End If
        End If
        If bSuccessful Then
            UpdateToolbarState()
        End If
        editor.Focus()

    End Sub

    ''' <summary>
    ''' Same toggle as bold, using text-decoration and the &lt;u&gt; tag.
    ''' </summary>
    Private Sub underlineBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles underlineBtn.Click
        Dim curSelection As String = editor.SelectedView.SelectedText
        Dim bSuccessful As Boolean
        If curSelection.Length = 0 Then
            If underlineBtn.Checked Then
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("text-decoration", "")
            Else
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("text-decoration", "underline")
            End If
        Else
            If underlineBtn.Checked Then
                bSuccessful = RemoveTagFromSelectedText("u")
            Else
                WrapSelectedText("<u>", "</u>")
                bSuccessful = True
            End If
        End If
        If bSuccessful Then
            UpdateToolbarState()
        End If
        editor.Focus()
    End Sub

    ''' <summary>
    ''' Opens the color picker seeded with the current color of the cell or the selected span. The
    ''' picked color is stored as an HTML color string on the cell or the selection.
    ''' </summary>
    Private Sub fontColorBtn_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles fontColorBtn.ButtonClick, SetFontColorToolStripMenuItem.Click
        Dim ColorDlg As New Global.GalvaVik.CSharpUtilities.ColorPickerDialog
        ColorDlg.FullOpen = False
        ColorDlg.Title = "Font Color"
        Dim htmlColor As String = ""
        If SelectedText.Length = 0 Then
            htmlColor = GetStyleSubAttributeFromCell("color")
        Else
            htmlColor = GetStyleSubAttributeFromHTML("span", "color", editor.SelectedView.SelectedText)
        End If

        ' Sixteen custom color slots are read from the application settings under indexed keys;
        ' unset slots get a fixed default, and stored text must convert to an Int32.
        Dim arrColorTexts(15) As String
        Dim arrColors(15) As Integer

        Dim colorText As String
        For i As Integer = 0 To 15
            colorText = AppInfoSettings.Current.GetOptionString("font_color_" & i, Nothing, "", DeviceSizeEnum.Large)
            If colorText = "" Then
                arrColors(i) = &HFFFFFF
            Else
                arrColors(i) = Convert.ToInt32(colorText)
            End If
        Next

        ColorDlg.CustomColors = arrColors
        Dim cColor As New Color
        ' A color string that ColorTranslator cannot parse is ignored and the dialog opens with
        ' its default color.
        Try
            If Not htmlColor = "" Then
                cColor = System.Drawing.ColorTranslator.FromHtml(htmlColor)
                ColorDlg.Color = cColor
            End If
        Catch ex As Exception

        End Try
        If ColorDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim newColor As String = System.Drawing.ColorTranslator.ToHtml(ColorDlg.Color)
            Dim bSuccessful As Boolean
            Dim curSelection As String = editor.SelectedView.SelectedText
            If curSelection.Length = 0 Then
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("color", newColor)
            Else
                bSuccessful = UpdateStyleAttributeToSelection("color", newColor)
            End If
            If bSuccessful Then
                UpdateToolbarState()
            End If
        End If

        ' Custom colors are written back and settings saved whether or not the dialog was
        ' confirmed, so slots edited in the dialog persist either way.
        For i As Integer = 0 To 15
            AppInfoSettings.Current.SetOptionValue("font_color_" & i, ColorDlg.CustomColors(i), Nothing, DeviceSizeEnum.Large)
        Next
        AppInfoSettings.Current.SaveAppSettings()
        editor.Focus()
    End Sub


    ''' <summary>
    ''' Same flow as the font color button, for background-color, with its own set of saved custom
    ''' colors.
    ''' </summary>
    Private Sub backColorBtn_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles backColorBtn.ButtonClick, SetBackgroundColorToolStripMenuItem.Click
        Dim ColorDlg As New Global.GalvaVik.CSharpUtilities.ColorPickerDialog
        ColorDlg.FullOpen = False
        ColorDlg.Title = "Background Color"

        Dim htmlColor As String = ""
        If SelectedText.Length = 0 Then
            htmlColor = GetStyleSubAttributeFromCell("background-color")
        Else
            htmlColor = GetStyleSubAttributeFromHTML("span", "background-color", editor.SelectedView.SelectedText)
        End If

        Dim arrColorTexts(15) As String
        Dim arrColors(15) As Integer

        Dim colorText As String
        For i As Integer = 0 To 15
            colorText = AppInfoSettings.Current.GetOptionString("background_color_" & i, Nothing, "", DeviceSizeEnum.Large)
            If colorText = "" Then
                arrColors(i) = &HFFFFFF
            Else
                arrColors(i) = Convert.ToInt32(colorText)
            End If
        Next

        ColorDlg.CustomColors = arrColors
        Dim cColor As New Color
        Try
            If Not htmlColor = "" Then
                cColor = System.Drawing.ColorTranslator.FromHtml(htmlColor)
                ColorDlg.Color = cColor
            End If
        Catch ex As Exception

        End Try
        If ColorDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim newColor As String = System.Drawing.ColorTranslator.ToHtml(ColorDlg.Color)
            Dim bSuccessful As Boolean
            Dim curSelection As String = editor.SelectedView.SelectedText
            If curSelection.Length = 0 Then
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("background-color", newColor)
            Else
                bSuccessful = UpdateStyleAttributeToSelection("background-color", newColor)
            End If
            If bSuccessful Then
                UpdateToolbarState()
            End If
        End If

        For i As Integer = 0 To 15
            AppInfoSettings.Current.SetOptionValue("background_color_" & i, ColorDlg.CustomColors(i), Nothing, DeviceSizeEnum.Large)
        Next
        AppInfoSettings.Current.SaveAppSettings()
        editor.Focus()
    End Sub

    ''' <summary>
    ''' Border color is cell-level only: with a selection the dialog still opens, but no style is
    ''' written and the toolbar is not refreshed.
    ''' </summary>
    Private Sub borderColorBtn_ButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles borderColorBtn.ButtonClick, SetBorderColorToolStripMenuItem.Click
        Dim ColorDlg As New Global.GalvaVik.CSharpUtilities.ColorPickerDialog
        ColorDlg.FullOpen = False
        ColorDlg.Title = "Border Color"

        Dim htmlColor As String = ""
        If SelectedText.Length = 0 Then
            htmlColor = GetStyleSubAttributeFromCell("border-color")
        End If

        Dim arrColorTexts(15) As String
        Dim arrColors(15) As Integer

        Dim colorText As String
        For i As Integer = 0 To 15
            colorText = AppInfoSettings.Current.GetOptionString("border_color_" & i, Nothing, "", DeviceSizeEnum.Large)
            If colorText = "" Then
                arrColors(i) = &HFFFFFF
            Else
                arrColors(i) = Convert.ToInt32(colorText)
            End If
        Next

        ColorDlg.CustomColors = arrColors
        Dim cColor As New Color
        Try
            If Not htmlColor = "" Then
                cColor = System.Drawing.ColorTranslator.FromHtml(htmlColor)
                ColorDlg.Color = cColor
            End If
        Catch ex As Exception

        End Try
        If ColorDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim newColor As String = System.Drawing.ColorTranslator.ToHtml(ColorDlg.Color)
            Dim bSuccessful As Boolean
            Dim curSelection As String = editor.SelectedView.SelectedText
            If curSelection.Length = 0 Then
                bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("border-color", newColor)
            End If
            If bSuccessful Then
                UpdateToolbarState()
            End If
        End If

        For i As Integer = 0 To 15
            AppInfoSettings.Current.SetOptionValue("border_color_" & i, ColorDlg.CustomColors(i), Nothing, DeviceSizeEnum.Large)
        Next
        AppInfoSettings.Current.SaveAppSettings()
        editor.Focus()
    End Sub

    ''' <summary>
    ''' An empty color removes background-color from the cell or from the selected span.
    ''' </summary>
    Private Sub ResetBackColorToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ResetBackColorToolStripMenuItem.Click
        Dim newColor As String = ""
        Dim bSuccessful As Boolean

        Dim curSelection As String = editor.SelectedView.SelectedText
        If curSelection.Length = 0 Then
            bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("background-color", newColor)
        Else
            bSuccessful = UpdateStyleAttributeToSelection("background-color", newColor)
        End If
        If bSuccessful Then
            UpdateToolbarState()
        End If
    End Sub

    ''' <summary>
    ''' An empty color removes color from the cell or from the selected span.
    ''' </summary>
    Private Sub ResetFontColorToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ResetFontColorToolStripMenuItem.Click
        Dim newColor As String = ""
        Dim bSuccessful As Boolean

        Dim curSelection As String = editor.SelectedView.SelectedText
        If curSelection.Length = 0 Then
            bSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("color", newColor)
        Else
            bSuccessful = UpdateStyleAttributeToSelection("color", newColor)
        End If
        If bSuccessful Then
            UpdateToolbarState()
        End If
    End Sub


    ''' <summary>
    ''' Requires the DataGridEditor given to the two-argument constructor.
    ''' </summary>
    Private Sub btnExpandCollapse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExpandCollapse.Click
        _gridEditor.MaximizeEditor()
    End Sub

    ''' <summary>
    ''' True when the newest style entry was made at the editor's current undo count, meaning no
    ''' text edit came after it; otherwise this defers to the editor's own text undo.
    ''' </summary>
    Public ReadOnly Property CanUndo() As Boolean
        Get
            If _undoStack.Count > 0 Then
                Dim undoCount As Integer = editor.Document.UndoRedo.UndoStack.Count
                Dim redoCount As Integer = editor.Document.UndoRedo.RedoStack.Count

                Dim peekBuff As UndoRedoBuffer = CType(_undoStack.Peek, UndoRedoBuffer)
                If peekBuff.UndoCount = undoCount Then
                    Return True
                End If
                Return editor.Document.UndoRedo.CanUndo
            Else
                Return editor.Document.UndoRedo.CanUndo
            End If
        End Get
    End Property

    ''' <summary>
    ''' A style redo is offered when its saved redo count equals the editor's current one; otherwise
    ''' text redo is offered unless the redo lock still matches.
    ''' </summary>
    Public ReadOnly Property CanRedo() As Boolean
        Get
            If _redoStack.Count > 0 Then
                Dim undoCount As Integer = editor.Document.UndoRedo.UndoStack.Count
                Dim redoCount As Integer = editor.Document.UndoRedo.RedoStack.Count
                Dim peekBuff As UndoRedoBuffer = CType(_redoStack.Peek, UndoRedoBuffer)
                If peekBuff.RedoCount = redoCount Then
                    Return True
                End If
            End If
            ' Example: a style change made while the editor held 2 redo entries sets the lock to
            ' 2, so those 2 text redos stay hidden until a text edit resets the lock.
            If editor.Document.UndoRedo.RedoStack.Count = _redoBufferToLock Then
                Return False
            Else
                Return editor.Document.UndoRedo.CanRedo
            End If
        End Get
    End Property

    ''' <summary>
    ''' Example: a style change at editor undo count 3 saves an entry with UndoCount 3. Typing
    ''' raises the count to 4, so the first Undo undoes text, back to 3, and the next Undo restores
    ''' the saved style.
    ''' </summary>
    Public Sub Undo()
        _IsUndoingOrRedoing = True
        If _undoStack.Count > 0 Then
            Dim undoCount As Integer = editor.Document.UndoRedo.UndoStack.Count
            Dim redoCount As Integer = editor.Document.UndoRedo.RedoStack.Count

            Dim peekBuff As UndoRedoBuffer = CType(_undoStack.Peek, UndoRedoBuffer)
            ' The style restored here goes on the redo stack with the current counts so Redo can
            ' match them later.
            If peekBuff.UndoCount = undoCount Then
                Dim curStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
                UpdateStyleAttributeOnCell(peekBuff.Style)
                _redoStack.Push(New UndoRedoBuffer(curStyle, undoCount, redoCount))
                _undoStack.Pop()
                UpdateToolbarState()
            Else
                editor.Document.UndoRedo.Undo()
            End If

        Else
            editor.Document.UndoRedo.Undo()
        End If
        RaiseEvent RequireUndoRedoButtonChange()
        _IsUndoingOrRedoing = False
    End Sub

    ''' <summary>
    ''' The mirror of Undo: a style entry is redone only when the editor's redo count matches the
    ''' one saved with it, otherwise the editor redoes text.
    ''' </summary>
    Public Sub Redo()
        _IsUndoingOrRedoing = True
        If _redoStack.Count > 0 Then
            Dim undoCount As Integer = editor.Document.UndoRedo.UndoStack.Count
            Dim redoCount As Integer = editor.Document.UndoRedo.RedoStack.Count
            Dim peekBuff As UndoRedoBuffer = CType(_redoStack.Peek, UndoRedoBuffer)
            If peekBuff.RedoCount = redoCount Then
                Dim curStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
                UpdateStyleAttributeOnCell(peekBuff.Style)
                _undoStack.Push(New UndoRedoBuffer(curStyle, undoCount, redoCount))
                _redoStack.Pop()
                UpdateToolbarState()
            Else
                editor.Document.UndoRedo.Redo()
            End If
        Else
            editor.Document.UndoRedo.Redo()
        End If
        RaiseEvent RequireUndoRedoButtonChange()
        _IsUndoingOrRedoing = False
    End Sub


    ''' <summary>
    ''' Maps the native focused window handle to its WinForms control and asks
    ''' SharedUtils.IsParentAndChild about it and this control, so focus inside the text box or a
    ''' toolbar combo box can count as focus here.
    ''' </summary>
    Public ReadOnly Property IsFocused() As Boolean
        Get
            Dim focusPtr As IntPtr = Win32API.GetFocus()
            Dim currFocused As Control = Win32API.GetFrameworkControl(focusPtr)
            Return SharedUtils.IsParentAndChild(Me, currFocused)
        End Get
    End Property

    ''' <summary>
    ''' Clicking the button face opens the same preset menu as the arrow.
    ''' </summary>
    Private Sub borderBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles borderBtn.Click
        editor.Focus()
        borderBtn.ShowDropDown()
    End Sub

    ''' <summary>
    ''' Every preset border menu item runs through here; its Tag holds the border-width to apply.
    ''' Reset clears width and style; any other item also sets the border style to solid.
    ''' </summary>
    Private Sub borderMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles noBorderMI.Click, allBorderMI.Click, topBottomBorderMI.Click, sidesBorderMI.Click, bottomBorderMI.Click, rightBorderMI.Click, topBorderMI.Click, resetBorderMI.Click, leftBorderMI.Click, allBorder2MI.Click, topBottomBorder2MI.Click, sidesBorder2MI.Click, rightBorder2MI.Click, leftBorder2MI.Click, bottomBorder2MI.Click, topBorder2MI.Click
        Dim curStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
        Dim borderWidth As String = ""
        Dim borderStyle As String = ""
        If sender Is resetBorderMI Then 'if it's the reset button, we clear all the width and style attributes
            borderWidth = ""
            borderStyle = ""
        Else 'Otherwise, set the border width to the item's preset and the style to solid
            borderWidth = CType(sender, ToolStripMenuItem).Tag.ToString()
            borderStyle = "solid"
        End If

        ' Width and style are applied without their own undo entries, and one entry with the style
        ' captured first is pushed, so a single Undo restores both.
        Dim changeSuccessful As Boolean = UpdateUndoRedoAndStyleAttributeOnCell("border-width", borderWidth, False)
        ' Reset always records an undo step and rewrites border-style, even when the border width
        ' was already unset.
        If changeSuccessful OrElse sender Is resetBorderMI Then
            UpdateUndoRedoAndStyleAttributeOnCell("border-style", borderStyle, False)
            Dim buff As New UndoRedoBuffer(curStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
            _redoStack.Clear()
            _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
            _undoStack.Push(buff)

            UpdateToolbarState()
        End If
    End Sub

    ''' <summary>
    ''' These button clicks only move focus back to the text box; the color dialogs open from the
    ''' ButtonClick handlers.
    ''' </summary>
    Private Sub fontColorBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles fontColorBtn.Click
        editor.Focus()
    End Sub

    Private Sub backColorBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles backColorBtn.Click
        editor.Focus()
    End Sub

    Private Sub borderColorBtn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles borderColorBtn.Click
        editor.Focus()
    End Sub


    ''' <summary>
    ''' Typed widths are checked by IsInputValid, passed through Utils.AppendUnitForInteger with
    ''' "px", and always set on the cell, never on the selection.
    ''' </summary>
    Private Sub widthCB_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles widthCB.KeyDown
        If e.KeyCode = Keys.Enter Then
            If Not IsInputValid(widthCB.Text) Then
                MessageBox.Show("You have entered an invalid column width.", "Invalid column width", MessageBoxButtons.OK)
                Return
            End If
            Dim changeSuccessful As Boolean

            Dim newWidth As String = widthCB.Text
            If newWidth = "Default width" Then
                newWidth = ""
            End If
            newWidth = Utils.AppendUnitForInteger(newWidth, "px")
            changeSuccessful = UpdateUndoRedoAndStyleAttributeOnCell("width", newWidth)
            If changeSuccessful Then
                UpdateToolbarState()
            End If
            editor.Focus()
        End If
    End Sub


    ''' <summary>
    ''' Border color is cleared only at cell level, whatever is selected.
    ''' </summary>
    Private Sub ResetBorderColorToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ResetBorderColorToolStripMenuItem.Click
        Dim newColor As String = ""
        Dim bSuccessful As Boolean = UpdateUndoRedoAndStyleAttributeOnCell("border-color", newColor)

        If bSuccessful Then
            UpdateToolbarState()
        End If
    End Sub


    ''' <summary>
    ''' The dialog is seeded with the cell's current border-width. A chosen width is applied and, if
    ''' the cell has no border-style yet, solid is added, so the width is visible; both changes
    ''' share one undo entry holding the style from before.
    ''' </summary>
    Private Sub borderCustomMI_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles borderCustomMI.Click
        Dim dlg As New CustomBorderDialog
        dlg.Reinitialize(GetStyleSubAttributeFromCell("border-width"))
        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim curStyle As String = AttributeType.GetAttributeValue(_attributes, "style")
            Dim borderWidthChanged As Boolean = UpdateUndoRedoAndStyleAttributeOnCell("border-width", dlg.BorderWidth, False)
            Dim borderStyleChanged As Boolean = False
            Dim borderstyle As String = GetStyleSubAttributeFromCell("border-style")
            If borderstyle = "" Then
                borderStyleChanged = UpdateUndoRedoAndStyleAttributeOnCell("border-style", "solid", False)
            End If
            If borderWidthChanged OrElse borderStyleChanged Then
                Dim buff As New UndoRedoBuffer(curStyle, editor.Document.UndoRedo.UndoStack.Count, editor.Document.UndoRedo.RedoStack.Count)
                _redoStack.Clear()
                _redoBufferToLock = editor.Document.UndoRedo.RedoStack.Count
                _undoStack.Push(buff)
                UpdateToolbarState()
            End If
            editor.Focus()
        End If
    End Sub
End Class
