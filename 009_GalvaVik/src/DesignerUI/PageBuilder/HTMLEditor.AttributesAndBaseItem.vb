' Models one node of the page builder's HTML tree. BaseItem holds the state every node shares: the
' owning editor, the parent link, the ID, selection, a hidden counter and dirty flags. It keeps
' the editor's ID-to-item lookup table in step as items are added, removed or renumbered. HTMLItem
' adds handling of its own tag text: it parses the text into an uppercase-keyed attribute table on
' first use, edits or removes attributes by splicing the string and discarding that table, and
' swaps itself with a neighbouring selectable tag. Setting IsDirty to True climbs the parent chain
' so the editor can tell which parts need re-rendering.
#Region "Imports statements"

Option Strict On
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports GalvaVik.Designer
Imports System.Globalization
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.GeneratedCodePreviewControl
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.Drawing
Imports System.Collections.Generic
Imports GalvaVik.Designer.ComponentDefinition
Imports GalvaVik.Designer.LayoutDefinition
Imports BaseClasses.Web.UI.WebControls

#End Region

Namespace DesignerUI.PageBuilder

  Partial Friend Class HTMLEditor
    Implements HTMLUpdator


    Partial Friend Class HTMLItem
      Inherits BaseItem

#Region "Fields"

#End Region

