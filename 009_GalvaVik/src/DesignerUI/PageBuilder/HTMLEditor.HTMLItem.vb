' Represents one tag of the page open in the page designer. It keeps the tag's raw markup for the
' source view and a separate preview markup for the visual view. The constructor normalizes
' self-closing tags, stores the markup and then calls UpdateIDAttributes. That method either
' injects IDs and script event handlers into table cells and rows, or runs PreprocessHTMLTag to
' strip server blocks, GEN wrappers, BODY and HEAD tags and to neutralize event attributes.
' AppendLayoutHTML writes the raw markup back out, and the enclosing editor's UpdateSourceText
' uses it to fill the source pane for the item under a clicked element.
Option Strict Off
Option Explicit On

Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports BaseClasses.Utils

Namespace DesignerUI.PageBuilder

    Partial Friend Class HTMLEditor
        Implements HTMLUpdator

#Region "Class Definitions"
        Partial Friend Class HTMLItem
            Inherits HTMLEditor.BaseItem
            ''' <summary>
            ''' Names are wrapped in semicolons when searched, so "TD" cannot match inside another
            ''' name. TABLE passes the outer test in UpdateIDAttributes, but only TD, TH and TR
            ''' actually receive injected attributes.
            ''' </summary>
            Friend Const IDableTags As String = ";TD;TH;TR;TABLE;"

            Private _isStartTag As Boolean
            ''' <summary>
            ''' Raw markup as received by the constructor, after any self-closing normalization;
            ''' AppendLayoutHTML writes exactly this back to the source view.
            ''' </summary>
            Private _tagHTML As String
            Private _tagPreviewHTML As String 'The text within the tag converted into preview HTML
            ''' <summary>
            ''' The constructor sets this to an empty string after the preview is built, and
            ''' TagGENPreviewHTML exposes it read-only.
            ''' </summary>
            Private _tagGENPreviewHTML As String
            ''' <summary>
            ''' Cleared to Nothing in the constructor both before and after the markup is stored.
            ''' </summary>
            Private _attributes As Hashtable
            Friend Overrides ReadOnly Property IsStartTag() As Boolean
                Get
                    Return _isStartTag
                End Get
            End Property
            ''' <summary>
            ''' The base constructor runs first, so TagName and ID are available. _tagHTML and
            ''' _isStartTag must be set before UpdateIDAttributes runs, because that method reads
            ''' both.
            ''' </summary>
            Friend Sub New(ByVal editor As HTMLEditor, ByVal parentItem As BaseItem, ByVal ID As String, ByVal tagName As String, ByVal isStartTag As Boolean, ByVal tagHTML As String)
                MyBase.New(editor, parentItem, tagName, ID)

                _attributes = Nothing

                Dim removeGENElements As Boolean = True


                ' Tags in the semicolon-delimited TagsToConsolidate list are forced into
                ' self-closing form. For example, "<br>" has no slash and no quote, so it becomes
                ' "<br />". "<br/>" is left alone.
                If TagsToConsolidate.IndexOf(";" & tagName & ";", StringComparison.InvariantCultureIgnoreCase) >= 0 Then
                    Dim slashPos As Integer
                    Dim quotePos As Integer
                    slashPos = tagHTML.LastIndexOf("/", StringComparison.InvariantCulture)
                    quotePos = tagHTML.LastIndexOf(ControlChars.Quote.ToString(), StringComparison.InvariantCulture)

                    Dim position As Integer = tagHTML.LastIndexOf(">", StringComparison.InvariantCulture)
                    If position >= 0 Then
                        ' A slash counts as already closing the tag only if it lies after the last
                        ' quote. In '<img src="a/b.gif">', the slash at 11 is before the quote at
                        ' 17, so " /" is inserted before the ">" at 18, giving '<img src="a/b.gif"
                        ' />'.
                        If slashPos <= 0 OrElse slashPos <= quotePos Then
                            tagHTML = tagHTML.Substring(0, position) & " /" & tagHTML.Substring(position)
                        End If
                    End If
                End If
                _tagHTML = tagHTML
                ' removeGENElements is always True here, so _isStartTag is always assigned.
                If removeGENElements Then
                    _isStartTag = isStartTag
                End If

                _attributes = Nothing

                ' Empty markup returns before UpdateIDAttributes, so the preview fields stay
                ' Nothing rather than empty strings.
                If _tagHTML = "" Then
                    Return
                End If

                ' This builds _tagPreviewHTML from the stored markup. The GEN preview is reset
                ' only after the preview is built.
                UpdateIDAttributes()
                _tagGENPreviewHTML = ""
            End Sub

            ''' <summary>
            ''' Inserts "IGNORE" before the first "ATTRIBUTE=" match so the attribute name no longer
            ''' matches. For example, '&lt;td onclick="x"&gt;' becomes '&lt;td
            ''' IGNOREonclick="x"&gt;'. The insert goes at the same offset in both strings, keeping
            ''' the uppercase copy aligned with the original for later calls. Only the first
            ''' occurrence is changed, and matching is on the uppercase text, so any case is caught.
            ''' </summary>
            Private Sub DisableAttribute(ByRef HTML As String, ByRef upperHTML As String, ByVal attribute As String)
                Dim position As Integer

                position = upperHTML.IndexOf(attribute & "=", StringComparison.InvariantCulture)
                If position < 0 Then
                    Return
                End If

                upperHTML = upperHTML.Substring(0, position) & "IGNORE" & upperHTML.Substring(position)
                HTML = HTML.Substring(0, position) & "IGNORE" & HTML.Substring(position)
            End Sub

            ''' <summary>
            ''' Markup that begins with "&lt;%" is treated as a whole server block and blanked.
            ''' Otherwise each "&lt;% ... %&gt;" span is cut out and the search restarts from the
            ''' start. For example, '&lt;a href="&lt;%= x %&gt;.htm"&gt;' becomes '&lt;a
            ''' href=".htm"&gt;'. An unclosed "&lt;%" ends the loop and leaves the rest as it is.
            ''' </summary>
            Private Sub RemoveServerSideTags(ByRef HTML As String)

                If (HTML.StartsWith("<%")) Then
                    HTML = ""
                    Return
                End If


                Dim iTagStart As Integer = HTML.IndexOf("<%", StringComparison.InvariantCulture)

                While iTagStart >= 0
                    Dim iTagEnd As Integer = HTML.IndexOf("%>", iTagStart, StringComparison.InvariantCulture)
                    If iTagEnd < 0 Then
                        Exit Sub
                    End If

                    HTML = HTML.Substring(0, iTagStart) & HTML.Substring(iTagEnd + 2)

                    iTagStart = HTML.IndexOf("<%", StringComparison.InvariantCulture)
                End While
            End Sub

            ''' <summary>
            ''' Deletes every occurrence of a tag opener through its next "&gt;", in both strings at
            ''' the same offsets. For example, removing "&lt;GEN:LABEL" from '&lt;gen:label
            ''' name="x"&gt;Text&lt;/gen:label&gt;' leaves 'Text&lt;/gen:label&gt;', and a later
            ''' call for "&lt;/GEN:LABEL" leaves 'Text'. An opener with no following "&gt;" stops
            ''' the loop. Any exception is swallowed, leaving the strings as they were at that
            ''' moment.
            ''' </summary>
            Private Sub RemoveTag(ByRef HTML As String, ByRef upperHTML As String, ByVal tag As String)
                Try

                    Dim position As Integer

                    position = upperHTML.IndexOf(tag, StringComparison.InvariantCulture)

                    While position >= 0
                        Dim tagEndPosition As Integer = upperHTML.IndexOf(">", position + tag.Length, StringComparison.InvariantCulture)
                        If tagEndPosition < 0 Then Exit Sub

                        Dim postFirstPart, preFirstPart As String
                        Dim postLastPart, preLastPart As String
                        postFirstPart = "" : preFirstPart = "" : postLastPart = "" : preLastPart = ""
                        If position > 0 Then
                            postFirstPart = HTML.Substring(0, position)
                            preFirstPart = upperHTML.Substring(0, position)
                        End If
                        ' When the ">" is the last character, nothing follows it, and the tail
                        ' parts stay empty.
                        If tagEndPosition + 1 < HTML.Length Then
                            postLastPart = HTML.Substring(tagEndPosition + 1)
                            preLastPart = upperHTML.Substring(tagEndPosition + 1)
                        End If

                        upperHTML = preFirstPart & preLastPart
                        HTML = postFirstPart & postLastPart

                        ' The search restarts at the beginning of the shortened text, because
                        ' earlier offsets are no longer valid after the cut.
                        position = upperHTML.IndexOf(tag, StringComparison.InvariantCulture)
                    End While
                Catch ex As Exception

                End Try
            End Sub

            ''' <summary>
            ''' Builds a file path from the Layout attribute of the compositor named by this item's
            ''' NAME value. A "..\" prefix is replaced with the application directory. Any other
            ''' value is placed under the directory of the editor's file. For example, "Menu.xml"
            ''' for C:\Site\Page.aspx gives C:\Site\Menu.xml. Without a compositor or Layout, the
            ''' result is just that directory plus "\".
            ''' </summary>
            Friend Function GetMenuPath() As String
                Dim menuName As String = Me("NAME")
                Dim compositor As ComponentAttributeGroup = Nothing
                Dim menuPath = ""

                If Editor.ComponentBinding.IsCompositorExisting(menuName) Then
                    compositor = PagePropertiesPageUtils.GetCompositor(Editor.ComponentBinding, Me("NAME"))
                    If Not IsNothing(compositor) AndAlso compositor.IsAttributePresent("Layout") Then
                        menuPath = compositor.GetAttribute("Layout", Nothing)
                    End If
                End If

                ' The prefix check happens before slashes are converted, so only a backslash form
                ' "..\" is recognized here; "../Menus/Top.xml" takes the Else branch instead.
                If menuPath.StartsWith("..\") Then
                    menuPath = menuPath.Substring(3)
                    menuPath = SharedUtils.GetApplicationDirectory() & "\" & menuPath
                Else
                    Dim p = Editor.FullFilePath.LastIndexOf("\")
                    If p >= 0 Then
                        menuPath = Editor.FullFilePath.Substring(0, p) & "\" & menuPath
                    End If
                End If

                menuPath = menuPath.Replace("/", "\")
                Return menuPath
            End Function

            ''' <summary>
            ''' Produces the preview form of a tag. Server blocks go first, then GEN field and label
            ''' wrappers, BODY, HEAD and external LINK tags are removed, and finally event
            ''' attributes are renamed so they do not run in the preview. Each group is guarded by a
            ''' cheap substring test on the uppercase text, so most tags skip the long attribute
            ''' lists.
            ''' </summary>
            Private Function PreprocessHTMLTag(ByVal tagHTML As String) As String

                Dim upperHTML As String = tagHTML.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

                RemoveServerSideTags(tagHTML)
                ' The uppercase copy is rebuilt after server blocks are removed, because RemoveTag
                ' and DisableAttribute depend on both strings having identical offsets.
                upperHTML = tagHTML.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

                If upperHTML.IndexOf("GEN:") >= 0 Then
                    RemoveTag(tagHTML, upperHTML, "<GEN:FIELDVALUE")
                    RemoveTag(tagHTML, upperHTML, "</GEN:FIELDVALUE")
                    RemoveTag(tagHTML, upperHTML, "<GEN:LABEL")
                    RemoveTag(tagHTML, upperHTML, "</GEN:LABEL")
                End If

                If upperHTML.IndexOf("BODY") >= 0 Then
                    RemoveTag(tagHTML, upperHTML, "<BODY")
                    RemoveTag(tagHTML, upperHTML, "</BODY")
                End If

                If upperHTML.IndexOf("HEAD") >= 0 Then
                    RemoveTag(tagHTML, upperHTML, "<HEAD")
                    RemoveTag(tagHTML, upperHTML, "</HEAD")
                End If

                ' HREF is read from this item's own attributes, not from the text being processed,
                ' and only an "http:" link on a LINK tag is dropped.
                If upperHTML.IndexOf("LINK") >= 0 AndAlso TagName = "LINK" AndAlso Me("HREF").StartsWith("http:") Then
                    RemoveTag(tagHTML, upperHTML, "<LINK")
                    RemoveTag(tagHTML, upperHTML, "</LINK")
                End If

                ' GEN:, "%" and "!" tags keep their attributes untouched; only ordinary HTML tags
                ' have their handlers disabled.
                If upperHTML.IndexOf("ON") >= 0 AndAlso Not (TagName.StartsWith("GEN:") OrElse TagName.StartsWith("%") OrElse TagName.StartsWith("!")) Then

                    ' Each letter test is a prefilter. If "ONA" does not occur anywhere, none of
                    ' the attributes in that group can be present.
                    If upperHTML.IndexOf("ONA") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONABORT")
                        DisableAttribute(tagHTML, upperHTML, "ONACTIVATE")
                        DisableAttribute(tagHTML, upperHTML, "ONAFTERPRINT")
                        DisableAttribute(tagHTML, upperHTML, "ONAFTERUPDATE")
                    End If
                    If upperHTML.IndexOf("ONB") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONBEFOREACTIVATE")
                        DisableAttribute(tagHTML, upperHTML, "ONBEFORECOPY")
                        DisableAttribute(tagHTML, upperHTML, "ONBEFORECUT")
                        DisableAttribute(tagHTML, upperHTML, "ONBEFOREDEACTIVATE")
                        DisableAttribute(tagHTML, upperHTML, "ONBEFOREEDITFOCUS")
                        DisableAttribute(tagHTML, upperHTML, "ONBEFOREPASTE")
                        DisableAttribute(tagHTML, upperHTML, "ONBEFOREPRINT")
                        DisableAttribute(tagHTML, upperHTML, "ONBEFOREUNLOAD")
                        DisableAttribute(tagHTML, upperHTML, "ONBEFOREUPDATE")
                        DisableAttribute(tagHTML, upperHTML, "ONBLUR")
                        DisableAttribute(tagHTML, upperHTML, "ONBOUNCE")
                    End If
                    If upperHTML.IndexOf("ONC") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONCELLCHANGE")
                        DisableAttribute(tagHTML, upperHTML, "ONCHANGE")
                        DisableAttribute(tagHTML, upperHTML, "ONCLICK")
                        DisableAttribute(tagHTML, upperHTML, "ONCONTEXTMENU")
                        DisableAttribute(tagHTML, upperHTML, "ONCONTROLSELECT")
                        DisableAttribute(tagHTML, upperHTML, "ONCOPY")
                        DisableAttribute(tagHTML, upperHTML, "ONCUT")
                    End If
                    If upperHTML.IndexOf("OND") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONDATAAVAILABLE")
                        DisableAttribute(tagHTML, upperHTML, "ONDATACHANGED")
                        DisableAttribute(tagHTML, upperHTML, "ONDATASETCOMPLETE")
                        DisableAttribute(tagHTML, upperHTML, "ONDBLCLICK")
                        DisableAttribute(tagHTML, upperHTML, "ONDEACTIVATE")
                        DisableAttribute(tagHTML, upperHTML, "ONDRAG")
                        DisableAttribute(tagHTML, upperHTML, "ONDRAGEND")
                        DisableAttribute(tagHTML, upperHTML, "ONDRAGENTER")
                        DisableAttribute(tagHTML, upperHTML, "ONDRAGLEAVE")
                        DisableAttribute(tagHTML, upperHTML, "ONDRAGOVER")
                        DisableAttribute(tagHTML, upperHTML, "ONDRAGSTART")
                        DisableAttribute(tagHTML, upperHTML, "ONDROP")
                    End If
                    If upperHTML.IndexOf("ONE") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONERROR")
                        DisableAttribute(tagHTML, upperHTML, "ONERRORUPDATE")
                    End If
                    If upperHTML.IndexOf("ONF") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONFILTERCHANGE")
                        DisableAttribute(tagHTML, upperHTML, "ONFINISH")
                        DisableAttribute(tagHTML, upperHTML, "ONFOCUS")
                        DisableAttribute(tagHTML, upperHTML, "ONFOCUSIN")
                        DisableAttribute(tagHTML, upperHTML, "ONFOCUSOUT")
                    End If
                    ' ONHELP here and ONUNLOAD below are the only names with their letter, so they
                    ' are checked directly without a prefilter.
                    DisableAttribute(tagHTML, upperHTML, "ONHELP")
                    If upperHTML.IndexOf("ONK") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONKEYDOWN")
                        DisableAttribute(tagHTML, upperHTML, "ONKEYPRESS")
                        DisableAttribute(tagHTML, upperHTML, "ONKEYUP")
                    End If
                    If upperHTML.IndexOf("ONL") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONLAYOUTCOMPLETE")
                        DisableAttribute(tagHTML, upperHTML, "ONLOAD")
                        DisableAttribute(tagHTML, upperHTML, "ONLOSECAPTURE")
                    End If
                    If upperHTML.IndexOf("ONM") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONMOUSEDOWN")
                        DisableAttribute(tagHTML, upperHTML, "ONMOUSEENTER")
                        DisableAttribute(tagHTML, upperHTML, "ONMOUSELEAVE")
                        DisableAttribute(tagHTML, upperHTML, "ONMOUSEMOVE")
                        DisableAttribute(tagHTML, upperHTML, "ONMOUSEOUT")
                        DisableAttribute(tagHTML, upperHTML, "ONMOUSEOVER")
                        DisableAttribute(tagHTML, upperHTML, "ONMOUSEUP")
                        DisableAttribute(tagHTML, upperHTML, "ONMOUSEWHEEL")
                        DisableAttribute(tagHTML, upperHTML, "ONMOVE")
                        DisableAttribute(tagHTML, upperHTML, "ONMOVEEND")
                        DisableAttribute(tagHTML, upperHTML, "ONMOVESTART")
                    End If
                    If upperHTML.IndexOf("ONP") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONPASTE")
                        DisableAttribute(tagHTML, upperHTML, "ONPROPERTYCHANGE")
                    End If
                    If upperHTML.IndexOf("ONR") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONREADYSTATECHANGE")
                        DisableAttribute(tagHTML, upperHTML, "ONRESET")
                        DisableAttribute(tagHTML, upperHTML, "ONRESIZE")
                        DisableAttribute(tagHTML, upperHTML, "ONRESIZEEND")
                        DisableAttribute(tagHTML, upperHTML, "ONRESIZESTART")
                        DisableAttribute(tagHTML, upperHTML, "ONROWENTER")
                        DisableAttribute(tagHTML, upperHTML, "ONROWEXIT")
                        DisableAttribute(tagHTML, upperHTML, "ONROWDELETE")
                        DisableAttribute(tagHTML, upperHTML, "ONROWINSERTED")
                    End If
                    If upperHTML.IndexOf("ONS") >= 0 Then
                        DisableAttribute(tagHTML, upperHTML, "ONSCROLL")
                        DisableAttribute(tagHTML, upperHTML, "ONSELECTIONCHANGE")
                        DisableAttribute(tagHTML, upperHTML, "ONSELECTSTART")
                        DisableAttribute(tagHTML, upperHTML, "ONSTART")
                        DisableAttribute(tagHTML, upperHTML, "ONSTOP")
                        DisableAttribute(tagHTML, upperHTML, "ONSUBMIT")
                    End If
                    DisableAttribute(tagHTML, upperHTML, "ONUNLOAD")
                End If

                Return tagHTML
            End Function

            ''' <summary>
            ''' Works in two stages. Start tags of table elements and GEN tags may get designer
            ''' attributes injected. Any tag still without preview markup then gets a SCRIPT
            ''' placeholder, a rewritten IMG, preprocessed markup or, for end tags, its raw markup.
            ''' </summary>
            Friend Overrides Sub UpdateIDAttributes()

                If IsStartTag AndAlso (IDableTags.IndexOf(";" & TagName & ";") >= 0 OrElse TagName.StartsWith("GEN:")) Then
                    Dim chars() As Char
                    Dim position As Integer

                    chars = _tagHTML.ToCharArray()

                    ' The scan assumes the markup starts with "<" followed by the name, so
                    ' starting at TagName.Length and stepping forward stops just after the name.
                    ' For "<td width=5>", index 2 is 'd' and index 3 is a space, so insertion
                    ' happens at 3.
                    position = TagName.Length
                    Do While position < chars.Length
                        Select Case chars.GetValue(position)
                            Case " "c, ControlChars.Tab : Exit Do
                            Case ">"c, "/"c : Exit Do
                            Case Else : position = position + 1
                        End Select
                    Loop

                    _tagPreviewHTML = ""
                    ' Injection happens only for TD, TH and TR, and only when IsTDTagComplete or
                    ' IsTRTagComplete returns True. For "<td>" with ID c1, the result starts '<td
                    ' unselectable="on" ...' and ends 'ISDID="c1" ID="c1">'.
                    If TagName = "TD" OrElse TagName = "TH" OrElse TagName = "TR" Then
                        If position < chars.Length Then
                            Dim editorIsSelectable = Editor.IsSelectable
                            If IsTDTagComplete() OrElse IsTRTagComplete() Then
                                ' In a selectable editor, mouse and drag events are routed to
                                ' script functions named after each event. The click handler is
                                ' written already prefixed with IGNORE, so it stays inert, while
                                ' double-click calls DoubleClick.
                                If editorIsSelectable Then
                                    Dim special1 As String = ""
                                    Dim special2 As String = ""
                                    special2 = "onmouseover=""return OnMouseOver(this);"" ondrop=""return OnDrop(this);"" ondragenter=""return OnDragEnter(this);"" ondragover=""return OnDragOver(this);"" ondragleave=""return OnDragLeave(this);"" "

                                    special1 = " unselectable=""on"" onmousedown=""return OnMouseDown(this);"" " + special2 + "onmouseup=""return OnMouseUp(this);"" IGNOREonclick=""return OnClick(this);"" ondblclick=""DoubleClick(this);return false;"" "

                                    ' Outside preview mode, cells containing GEN start tags or
                                    ' only empty children get a solid border, so they remain
                                    ' visible in the designer.
                                    If Not Editor.PreviewMode Then
                                        If GetNumberOfGENStartTags() > 0 OrElse AreAllChildrenEmpty(False) Then
                                            special1 = special1 & "style=""border: solid eeeeee 1px"" "
                                        End If
                                    End If

                                    _tagPreviewHTML = _tagHTML.Substring(0, position) & special1 & "ISDID=""" & ID & """ ID=""" & ID & """" & _tagHTML.Substring(position)
                                Else
                                    ' In a non-selectable editor, the handlers only cancel the
                                    ' events, so clicks do nothing.
                                    Dim special1 As String = ""
                                    Dim special2 As String = ""
                                    special1 = " unselectable=""on"" onmousedown=""" + special2 + "window.event.cancelBubble=true;return false;"" onmouseover=""return false;"" onmouseup=""return false;"" IGNOREonclick=""return false;"" "

                                    _tagPreviewHTML = _tagHTML.Substring(0, position) & special1 & "ISDID=""" & ID & """ ID=""" & ID & """" & _tagHTML.Substring(position)
                                End If
                            End If
                        End If
                    End If

                    ' Set for every tag that passes the outer test, even when no attributes were
                    ' injected.
                    IsDirty = True
                End If

                ' GEN:C and GEN:COMMENT are excluded, so their preview remains empty.
                If _tagPreviewHTML = "" AndAlso TagName <> "GEN:C" AndAlso TagName <> "GEN:COMMENT" Then

                    ' Replacing the SCRIPT tags with "<!--" and "//-->" turns the script body into
                    ' an HTML comment, so it neither runs nor shows in the preview.
                    If TagName = "SCRIPT" Then
                        If IsStartTag Then
                            _tagPreviewHTML = "<!--"
                        Else
                            _tagPreviewHTML = "//-->"
                        End If
                    Else
                        If IsStartTag Then
                            Dim src As String
                            Dim skipPreprocess As Boolean
                            Dim upperHTML As String
                            Dim iName As Integer

                            'For small gifs in toolbar, we need to display the actual images to differentiate them
                            skipPreprocess = False
                            ' The space image with a WIDTH other than "1" skips preprocessing
                            ' entirely, which leaves its preview markup empty.
                            If TagName = "IMG" Then
                                src = Me("SRC")
                                If src <> "" Then
                                    'Look for the promotion Images
                                    If src = "../Images/space.gif" AndAlso Me("WIDTH") <> "1" Then
                                        skipPreprocess = True
                                    Else
                                        upperHTML = src.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                                        ' A src with no ":" and no leading "/", "\" or "." is
                                        ' treated as relative to the page. It is rewritten as a
                                        ' file path under the page's directory, so the preview can
                                        ' load the image from disk.
                                        If upperHTML.IndexOf(":") < 0 AndAlso Not upperHTML.StartsWith("/") AndAlso Not upperHTML.StartsWith("\") AndAlso Not upperHTML.StartsWith(".") Then
                                            ' Relative url. Need to add dir.
                                            Dim iDirMark As Integer = Editor.FullFilePath.LastIndexOf("\")

                                            Dim dir As String = ""
                                            ' The test is "> 0", so a backslash only at index 0
                                            ' yields an empty directory and a src that starts with
                                            ' "\".
                                            If iDirMark > 0 Then
                                                dir = Editor.FullFilePath.Substring(0, iDirMark)
                                            End If

                                            src = dir & "\" & src
                                            src = src.Replace("/", "\")

                                            upperHTML = _tagHTML.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                                            iName = upperHTML.IndexOf("SRC=")
                                            If iName >= 0 Then
                                                Dim iQuote2 As Integer

                                                ' The search starts one past "SRC=" to skip the
                                                ' opening quote, so it finds the closing quote of a
                                                ' double-quoted value. The rewritten tag keeps
                                                ' everything after that quote. If no closing quote
                                                ' is found, the tag falls back to the ordinary
                                                ' preprocessing below.
                                                iQuote2 = upperHTML.IndexOf("""", iName + "SRC=".Length + 1)
                                                If iQuote2 >= 0 Then
                                                    Dim newTagHTML As String

                                                    ' For '<img src="logo.gif">' in C:\Site\Page.aspx,
                                                    ' iName is 5 and the search starts at 10, finding
                                                    ' the closing quote at 18. The tag becomes '<img
                                                    ' src="C:\Site\logo.gif">', and that rewritten tag
                                                    ' still goes through PreprocessHTMLTag.
                                                    newTagHTML = _tagHTML.Substring(0, iName) & "src=""" & src & """" & _tagHTML.Substring(iQuote2 + 1)
                                                    _tagPreviewHTML = PreprocessHTMLTag(newTagHTML)
                                                    skipPreprocess = True
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            If Not skipPreprocess Then
                                _tagPreviewHTML = PreprocessHTMLTag(_tagHTML)
                            End If
                        Else
                            ' End tags are used in the preview exactly as written.
                            _tagPreviewHTML = _tagHTML
                        End If
                    End If
                End If
            End Sub

            ''' <summary>
            ''' Sets AppendedLayoutHTML so UpdateSourceText can tell which items have already been
            ''' written. When this item's ID matches IDToOverride, the supplied replacement text is
            ''' written instead of the tag.
            ''' </summary>
            Friend Overrides Sub AppendLayoutHTML(ByRef builder As System.Text.StringBuilder, Optional ByVal IDToOverride As String = "", Optional ByRef HTMLToOverride As String = "")
                AppendedLayoutHTML = True

                If ID = IDToOverride Then
                    builder.Append(HTMLToOverride)
                    Return
                End If

                ' Both sides are upper-cased, so the name test ignores case.
                If StringUtils.InvariantUCase(Me.TagName).Equals(StringUtils.InvariantUCase("GEN:FIELDFILTER")) Then
                    ' Before a field filter tag, one trailing SpecialNBSP is trimmed. The replace
                    ' range runs from its last occurrence to the end, which holds only that one
                    ' copy.
                    If builder.ToString().EndsWith(SpecialNBSP) Then
                        Dim index As Integer = builder.ToString().LastIndexOf(SpecialNBSP, StringComparison.InvariantCulture)
                        builder.Replace(SpecialNBSP, "", index, builder.Length - index)
                    End If
                End If
                ' The raw markup is written, not the preview, so the source view never shows
                ' injected handlers or IGNORE prefixes.
                builder.Append(_tagHTML)

                Return
            End Sub

            Friend ReadOnly Property TagHTML() As String
                Get
                    Return _tagHTML
                End Get
            End Property

            Protected Property TagPreviewHTML() As String
                Get
                    Return _tagPreviewHTML
                End Get
                Set(ByVal value As String)
                    _tagPreviewHTML = value
                End Set
            End Property

            Friend ReadOnly Property TagGENPreviewHTML() As String
                Get
                    Return _tagGENPreviewHTML
                End Get
            End Property

            ''' <summary>
            ''' End tags are never selectable. A tag with a NAME value is first checked against its
            ''' compositor. "ViewAllButton" is refused, and a missing compositor allows anything
            ''' except GEN:FIELDLABEL, with FieldFilterLabel names always allowed. A Visible
            ''' property equal to "false" in any case refuses the tag. The remaining cases are
            ''' decided by tag name.
            ''' </summary>
            Friend Overrides ReadOnly Property IsSelectable() As Boolean
                Get
                    If Not IsStartTag Then
                        Return False
                    End If

                    Dim groupName As String = Me("NAME")
                    Dim compositor As ComponentAttributeGroup = Nothing

                    If groupName <> "" Then
                        compositor = PagePropertiesPageUtils.GetCompositor(Editor.ComponentBinding, groupName)
                        If groupName = "ViewAllButton" Then
                            Return False
                        End If
                        If IsNothing(compositor) Then
                            If groupName.StartsWith("FieldFilterLabel") Then
                                Return True
                            End If
                            Return TagName <> "GEN:FIELDLABEL"
                        ElseIf compositor.IsPropertyExists("Visible", True) Then
                            Dim Visible = compositor.GetPropertyString("Visible", True, Nothing)
                            If Visible.ToUpper(System.Globalization.CultureInfo.InvariantCulture) = "FALSE" Then
                                Return False
                            End If
                        End If
                    End If

                    Select Case TagName
                        Case "TD", "TH" : Return True
                        ' EndsWith here is case-sensitive and compares against upper-case ".ASCX".
                        Case "GEN:PAGINGCONTROL" : Return (Editor.FullFilePath.EndsWith(".ASCX"))
                        ' Reaching here with a NAME value means a compositor was found, since a
                        ' missing one already returned, so a named GEN:MENU is selectable and an
                        ' unnamed one falls through to False.
                        Case "GEN:MENU" : If groupName <> "" Then Return Not IsNothing(compositor)
                        Case "GEN:HEADER", "GEN:GROUP", "GEN:INSERT", "GEN:TEMPLATE", "GEN:ITEMTEMPLATE", "GEN:ALTERNATINGITEMTEMPLATE" : Return False
                        Case Else
                            If TagName.StartsWith("GEN:") Then
                                Return True
                            End If
                    End Select

                    Return False
                End Get
            End Property

            ''' <summary>
            ''' Replaces the first case-insensitive match of searchString. For example,
            ''' "&lt;%=Title%&gt;x" with search "&lt;%=TITLE%&gt;" and replacement "Home" becomes
            ''' "Homex". When the match ends the string, nothing follows the replacement.
            ''' </summary>
            Private Sub ReplaceASPString(ByRef previewString As String, ByVal searchString As String, ByVal replacementString As String)
                Dim previewUpperString As String
                Dim index As Integer

                previewUpperString = previewString.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                index = previewUpperString.IndexOf(searchString.ToUpper(System.Globalization.CultureInfo.InvariantCulture), StringComparison.InvariantCulture)
                If index >= 0 Then
                    Dim preFirstPart As String
                    Dim postLastPart As String

                    preFirstPart = ""
                    postLastPart = ""
                    If index > 0 Then
                        preFirstPart = previewString.Substring(0, index)
                    End If
                    If (index + searchString.Length) <= (previewUpperString.Length - 1) Then
                        postLastPart = previewString.Substring(index + searchString.Length)
                    End If
                    previewString = preFirstPart & replacementString & postLastPart
                End If

            End Sub

            ''' <summary>
            ''' Maps the editor's file to its source-code path with GetFilePathToSourceCode and
            ''' reports whether that file exists on disk.
            ''' </summary>
            Private Function DoesCodeBehindFileExists() As Boolean
                Dim filePath As String = Me.Editor._fullFilePath
                Dim codeBehindFilePath As String = Me.Editor.GetFilePathToSourceCode(filePath)

                If (System.IO.File.Exists(codeBehindFilePath)) Then
                    Return True
                End If

                Return False
            End Function

            Private Function IsGenControlConfigured(ByVal groupName As String) As Boolean
                Return Me.Editor.ComponentBinding.IsCompositorExisting(groupName)
            End Function

            ''' <summary>
            ''' Removes the named compositor only if it exists. If saveCbfToDisk is set, the binding
            ''' is written to the CDF file derived from the template path, but only when
            ''' PageUtils.IsWriteAllowed permits it.
            ''' </summary>
            Private Sub RemoveCompositor(ByVal groupName As String, Optional ByVal saveCbfToDisk As Boolean = False)
                If (Me.Editor.ComponentBinding.IsCompositorExisting(groupName)) Then
                    Me.Editor.ComponentBinding.RemoveCompositor(groupName, False)
                    If (saveCbfToDisk) Then
                        Dim filePath As String = GalvaVik.Designer.CommonUtils.GetCDFNameFromTemplateName(Me.Editor._fullFilePath)
                        If (PageUtils.IsWriteAllowed(filePath, False, True, "saved", False)) Then
                            Me.Editor.ComponentBinding.PrintToFile(filePath)
                        End If
                    End If
                End If
            End Sub

        End Class
#End Region

        ''' <summary>
        ''' Set for the duration of UpdateSourceText, so a call made while one is running returns at
        ''' once.
        ''' </summary>
        Private _updatingSourceTextInProgress As Boolean

        ''' <summary>
        ''' Shows in the source pane the markup for the element with the given ID. No match shows
        ''' the root item. A TD or TH is shown as is. A visible panel shows its whole tag range. Any
        ''' other item is widened to its nearest enclosing cell, if there is one. The editor must be
        ''' editable and a page builder panel must be open.
        ''' </summary>
        Private Sub UpdateSourceText(ByVal elementID As String)
            If Not IsEditable Then
                Return
            End If

            If MainForm.Instance.CurrentPageBuilderPanel Is Nothing Then
                Return
            End If

            If _updatingSourceTextInProgress Then
                Return
            End If

            _updatingSourceTextInProgress = True

            Dim isFromView As Boolean = False
            Dim foundItem As BaseItem = Nothing

            If Not IsNothing(elementID) Then
                foundItem = CType(_lookupTable(elementID), BaseItem)
            End If

            Dim clickedOnItem As BaseItem = foundItem

            If IsNothing(foundItem) Then
                foundItem = _HTML
            Else
                If foundItem.TagName <> "TD" And foundItem.TagName <> "TH" Then
                    If foundItem.IsAPanel AndAlso Not foundItem.IsGroupAHiddenSpecialOne Then
                        isFromView = True
                    Else
                        Dim nearestCell As BaseItem = foundItem.FindNearestCell()
                        If Not IsNothing(nearestCell) Then
                            foundItem = nearestCell
                        End If
                    End If
                End If
            End If

            ' Unsaved edits in the syntax box are saved before ItemID is reassigned to the new
            ' item.
            If MainForm.Instance.CurrentPageBuilderPanel.ItemIsDirty Then
                MainForm.Instance.CurrentPageBuilderPanel.SaveSyntaxBoxContents()
            End If

            MainForm.Instance.CurrentPageBuilderPanel.ItemID = foundItem.ID

            Dim originalText As String = ""
            Dim sourceText As New System.Text.StringBuilder()
            If isFromView Then

                ' When GetPanelTagIDRange succeeds, the two IDs mark the first and last items of
                ' the panel in the lookup list.
                Dim startingID As Integer = GetPanelIndex(foundItem)
                Dim startingPosition As String = ""
                Dim endingID As String = ""
                If Not IsNothing(startingID) Then
                    If GetPanelTagIDRange(startingID, startingPosition, endingID) Then
                        Dim itemList As ArrayList = LookupList()
                        Dim startIndex As Integer = FindItemIndexInLookupList(itemList, startingPosition)
                        Dim endIndex As Integer = FindItemIndexInLookupList(itemList, endingID)
                        ' The first pass clears every flag in the range. In the second pass, an
                        ' item whose flag was already set during that pass is skipped, so each
                        ' piece of markup is written only once.
                        For i As Integer = startIndex To endIndex
                            Dim item As Object
                            item = itemList.Item(i)

                            Dim aItem As BaseItem = CType(item, BaseItem)
                            aItem.AppendedLayoutHTML = False
                        Next
                        For i As Integer = startIndex To endIndex
                            Dim item As Object
                            item = itemList.Item(i)

                            Dim aItem As BaseItem = CType(item, BaseItem)
                            If Not aItem.AppendedLayoutHTML Then
                                aItem.AppendLayoutHTML(sourceText)
                            End If
                        Next
                        originalText = sourceText.ToString()
                    End If
                End If
            Else
                foundItem.AppendLayoutHTML(sourceText)
                originalText = sourceText.ToString()
            End If


            Dim newtext As String
            Dim originalStartTDPos As Integer

            newtext = originalText.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

            ' The pane is updated only when the text differs. The caret then returns to the start,
            ' and an unchanged text leaves the current scroll and caret position alone.
            If MainForm.Instance.CurrentPageBuilderPanel.SourceText <> originalText Then
                MainForm.Instance.CurrentPageBuilderPanel.SourceText = originalText
                MainForm.Instance.CurrentPageBuilderPanel.OriginalText = originalText


                originalStartTDPos = 0
                MainForm.Instance.CurrentPageBuilderPanel.htmlSyntaxEditor.SelectedView.GoToLine(0)
                MainForm.Instance.CurrentPageBuilderPanel.htmlSyntaxEditor.SelectedView.ScrollToCaret()
                MainForm.Instance.CurrentPageBuilderPanel.SetCursorPosition(originalStartTDPos)
            End If

            ' Cleared only on this path; the early returns above happen before the flag is set.
            _updatingSourceTextInProgress = False
        End Sub


    End Class
End Namespace