#Region "Methods"

      ''' <summary>
      ''' Reads the Template attribute through the editor and maps it to a thumbnail file. The
      ''' result is always wrapped in double quotes. When no template is set, or the resolved file
      ''' does not exist on disk, the quoted no-image thumbnail path is returned instead, so callers
      ''' never receive an empty or unquoted string.
      ''' </summary>
      Private Function GetImagePath() As String

        Dim ImagePath As String = ""
        Dim fileName As String = ""
        fileName = Editor.GetHtmlAttrib("Template", TagHTML)
        If IsNothing(fileName) = False AndAlso fileName <> "" Then
          ImagePath = PanelTemplateManager.GetImageThumbnailPath(fileName, "")
          ' The thumbnail path comes back relative, so it is resolved against the designer folder
          ' first; File.Exists below then tests the real location rather than a path relative to
          ' the current directory.
          ImagePath = BaseClasses.Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetDesignerPath("", ""), ImagePath)
          If ImagePath <> "" AndAlso File.Exists(ImagePath) Then
            ' Quoting here lets the caller drop the path straight into markup as an attribute
            ' value, even if the path contains spaces.
            ImagePath = """" & ImagePath & """"
          Else
            ImagePath = SharedUtils.GetNoImageThumbnailPath()
            ImagePath = """" & ImagePath & """"
          End If
        Else
          ImagePath = SharedUtils.GetNoImageThumbnailPath()
          ImagePath = """" & ImagePath & """"
        End If

        Return ImagePath

      End Function

      ''' <summary>
      ''' Left empty: BaseItem's version would render through AppendLayoutHTML unless hidden, but an
      ''' HTMLItem writes nothing through this overload.
      ''' </summary>
      Friend Overloads Overrides Sub AppendPreviewHTML(ByRef builder As StringBuilder)
      End Sub


      ''' <summary>
      ''' Deletes the text name="value" from the tag string and the matching key from the attribute
      ''' table. The indexer returns "" both for a missing attribute and for a present but empty
      ''' one, so either case leaves the tag untouched. Only the double-quoted form with no spaces
      ''' around = is matched. Example: for &lt;div id="a" class="b"&gt; and name "class", the
      ''' result is &lt;div id="a" &gt; (the leading space stays).
      ''' </summary>
      Friend Sub RemoveAttribute(ByVal name As String)

        If Me(name) = "" Then
          Return
        End If

        ' Both the search key and the tag are uppercased so the match ignores case. The offsets
        ' found in the uppercased copy are then applied to the original string.
        Dim nameEqualQuote As String = name.ToUpper(CultureInfo.InvariantCulture) + "=" + """"
        Dim startIndex As Integer = _tagHTML.ToUpper(CultureInfo.InvariantCulture).IndexOf(nameEqualQuote, StringComparison.InvariantCulture)
        If startIndex < 0 Then
          ' should always exist, but if not, just return
          Return
        End If
        ' The search for the closing quote starts just past the opening quote, so the value's own
        ' text lies between startIndex + length and endIndex.
        Dim endIndex As Integer = _tagHTML.ToUpper(CultureInfo.InvariantCulture).IndexOf("""", startIndex + nameEqualQuote.Length)
        If endIndex < 0 Then
          ' should always exist, but if not, just return
          Return
        End If

        ' Cutting at endIndex + 1 drops the closing quote along with the name and value.
        _tagHTML = _tagHTML.Substring(0, startIndex) + _tagHTML.Substring(endIndex + 1)

        ' Table keys are always uppercase (PopulateAttributeList uppercases every name), so the
        ' key must be uppercased too for Remove to find it.
        _attributes.Remove(name.ToUpper(CultureInfo.InvariantCulture))

      End Sub

      ''' <summary>
      ''' Sets an attribute in the tag text. If the indexer yields "", a new name="value" is
      ''' inserted before the last &gt;. Otherwise the existing double-quoted value is rewritten in
      ''' place. In both branches the table is discarded and reparsed, so later reads see the new
      ''' text. Example: &lt;img src="a"&gt; with ReplaceAttribute("src", "b") gives &lt;img
      ''' src="b"&gt;. The name is written in the caller's casing, replacing the original casing.
      ''' </summary>
      Friend Sub ReplaceAttribute(ByVal name As String, ByVal value As String)

        If Me(name) = "" Then
          ' We want to check if there is an existing attribute, ignoring case
          ' However, we want to use the name that was passed in as the case for the newly added attribute

          Dim indexOfGreaterThan As Integer = Me._tagHTML.LastIndexOf(">", StringComparison.InvariantCulture)
          ' With no > in the tag, the text and dirty flags stay as they were, but the attribute
          ' table is still rebuilt below.
          If indexOfGreaterThan >= 0 Then
            ' Example: <td> with name "width" and value "5" becomes <td width="5">. Text after the
            ' last > is dropped, and a single > is appended.
            Me._tagHTML = Me._tagHTML.Substring(0, indexOfGreaterThan) + " " + name + "=" + """" + value + """" + ">"
            Me.IsDirty = True
            If Not IsNothing(Me.ParentItem) Then
              Me.ParentItem.IsDirty = True
            End If
          End If

          ' Clearing the table is what makes PopulateAttributeList reparse; that method does
          ' nothing while a table already exists.
          _attributes = Nothing
          PopulateAttributeList()

        Else

          Dim nameEqualQuote As String = name.ToUpper(CultureInfo.InvariantCulture) + "=" + """"
          Dim startIndex As Integer = _tagHTML.ToUpper(CultureInfo.InvariantCulture).IndexOf(nameEqualQuote, StringComparison.InvariantCulture)
          If startIndex < 0 Then
            ' should always exist, but if not, just return
            Return
          End If
          Dim endIndex As Integer = _tagHTML.ToUpper(CultureInfo.InvariantCulture).IndexOf("""", startIndex + nameEqualQuote.Length, StringComparison.InvariantCulture)
          If endIndex < 0 Then
            ' should always exist, but if not, just return
            Return
          End If

          ' Substring(endIndex) keeps the old closing quote, so only the name and the text between
          ' the quotes are replaced.
          Me._tagHTML = _tagHTML.Substring(0, startIndex) + name + "=" + """" + value + _tagHTML.Substring(endIndex)
          Me.IsDirty = True
          If Not IsNothing(Me.ParentItem) Then
            Me.ParentItem.IsDirty = True
          End If

          _attributes = Nothing
          PopulateAttributeList()

        End If

      End Sub


      ''' <summary>
      ''' Inserts or overwrites the entry, so when a tag repeats a name the last occurrence wins.
      ''' The key is stored exactly as given; the parser below always passes uppercase names.
      ''' </summary>
      Friend Sub PopulateAttribute(ByVal name As String, ByVal value As String)
        If _attributes.ContainsKey(name) Then
          _attributes(name) = value
        Else
          _attributes.Add(name, value)
        End If
      End Sub

      ''' <summary>
      ''' Parses the tag text into _attributes only when the table is Nothing; otherwise it keeps
      ''' the existing table until ReplaceAttribute clears it. Any character at or below a space
      ''' counts as whitespace. Each attribute is an uppercased name, an optional =, and a value.
      ''' The value may be double-quoted, single-quoted, or bare up to whitespace or &gt;. A name
      ''' with no value is stored as "". Parsing stops at the first &gt; met where a name or value
      ''' would begin.
      ''' </summary>
      Private Sub PopulateAttributeList()
        Dim ch As Char
        If IsNothing(_attributes) Then
          _attributes = New Hashtable()
          Dim indexInTagHTML As Integer
          Dim chars() As Char = _tagHTML.ToCharArray()
          ' Scanning starts TagName.Length characters in and runs to the first whitespace, which
          ' steps past < and the rest of the name. Example: for <td width=5> and TagName "TD", the
          ' scan starts at index 2 ('d') and stops at the space at index 3. A tag with no
          ' whitespace, such as <td>, runs off the end and yields an empty table.
          indexInTagHTML = TagName.Length
          While indexInTagHTML < chars.Length
            ch = CChar(chars.GetValue(indexInTagHTML))
            If ch <= " "c Then
              Exit While
            End If
            indexInTagHTML = indexInTagHTML + 1
          End While

          ' Worked trace for <td width="5" nowrap>. The name runs from index 4 to the = at 9,
          ' giving WIDTH. The value starts at the quote at 10, moves to 11, and ends at the quote
          ' at 12, giving "5". Index 13 is skipped, then NOWRAP runs from 14 to the > at 20 and is
          ' stored with "".
          While indexInTagHTML < chars.Length
            ' find start of attribute name
            While indexInTagHTML < chars.Length
              ch = CChar(chars.GetValue(indexInTagHTML))
              If ch > " "c Then
                Exit While
              End If
              indexInTagHTML = indexInTagHTML + 1
            End While

            ' find end of attribute name and start of attribute value
            Dim startOfName As Integer = indexInTagHTML
            While indexInTagHTML < chars.Length
              ch = CChar(chars.GetValue(indexInTagHTML))
              If ch = "="c OrElse _
                     ch <= " "c OrElse _
                     ch = ">"c Then
                Exit While
              End If
              indexInTagHTML = indexInTagHTML + 1
            End While
            Dim endOfName As Integer = indexInTagHTML
            Dim name As String = ""
            If startOfName <> endOfName Then
              Dim tagHTMLLength As Integer = _tagHTML.Length
              If startOfName >= 0 AndAlso startOfName < tagHTMLLength AndAlso _
                     endOfName - startOfName > 0 Then
                name = _tagHTML.Substring(startOfName, endOfName - startOfName).ToUpper(CultureInfo.InvariantCulture)
              End If
            End If

            ' find = sign if it exists
            If ch <= " "c Then
              While indexInTagHTML < chars.Length
                ch = CChar(chars.GetValue(indexInTagHTML))
                If ch > " "c Then
                  Exit While
                End If
                indexInTagHTML = indexInTagHTML + 1
              End While
            End If
            If ch = "="c Then
              indexInTagHTML = indexInTagHTML + 1
              While indexInTagHTML < chars.Length
                ch = CChar(chars.GetValue(indexInTagHTML))
                If ch > " "c Then
                  Exit While
                End If
                indexInTagHTML = indexInTagHTML + 1
              End While
            End If
            ' Reaching > ends parsing. A name just read with no value is still stored, with an
            ' empty value.
            If ch = ">"c Then
              If name <> "" Then
                PopulateAttribute(name, "")
              End If
              Exit While
            End If

            ' find start of attribute value
            While indexInTagHTML < chars.Length
              ch = CChar(chars.GetValue(indexInTagHTML))
              If ch > " "c Then
                Exit While
              End If
              indexInTagHTML = indexInTagHTML + 1
            End While
            Dim startOfValue As Integer = indexInTagHTML

            ' The index moves past the value's first character. For quoted values startOfValue is
            ' bumped past the quote below. For bare values startOfValue is left alone, so that
            ' first character stays part of the value.
            indexInTagHTML = indexInTagHTML + 1

            Dim endOfValue As Integer = indexInTagHTML
            If ch = """" Then
              startOfValue = startOfValue + 1
              While indexInTagHTML < chars.Length
                ch = CChar(chars.GetValue(indexInTagHTML))
                If ch = """"c Then
                  Exit While
                End If
                indexInTagHTML = indexInTagHTML + 1
              End While
            ElseIf ch = "'" Then
              startOfValue = startOfValue + 1
              While indexInTagHTML < chars.Length
                ch = CChar(chars.GetValue(indexInTagHTML))
                If ch = "'"c Then
                  Exit While
                End If
                indexInTagHTML = indexInTagHTML + 1
              End While
            Else
              While indexInTagHTML < chars.Length
                ch = CChar(chars.GetValue(indexInTagHTML))
                If ch <= " "c OrElse ch = ">"c Then
                  Exit While
                End If
                indexInTagHTML = indexInTagHTML + 1
              End While
            End If

            ' find end of attribute value
            endOfValue = indexInTagHTML

            ' For quoted values endOfValue is the index of the closing quote, so the quotes are
            ' excluded. An empty quoted value gives equal start and end, and so "".
            Dim value As String = ""
            If startOfValue <> endOfValue Then
              Dim tagHTMLLength As Integer = _tagHTML.Length
              If startOfValue >= 0 AndAlso startOfValue < tagHTMLLength AndAlso _
                          endOfValue - startOfValue > 0 Then
                value = _tagHTML.Substring(startOfValue, endOfValue - startOfValue)
              End If
            End If

            If name <> "" Then
              PopulateAttribute(name, value)
            End If

            ' Steps past the closing quote, or past the whitespace or > that ended a bare value.
            ' After a bare value ending in >, this usually reaches the end of the text and ends
            ' the loop.
            indexInTagHTML = indexInTagHTML + 1
          End While

        End If
      End Sub

      ''' <summary>
      ''' With doIt False, only reports whether the move is possible and changes nothing. With doIt
      ''' True, swaps this item with the previous selectable tag in its parent, then renumbers and
      ''' marks dirty. An item without a parent reports index 0, so it returns False before the
      ''' parent is touched. The parent must be a NestedHTMLItem, or the cast throws.
      ''' </summary>
      Friend Overridable Function MoveItemLeft(Optional ByVal doIt As Boolean = True) As Boolean
        Dim theItemIfItCanMove As BaseItem = Me
        Dim currentIndex As Integer = theItemIfItCanMove.ItemIndex()
        Dim previousItem As BaseItem = Nothing

        Dim index As Integer = currentIndex - 1
        If index < 0 Then
          Return False
        End If

        Dim currentRow As BaseItem = theItemIfItCanMove.ParentItem
        previousItem = currentRow.FindPreviousSelectableTag(theItemIfItCanMove)
        If IsNothing(previousItem) Then
          ' shouldn't get here, but if we do then don't allow the move
          Return False
        End If

        If doIt = False Then
          Return True
        End If

        ' The current item can move to the left, so swap it with the previous item
        Dim parent As NestedHTMLItem = CType(theItemIfItCanMove.ParentItem, NestedHTMLItem)
        ' The swap is keyed by ID, so it uses the IDs as they are now. RenumberIDs then takes a
        ' fresh ID from the editor for this item and re-registers it in the lookup table.
        parent.SwapItems(previousItem.ID, theItemIfItCanMove.ID)

        RenumberIDs()

        Me.IsDirty = True

        Return True
      End Function

      ''' <summary>
      ''' Mirror of MoveItemLeft. The only real bound is whether the parent finds a next selectable
      ''' tag; on the last item, FindNextSelectableTag returns Nothing and the method returns False.
      ''' </summary>
      Friend Overridable Function MoveItemRight(Optional ByVal doIt As Boolean = True) As Boolean
        Dim theItemIfItCanMove As BaseItem = Me
        Dim currentIndex As Integer = theItemIfItCanMove.ItemIndex()
        Dim nextItem As BaseItem = Nothing

        Dim index As Integer = currentIndex + 1
        If index < 0 Then
          Return False
        End If

        Dim currentRow As BaseItem = theItemIfItCanMove.ParentItem
        nextItem = currentRow.FindNextSelectableTag(theItemIfItCanMove)
        If IsNothing(nextItem) Then
          ' shouldn't get here, but if we do then don't allow the move
          Return False
        End If

        If doIt = False Then
          Return True
        End If

        ' The current item can move to the right, so swap it with the next item
        Dim parent As NestedHTMLItem = CType(theItemIfItCanMove.ParentItem, NestedHTMLItem)
        parent.SwapItems(nextItem.ID, theItemIfItCanMove.ID)

        RenumberIDs()

        Me.IsDirty = True

        Return True
      End Function

#End Region

#Region "Properties"

      Friend Overrides ReadOnly Property IsHTML() As Boolean
        Get
          Return True
        End Get
      End Property

      ''' <summary>
      ''' Case-insensitive attribute lookup: the name is uppercased to match the parsed keys, and
      ''' the first call triggers parsing. End tags always give "". An absent attribute and an empty
      ''' one both give "", which callers such as RemoveAttribute treat as absent. Example:
      ''' Me("width") on &lt;td WIDTH="5"&gt; returns "5".
      ''' </summary>
      Default Friend ReadOnly Property Attribute(ByVal name As String) As String
        Get
          Dim attributeValue As String = ""
          If _isStartTag Then
            PopulateAttributeList()
            If _attributes(name.ToUpper(CultureInfo.InvariantCulture)) Is Nothing Then
              attributeValue = ""
            Else
              attributeValue = _attributes(name.ToUpper(CultureInfo.InvariantCulture)).ToString
            End If
          End If
          Return attributeValue
        End Get
      End Property

      ''' <summary>
      ''' Unlike the indexer, this tells a present but empty attribute (for example nowrap) apart
      ''' from a missing one. End tags report False without parsing.
      ''' </summary>
      Friend ReadOnly Property IsAttributePresent(ByVal name As String) As Boolean
        Get
          If _isStartTag = False Then
            Return False
          End If
          PopulateAttributeList()
          Return _attributes.ContainsKey(name.ToUpper(CultureInfo.InvariantCulture))
        End Get
      End Property

      ''' <summary>
      ''' A leaf HTML item can only report itself; there are no children to search.
      ''' </summary>
      Friend Overrides Function FindFirstSelectedTag() As BaseItem
        If Selected Then
          Return Me
        End If
        Return Nothing
      End Function

      ''' <summary>
      ''' Finds this item's position by asking the parent to locate its ID. The result 0 means
      ''' either the first position or not found, and MoveItemLeft relies on 0 to refuse the move.
      ''' </summary>
      Friend Overloads Overrides Function ItemIndex() As Integer
        If Not IsNothing(ParentItem) Then
          Dim index As Integer
          Dim parent As BaseItem = Nothing
          index = 0
          If ParentItem.FindItem(ID, parent, index) Then
            Return index
          End If
        Else
          Return MyBase.ItemIndex
        End If

        Return 0
      End Function

      Friend Overloads Overrides Function Delete() As Boolean
        MyBase.Delete()
      End Function

#End Region

    End Class

    Partial Friend MustInherit Class BaseItem

#Region "Fields"

      ''' <summary>
      ''' Every generated ID is this prefix followed by a number from the editor. FindItem below
      ''' treats the bare prefix as matching the item itself.
      ''' </summary>
      Friend Const IDPrefix As String = "LANRODEX"

      Private _editor As HTMLEditor
      Private _tagIsCommentedOut As Boolean
      Private _appendedLayoutHTML As Boolean
      Private _isTagCollapsed As Boolean
      ''' <summary>
      ''' A counter rather than a flag, so nested hide requests stack. The item stays hidden while
      ''' the count is above zero, so each increment needs a matching decrement.
      ''' </summary>
      Private _isHiddenCount As Integer

      Private _tagName As String
      Protected _ID As String

      Private _parentItem As BaseItem
      ''' <summary>
      ''' Both dirty flags are stored as Boolean strings and read back with Boolean.Parse. Only
      ''' TrueString and Boolean.ToString output are ever written, so the parse succeeds.
      ''' </summary>
      Private _isDirty As String
      Private _hasDirtyChild As String
      Private _selected As Boolean

#End Region

#Region "Methods and Properties"

      ''' <summary>
      ''' A new item starts dirty, with a dirty child, unselected and not hidden. All fields are
      ''' assigned before the parent's AddItem runs, so the parent sees a fully initialised item.
      ''' AddItem also registers the ID in the editor's lookup table and marks the parent dirty.
      ''' </summary>
      Friend Sub New(ByVal editor As HTMLEditor, ByVal parentItem As BaseItem, ByVal tagName As String, ByVal ID As String)
        _ID = ID

        _parentItem = parentItem
        _isDirty = Boolean.TrueString
        _hasDirtyChild = Boolean.TrueString
        _selected = False

        _tagName = tagName
        _editor = editor
        _tagIsCommentedOut = False
        _isTagCollapsed = False
        _isHiddenCount = 0
        _appendedLayoutHTML = False

        If Not IsNothing(parentItem) Then
          parentItem.AddItem(Me)
        End If
      End Sub

      Protected ReadOnly Property Editor() As HTMLEditor
        Get
          Return _editor
        End Get
      End Property

      Friend Property TagIsCommentedOut() As Boolean
        Get
          Return _tagIsCommentedOut
        End Get
        Set(ByVal value As Boolean)
          _tagIsCommentedOut = value
        End Set
      End Property

      Friend Property AppendedLayoutHTML() As Boolean
        Get
          Return _appendedLayoutHTML
        End Get
        Set(ByVal value As Boolean)
          _appendedLayoutHTML = value
        End Set
      End Property

      ''' <summary>
      ''' Only panel start tags can collapse; a set on any other item is ignored. Setting the
      ''' current value again does nothing, so IsDirty is only raised by a real change.
      ''' </summary>
      Friend Property IsTagCollapsed() As Boolean
        Get
          Return _isTagCollapsed
        End Get
        Set(ByVal value As Boolean)
          If IsStartTag AndAlso IsAPanel AndAlso _isTagCollapsed <> value Then
            _isTagCollapsed = value
            IsDirty = True
          End If
        End Set
      End Property

      Protected ReadOnly Property IsHiddenCount() As Integer
        Get
          Return _isHiddenCount
        End Get
      End Property

      ''' <summary>
      ''' Looked up by the current ID on each read, so the result follows any renumbering.
      ''' </summary>
      Friend ReadOnly Property RecordPanel() As RecordInfo
        Get
          Return Me.Editor.FindRecordFromItemID(ID)
        End Get
      End Property

      ''' <summary>
      ''' Counts ancestors up to the root. An item with an empty tag name counts as depth 0 and
      ''' stops the climb. Example: with a root above TABLE, TR and TD, the depths are 1, 2 and 3.
      ''' </summary>
      Friend ReadOnly Property LevelsDeep() As Integer
        Get
          If TagName = "" OrElse IsNothing(ParentItem) Then
            Return 0
          End If
          Return 1 + ParentItem.LevelsDeep
        End Get
      End Property

      ''' <summary>
      ''' Returns "" when the editor has no record for this ID or the record has no item.
      ''' </summary>
      Friend ReadOnly Property RecordPanelID() As String
        Get
          Dim record As RecordInfo = Me.Editor.FindRecordFromItemID(ID)
          If IsNothing(record) OrElse IsNothing(record.Item) Then
            Return ""
          End If
          Return record.Item.ID
        End Get
      End Property

      ''' <summary>
      ''' Checked in order. A positive hidden count or a commented-out tag always hides the item. In
      ''' editable mode nothing else hides it. Otherwise, items whose record is a placeholder are
      ''' hidden too.
      ''' </summary>
      Friend ReadOnly Property IsTagHidden() As Boolean
        Get
          If _isHiddenCount > 0 OrElse _tagIsCommentedOut Then
            Return True
          End If
          If Me.Editor.IsEditable Then
            Return False
          End If
          Dim record As RecordInfo = Me.Editor.FindRecordFromItemID(ID)
          If Not IsNothing(record) AndAlso record.IsPlaceHolder Then
            Return True
          End If
          Return False
        End Get
      End Property

      ''' <summary>
      ''' GEN table, record, control, tab container and tab panel tags always count as panels.
      ''' GEN:MENU counts only when a component binding exists, the tag's NAME attribute names an
      ''' existing compositor, and the menu file exists on disk. That branch casts Me to HTMLItem,
      ''' so an item with that tag name must be one. Every other tag is not a panel.
      ''' </summary>
      Friend ReadOnly Property IsAPanel() As Boolean
        Get
          Dim menuItem As HTMLItem
          Dim menuName As String
          Dim menuPath As String
          Select Case TagName
            Case "GEN:TABLE", "GEN:RECORD"
              Return True
            Case "GEN:CONTROL", "GEN:TABCONTAINER", "GEN:TABPANEL"
              Return True
            Case "GEN:MENU"
              If Not IsNothing(Me.Editor.ComponentBinding) Then
                menuItem = CType(Me, HTMLItem)
                menuName = menuItem("NAME")
                If Me.Editor.ComponentBinding.IsCompositorExisting(menuName) Then
                  menuPath = menuItem.GetMenuPath()
                  If File.Exists(menuPath) Then
                    Return True
                  End If
                End If
              End If
              Return False
          End Select
          Return False
        End Get
      End Property

      Friend Sub IncrementHiddenCount()
        _isHiddenCount = _isHiddenCount + 1
      End Sub

      ''' <summary>
      ''' Pairs with IncrementHiddenCount; while the two stay balanced, IsTagHidden falls back to
      ''' its other tests once the count returns to zero.
      ''' </summary>
      Friend Sub DecrementHiddenCount()
        If _isHiddenCount >= 0 Then
          _isHiddenCount = _isHiddenCount - 1
        End If
      End Sub

      Friend ReadOnly Property IsGroupAHiddenSpecialOne() As Boolean
        Get
          Return TagName = "GEN:GROUP"
        End Get
      End Property

      ''' <summary>
      ''' The editor-wide ID-to-item table shared by every node. AddItem, RemoveItem and RenumberIDs
      ''' keep it in step.
      ''' </summary>
      Protected ReadOnly Property LookupTable() As Hashtable
        Get
          Return Me.Editor.LookupTable
        End Get
      End Property

      Friend ReadOnly Property TagName() As String
        Get
          Return _tagName
        End Get
      End Property

      Friend ReadOnly Property ID() As String
        Get
          Return _ID
        End Get
      End Property

      Friend Property ParentItem() As BaseItem
        Get
          Return _parentItem
        End Get
        Set(ByVal value As BaseItem)
          _parentItem = value
        End Set
      End Property

      ''' <summary>
      ''' Setting True marks the parent's HasDirtyChild. For any tag other than TABLE, TR, TD and TH
      ''' it also marks the parent dirty, which recurses. So a span inside a TD makes the TD dirty,
      ''' but the TR above only gets HasDirtyChild. A row going dirty also calls ForceSlowRender on
      ''' the editor. Setting False calls CleanAllChildren, which is empty here.
      ''' </summary>
      Friend Property IsDirty() As Boolean
        Get
          Return Boolean.Parse(_isDirty)
        End Get
        Set(ByVal value As Boolean)
          _isDirty = value.ToString()
          If value Then
            If Not IsNothing(_parentItem) Then
              _parentItem.HasDirtyChild = True
              Select Case TagName
                Case "TABLE", "TR", "TD", "TH"
                Case Else
                  ParentItem.IsDirty = True
              End Select
            End If
            If TagName = "TR" Then
              Me.Editor.ForceSlowRender()
            End If
          Else
            CleanAllChildren()
          End If
        End Set
      End Property

      Friend Overridable Sub CleanAllChildren()

      End Sub

      ''' <summary>
      ''' Set True by a child's IsDirty setter. Setting IsDirty False does not reset it.
      ''' </summary>
      Friend Property HasDirtyChild() As Boolean
        Get
          Return Boolean.Parse(_hasDirtyChild)
        End Get
        Set(ByVal value As Boolean)
          _hasDirtyChild = value.ToString()
        End Set
      End Property

      Friend Overridable ReadOnly Property IsStartTag() As Boolean
        Get
          Return False
        End Get
      End Property

      Friend Overridable ReadOnly Property IsSelectable() As Boolean
        Get
          Return False
        End Get
      End Property

      Friend Overridable ReadOnly Property IsText() As Boolean
        Get
          Return False
        End Get
      End Property

      Friend Overridable ReadOnly Property IsMarker() As Boolean
        Get
          Return False
        End Get
      End Property

      Friend Overridable ReadOnly Property IsHTML() As Boolean
        Get
          Return False
        End Get
      End Property

      Friend Overridable ReadOnly Property IsNested() As Boolean
        Get
          Return False
        End Get
      End Property

      Friend Overridable ReadOnly Property IsWhiteSpace(Optional ByVal treatNbspAsWhitespace As Boolean = True) As Boolean
        Get
          Return False
        End Get
      End Property

      ''' <summary>
      ''' Items other than cells hand the work to the cell that FindNearestCell returns. In this
      ''' base version, TD and TH fall through and do nothing.
      ''' </summary>
      Friend Overridable Sub DeleteAllMarkers()
        If Not TagName = "TD" And Not TagName = "TH" Then
          Dim cell As BaseItem = FindNearestCell()
          If Not IsNothing(cell) Then
            cell.DeleteAllMarkers()
          End If
        End If
      End Sub

      ''' <summary>
      ''' Hashtable.Add throws on a duplicate key, so each ID must be unique in the table being
      ''' built.
      ''' </summary>
      Friend Overridable Sub AddItemToLookupTable(ByRef table As Hashtable)
        table.Add(ID, Me)
      End Sub

      Friend Overridable Sub AddItemToLookupList(ByRef lookupList As ArrayList)
        lookupList.Add(Me)
      End Sub

      ''' <summary>
      ''' Items with an empty tag name never store a selection, but setting True still makes them
      ''' the editor's most recently selected item. Setting False leaves the editor's record as it
      ''' is.
      ''' </summary>
      Friend Property Selected() As Boolean
        Get
          Return _selected
        End Get
        Set(ByVal value As Boolean)
          If TagName <> "" Then
            _selected = value
          End If
          If value Then
            Me.Editor.MostRecentlySelectedItem(False) = Me
          End If
        End Set
      End Property

      ''' <summary>
      ''' True if this item or any ancestor is selected, checked by climbing to the root.
      ''' </summary>
      Friend ReadOnly Property IsSelectedIndirectly() As Boolean
        Get
          If Selected Then
            Return True
          End If
          If IsNothing(ParentItem) Then
            Return False
          End If
          Return ParentItem.IsSelectedIndirectly
        End Get
      End Property

      Friend Overridable Sub DeselectAll()
        Selected = False
      End Sub

      ''' <summary>
      ''' Moves the item here. If it has a different parent, the old parent's RemoveItem runs first;
      ''' that drops the ID from the lookup table and dirties the old parent. The ID is then
      ''' re-registered if missing, and this container is marked dirty. The base class keeps no
      ''' child list of its own.
      ''' </summary>
      Friend Overridable Sub AddItem(ByVal item As BaseItem)
        If item.ParentItem IsNot Me Then
          If Not IsNothing(item.ParentItem) Then
            item.ParentItem.RemoveItem(item)
          End If
          item.ParentItem = Me
        End If
        If IsNothing(Me.Editor.LookupTable(item.ID)) Then
          Me.Editor.LookupTable.Add(item.ID, item)
        End If
        IsDirty = True
      End Sub

      ''' <summary>
      ''' Detaches the item and drops its ID from the lookup table; the ContainsKey check makes
      ''' removing an unregistered item harmless.
      ''' </summary>
      Friend Overridable Sub RemoveItem(ByVal item As BaseItem)
        item.ParentItem = Nothing
        If Me.Editor.LookupTable.ContainsKey(item.ID) Then
          Me.Editor.LookupTable.Remove(item.ID)
        End If
        IsDirty = True
      End Sub

      ''' <summary>
      ''' Climbs the parent chain until a TD or TH is reached. In this base version the climb stops
      ''' there, and at the root when there is no cell ancestor.
      ''' </summary>
      Friend Overridable Sub FixUpCell(ByVal itemThatChanged As BaseItem)
        If Not TagName = "TD" And Not TagName = "TH" Then
          If Not IsNothing(ParentItem) Then
            ParentItem.FixUpCell(itemThatChanged)
          End If
        End If
      End Sub

      Friend Overridable Sub DeleteRowAndColumnIfEmpty(ByVal item As BaseItem)
      End Sub

      Friend Overridable Sub DeleteRowIfEmpty(ByVal item As BaseItem)
      End Sub

      Friend Overridable Sub DeleteColumnIfEmpty(ByVal item As BaseItem)
      End Sub

      ''' <summary>
      ''' Takes a new ID of the form IDPrefix plus a number, for example "LANRODEX" &amp; 7 gives "LANRODEX7".
      ''' The item always ends up registered, under its old ID if that is unchanged.
      ''' </summary>
      Friend Overridable Sub RenumberIDs()
        ' The item is registered under its current ID first, so the Remove below always has an
        ' entry to drop. If the new ID equals the current one, the registration stays and nothing
        ' is dirtied.
        Dim newItemID As String = IDPrefix & CStr(_editor.NewID())
        If Not Me.Editor.LookupTable.ContainsKey(_ID) Then
          Me.Editor.LookupTable.Add(_ID, Me)
        End If
        If _ID = newItemID Then
          Return
        End If
        IsDirty = True
        Me.Editor.LookupTable.Remove(_ID)
        _ID = newItemID
        ' Any other item registered under the new ID is evicted so this item owns the key. The
        ' following check then always adds it.
        If Me.Editor.LookupTable.ContainsKey(_ID) Then
          Me.Editor.LookupTable.Remove(_ID)
        End If
        If Not Me.Editor.LookupTable.ContainsKey(_ID) Then
          Me.Editor.LookupTable.Add(_ID, Me)
        End If
        ' Called only after the ID has changed, so the tag's markup can pick up the new ID; the
        ' base version is empty.
        UpdateIDAttributes()
      End Sub

      ''' <summary>
      ''' True for TD or TH regardless of content. IsTRTagComplete below requires a TR whose parent
      ''' is a TABLE.
      ''' </summary>
      Friend Function IsTDTagComplete() As Boolean
        If Not TagName = "TD" And Not TagName = "TH" Then
          Return False
        End If
        Return True
      End Function

      Friend Function IsTRTagComplete() As Boolean
        If TagName <> "TR" Then
          Return False
        End If
        If Not IsNothing(ParentItem) AndAlso ParentItem.TagName = "TABLE" Then
          Return True
        End If
        Return False
      End Function

      Friend Overridable Sub UpdateIDAttributes()
      End Sub

      ''' <summary>
      ''' The base version only records that it ran, through AppendedLayoutHTML, and writes nothing
      ''' to the builder.
      ''' </summary>
      Friend Overridable Sub AppendLayoutHTML(ByRef builder As StringBuilder, Optional ByVal IDToOverride As String = "", Optional ByRef HTMLToOverride As String = "")
        AppendedLayoutHTML = True
      End Sub

      ''' <summary>
      ''' Hidden items contribute nothing. Any exception from layout rendering goes to the editor's
      ''' HandleException instead of reaching the caller.
      ''' </summary>
      Friend Overridable Sub AppendPreviewHTML(ByRef builder As StringBuilder)
        Try
          If IsTagHidden Then
            Return
          End If
          Me.AppendLayoutHTML(builder)
        Catch ex As Exception
          Me.Editor.HandleException(ex)
        End Try
      End Sub

      ''' <summary>
      ''' The base version has no children, so it appends only itself, under the same hidden check
      ''' and exception handling.
      ''' </summary>
      Friend Overridable Sub AppendChildrenPreviewHTML(ByRef builder As StringBuilder)
        Try
          If IsTagHidden Then
            Return
          End If
          AppendPreviewHTML(builder)
        Catch ex As Exception
          Me.Editor.HandleException(ex)
        End Try
      End Sub

      Friend Overridable Function GetNumberOfGENStartTags() As Integer
        Return 0
      End Function

      Friend Overridable Function GetNumberOfGENFieldLabelStartTags() As Integer
        Return 0
      End Function

      Friend Overridable Function GetNumberOfGENFieldValueStartTags() As Integer
        Return 0
      End Function

      Friend Overridable Function GetNumberOfGENFieldFilterStartTags() As Integer
        Return 0
      End Function

      Friend Overridable Function FindItemByGENStartTagIndex(ByVal GENStartTagIndex As Integer, ByRef item As BaseItem) As Boolean
        Return False
      End Function

      ''' <summary>
      ''' Called once per item during a walk, with the flags and results threaded through ByRef. A
      ''' selected item whose tag matches sets foundSelectedItem, as does any selected GEN: tag when
      ''' a GEN: tag is wanted. Unselected, selectable start tags of the wanted name become
      ''' previousItem until then (the last one wins) and nextItem afterwards (the first one wins).
      ''' Example: visiting TD1, TD2 (selected), TD3, TD4 gives previous TD1 and next TD3.
      ''' </summary>
      Friend Overridable Sub FindNearestUnselectedItem(ByVal desiredTagName As String, ByRef foundSelectedItem As Boolean, ByRef previousItem As BaseItem, ByRef nextItem As BaseItem)
        If Me.Selected Then
          If foundSelectedItem = False Then
            If desiredTagName = Me.TagName Then
              foundSelectedItem = True
            ElseIf desiredTagName.StartsWith("GEN:") AndAlso Me.TagName.StartsWith("GEN:") Then
              foundSelectedItem = True
            End If
          End If
        Else
          If Me.IsStartTag Then
            If desiredTagName = Me.TagName Then
              If Me.IsSelectable Then
                If foundSelectedItem Then
                  If IsNothing(nextItem) Then
                    nextItem = Me
                  End If
                Else
                  previousItem = Me
                End If
              End If
            End If
          End If
        End If
      End Sub

      ''' <summary>
      ''' A leaf returns itself and its index only when the ID is exactly IDPrefix; otherwise it
      ''' reports False and leaves item and index untouched.
      ''' </summary>
      Friend Overridable Function FindItem(ByVal itemID As String, ByRef item As BaseItem, ByRef index As Integer) As Boolean
        If itemID = IDPrefix Then
          item = Me
          index = ItemIndex()
          Return True
        End If
        Return False
      End Function

      ''' <summary>
      ''' Reports a match only for index 0 and never assigns item.
      ''' </summary>
      Friend Overridable Function FindItem(ByVal targetIndex As Integer, ByRef item As BaseItem) As Boolean
        Return targetIndex = 0
      End Function

      Friend Overridable Function FindRowByID(ByVal itemID As String, ByRef row As BaseItem, ByRef foundRowIndex As Integer) As Boolean
        Return False
      End Function

      Friend Overridable Function FindRowByIndex(ByVal targetRowIndex As Integer, ByRef row As BaseItem, Optional ByVal ignoreSpan As Boolean = False) As Boolean
        Return False
      End Function

      Friend Overridable Function GetNumberOfRows() As Integer
        Return 0
      End Function

      Friend Overridable Function GetNumberOfColumns() As Integer
        Return 0
      End Function

      Friend Overridable Function GetMinimumNumberOfColumns() As Integer
        Return 0
      End Function

      Friend Overridable Function FindColumnByRowAndColumn(ByVal targetRowIndex As Integer, ByVal targetColumnIndex As Integer, ByRef cell As NestedHTMLItem) As Boolean
        Return False
      End Function

      Friend Overridable Function FindColumnByID(ByVal itemID As String, ByRef cell As BaseItem, ByRef cellIndex As Integer) As Boolean
        Return False
      End Function

      Friend Overridable Function FindColumnByIndex(ByVal cellIndex As Integer, ByRef cell As BaseItem, Optional ByVal ignoreSpan As Boolean = False) As Boolean
        Return False
      End Function

      ''' <summary>
      ''' Asks the parent to drop this item through DeleteChild, then marks itself dirty, which also
      ''' climbs the parent chain.
      ''' </summary>
      Friend Overridable Function Delete() As Boolean
        If Not IsNothing(ParentItem) Then
          ParentItem.DeleteChild(Me)
        End If
        IsDirty = True
      End Function

      Protected Overridable Function DeleteChild(ByVal item As BaseItem) As Boolean
        IsDirty = True
      End Function

      Friend Overridable Function DeleteAllChildren() As Boolean
        IsDirty = True
      End Function

      Friend Overridable Sub SelectAllChildren()
      End Sub

      ''' <summary>
      ''' Same lookup as HTMLItem's version: the parent searches for this ID, and both not found and
      ''' no parent give 0.
      ''' </summary>
      Friend Overridable Function ItemIndex() As Integer
        If Not IsNothing(ParentItem) Then
          Dim index As Integer
          Dim parent As BaseItem = Nothing
          index = 0
          If ParentItem.FindItem(ID, parent, index) Then
            Return index
          End If
        End If
        Return 0
      End Function

      ''' <summary>
      ''' Climbs to the nearest ancestor that overrides this to know its column; at the root it
      ''' gives 0. RowIndex works the same way.
      ''' </summary>
      Friend Overridable Function ColumnIndex() As Integer
        If Not IsNothing(ParentItem) Then
          Return ParentItem.ColumnIndex()
        End If
        Return 0
      End Function

      Friend Overridable Function GENStartTagIndex(ByVal item As BaseItem) As Integer
        Return 0
      End Function

      Friend Overridable Function RowIndex() As Integer
        If Not IsNothing(ParentItem) Then
          Return ParentItem.RowIndex()
        End If
        Return 0
      End Function

      ''' <summary>
      ''' A selected cell takes precedence; a tag is searched for only when no cell is found.
      ''' FindFirstSelectedItem below uses the same order.
      ''' </summary>
      Friend Function FindMostRecentlySelectedItem() As BaseItem
        Dim item As BaseItem = FindMostRecentlySelectedCell()
        If IsNothing(item) Then
          item = FindMostRecentlySelectedTag()
        End If
        Return item
      End Function

      Friend Overridable Function FindMostRecentlySelectedCell() As BaseItem
        Return Nothing
      End Function

      Friend Overridable Function FindMostRecentlySelectedTag() As BaseItem
        Return Nothing
      End Function

      Friend Overridable Function FindLastSelectableTag() As BaseItem
        Return Nothing
      End Function

      Friend Function FindFirstSelectedItem() As BaseItem
        Dim item As BaseItem = FindFirstSelectedCell()
        If IsNothing(item) Then
          item = FindFirstSelectedTag()
        End If
        Return item
      End Function

      Friend Overridable Function FindFirstSelectedTag() As BaseItem
        If Selected Then
          Return Me
        End If
        Return Nothing
      End Function

      Friend Overridable Function FindFirstSelectedCell() As BaseItem
        Return Nothing
      End Function

      Friend Overridable Function FindFirstSelectableTag() As BaseItem
        Return Nothing
      End Function

      Friend Overridable Function FindPreviousSelectableTag(ByVal item As BaseItem) As BaseItem
        Return Nothing
      End Function

      Friend Overridable Function FindPreviousRowSelectableTag(ByVal currentRow As BaseItem, ByVal currentCell As BaseItem) As BaseItem
        Return Nothing
      End Function

      Friend Overridable Function FindNextSelectableTag(ByVal item As BaseItem) As BaseItem
        Return Nothing
      End Function

      Friend Overridable Function FindNextRowSelectableTag(ByVal currentRow As BaseItem, ByVal currentCell As BaseItem) As BaseItem
        Return Nothing
      End Function

      ''' <summary>
      ''' A leaf has no nestable children, so these checks hold trivially.
      ''' </summary>
      Friend Overridable Function AreAllNestableChildrenSelectedOrEmpty() As Boolean
        Return True
      End Function

      Friend Overridable Function AreAllNestableChildrenSelected() As Boolean
        Return True
      End Function

      Friend Overridable Function AreAnyNestableChildrenSelected() As Boolean
        Return True
      End Function

      Friend Overridable Function AreAllChildrenEmpty(Optional ByVal ignoreTotalsHeadings As Boolean = False) As Boolean
        Return True
      End Function

      ''' <summary>
      ''' Items that are not GEN: tags, and end tags, count as satisfied; a GEN: start tag counts
      ''' only when it is itself selected.
      ''' </summary>
      Friend Overridable Function AreAllGENStartTagsSelected() As Boolean
        Return Not TagName.StartsWith("GEN:") OrElse Not IsStartTag OrElse Selected
      End Function

      ''' <summary>
      ''' The base version assumes text is present; items that hold only whitespace must override
      ''' this to say so.
      ''' </summary>
      Friend Overridable Function IsThereNonWhitespaceText() As Boolean
        Return True
      End Function

#End Region

    End Class

  End Class

End Namespace
