' Inserts HTML fragments into the page layout being edited, then rebuilds the editor from the
' regenerated markup. InsertAtTop and InsertFieldValueHTML both start from the layout text that
' _HTML.AppendLayoutHTML writes into a StringBuilder, splice in the new fragment, and pass the
' result to ReloadHTML. ReloadHTML resets the editor, stores the text in the file buffers and
' parses it again. InsertFieldValueHTML can also insert into the nearest table cell of the
' selected item, using the last toolbox target and drop direction to choose the position. The Get
' helpers read table, field, sort and data source settings from the compositor that
' ComponentBinding holds for a record or tag name.
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Drawing
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms
Imports System.Security.Permissions
Imports BaseClasses
Imports BaseClasses.Utils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI.PageBuilder

    Partial Friend Class HTMLEditor
        Implements HTMLUpdator


        ''' <summary>
        ''' Path of the file being edited; ReloadHTML copies it before Inititalize and restores it
        ''' afterwards, so the path set before a reload is the one kept.
        ''' </summary>
        Private _fullFilePath As String
        ''' <summary>
        ''' Current layout text; ReloadHTML sets it together with _fileBufferArray so the string and
        ''' the char array always hold the same content.
        ''' </summary>
        Private _fileBuffer As String
        Private _fileBufferArray() As Char

        ''' <summary>
        ''' Returned by ComponentBinding; every Get helper below dereferences it, so it must be set
        ''' before any of them is called.
        ''' </summary>
        Private _componentBinding As ComponentDefinition

        'this flag is used to scroll the selected object into view 
        'when ever a selection operation is done

        Private _lastToolboxTarget As String
        ''' <summary>
        ''' Read by InsertFieldValueHTML only when the caller passes index 0, to decide whether the
        ''' new item goes first, after the target, or near the end of the cell.
        ''' </summary>
        Private _lastToolboxTargetDropDirection As DragDirection

#Region "Insert objects at top of the page and select a single object"


        ''' <summary>
        ''' Puts html right after any DOCTYPE declaration, or at position 0 when there is none or
        ''' ignoreDoctype is True, then reloads the editor. Returns False on any exception.
        ''' </summary>
        Friend Function InsertAtTop(ByVal html As String, _
                                    Optional ByVal ignoreDoctype As Boolean = False) As Boolean


            Try
                Dim html2 As New System.Text.StringBuilder()


                'append HTML into the scratch pad
                _HTML.AppendLayoutHTML(html2, "", "")

                ' Example: the text "<!DOCTYPE html>\r\n<html>" gives found 0 and ">" at 14, so
                ' len is 15. The CrLf starts at 15, so len becomes 17 and the insert lands just
                ' before "<html>". If no ">" follows the DOCTYPE, IndexOf returns -1 and len is 0,
                ' so html is inserted at the very start.
                Dim len As Integer = 0
                If Not ignoreDoctype Then
                    'skip the DOCTYPE declaration if present
                    'can be <!DOCTYPE html
                    'or <!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
                    Dim tmpFileBuffer As String = html2.ToString()
                    Dim found As Integer = tmpFileBuffer.IndexOf("<!DOCTYPE ", StringComparison.InvariantCulture)
                    If found >= 0 Then
                        len = tmpFileBuffer.IndexOf(">", found, StringComparison.InvariantCulture) + 1
                        If tmpFileBuffer.IndexOf(ControlChars.CrLf, len, StringComparison.InvariantCulture) = len Then
                            len += 2
                        End If
                    End If
                End If

                ' The fragment goes into the freshly generated layout text, not into _fileBuffer,
                ' so the reload reflects the layout's current state.
                html2.Insert(len, html)

                ' Update smart book editor data

                ReloadHTML(html2.ToString())

                InsertAtTop = True

            Catch ex As Exception

                InsertAtTop = False

            End Try

        End Function

        ''' <summary>
        ''' Inserts a fragment either into the nearest cell of the selected item or, when there is
        ''' no usable selection, before the closing form tag. It then reloads or reselects and
        ''' returns whether the insert happened. Any exit, including the early ones, passes through
        ''' the Finally block.
        ''' </summary>
        Friend Function InsertFieldValueHTML(ByVal html As String, _
                    Optional ByVal isSingleItem As Boolean = False, Optional ByVal fixUp As Boolean = False, _
                    Optional ByVal tag As String = "", Optional ByVal index As Integer = 0) As Boolean

            InsertFieldValueHTML = False

            Dim returnFlag As Boolean = False

            Try
                ' Paired with EndEdit in the Finally block, so every return path, including the
                ' TabContainer refusal and the no-cell path, closes the edit.
                BeginEdit(False)


                ' With no tag given, the text between the first "<" and the next space becomes the
                ' tag. Example: "<gen:FieldValue Name=..." has "<" at 0 and a space at 15, giving
                ' "GEN:FIELDVALUE". A fragment such as "<br/>", with no space after the tag name,
                ' leaves tag empty.
                If tag = "" Then
                    Dim indexOpen As Integer = html.IndexOf("<", StringComparison.InvariantCulture)
                    If indexOpen >= 0 Then
                        Dim indexSpace As Integer = html.IndexOf(" ", indexOpen, StringComparison.InvariantCulture)
                        If indexSpace >= 0 Then
                            If indexSpace - indexOpen - 1 > 0 Then
                                tag = html.Substring(indexOpen + 1, indexSpace - indexOpen - 1).ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                            End If
                        End If
                    End If
                End If

                Const TableTag As String = "<TABLE"
                Const TrTag As String = "<TR"
                Const TdTag As String = "<TD"
                tag = tag.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                Dim html_UCase As String = html.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

                If tag = "GEN:CONTROL" Then
                    'is a gen_control tag
                    'mean that it is a macro and that we will need
                    'to find the container where the tag can be inserted
                    'search in the macro html and get the name
                    'of the first gen or asp control

                End If

                ' Any value passed in for isSingleItem is overwritten here. A fragment counts as
                ' multiple items if it has a table, row or cell tag, or more than one closing tag.
                ' Example: "<span>a</span><b>c</b>" has "</" at 7 and last at 19, so it is
                ' multiple. "<span>a</span>" has one closing tag, so it is single.
                If html_UCase.IndexOf(TableTag, StringComparison.InvariantCulture) >= 0 _
                            OrElse html_UCase.IndexOf(TrTag, StringComparison.InvariantCulture) >= 0 _
                            OrElse html_UCase.IndexOf(TdTag, StringComparison.InvariantCulture) >= 0 _
                            OrElse html_UCase.IndexOf("<TH", StringComparison.InvariantCulture) >= 0 _
                            OrElse _
                            (html_UCase.IndexOf("</", StringComparison.InvariantCulture) > 0 AndAlso html_UCase.LastIndexOf("</", StringComparison.InvariantCulture) <> html_UCase.IndexOf("</", StringComparison.InvariantCulture)) _
                            OrElse tag = "GEN:CONTROL" Then

                    'contains more than a single node
                    'contains more than a single container
                    isSingleItem = False
                Else
                    isSingleItem = True
                End If

                ' For single items the toolbox target replaces the current selection. A Nothing
                ' target is turned into "" first so the lookup table is never indexed with
                ' Nothing.
                Dim selectedItem As BaseItem = Me.MostRecentlySelectedItem(False)

                If IsNothing(_lastToolboxTarget) Then
                    _lastToolboxTarget = ""
                End If
                If isSingleItem Then
                    selectedItem = CType(_lookupTable.Item(_lastToolboxTarget), BaseItem)
                End If

                Dim targetCell As NestedHTMLItem = Nothing

                ' Rejected with a message before anything is changed. The Finally block still runs
                ' EndEdit and RestoreFocus.
                If Not IsNothing(selectedItem) AndAlso BaseClasses.Utils.StringUtils.InvariantUCase(selectedItem.TagName).Equals("GEN:TABCONTAINER") Then
                    MessageBox.Show("This control cannot be placed inside a TABCONTAINER. TabContainer tags only allow TABPANELS within them.", "Unable to Insert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    InsertFieldValueHTML = False
                    Exit Function
                End If

                If Not IsNothing(selectedItem) Then
                    targetCell = selectedItem.FindNearestCell()
                End If

                ' The search for NAME=" is case-sensitive, so only that exact uppercase form is
                ' found. Example: NAME="Qty1" yields "Qty1". The name is used later to find and
                ' select the inserted control.
                Dim targetName As String = ""
                Dim indexOfNAME_EQUAL_QUOTE As Integer = html.IndexOf("NAME=""", StringComparison.InvariantCulture)
                If indexOfNAME_EQUAL_QUOTE >= 0 Then
                    Dim indexOfQuote As Integer = html.IndexOf("""", indexOfNAME_EQUAL_QUOTE + "NAME=""".Length, StringComparison.InvariantCulture)
                    If indexOfQuote >= 0 Then
                        targetName = html.Substring(indexOfNAME_EQUAL_QUOTE + "NAME=""".Length, indexOfQuote - indexOfNAME_EQUAL_QUOTE - "NAME=""".Length)
                    End If
                End If

                ' Without a selection or an enclosing cell, the fragment goes just before the
                ' closing form tag, or at the end if there is none. If GetInsertLocation returns
                ' -1, nothing is reloaded.
                If IsNothing(selectedItem) OrElse IsNothing(targetCell) Then
                    Dim html2 As New System.Text.StringBuilder()
                    'append HTML into the scratch pad
                    _HTML.AppendLayoutHTML(html2, "", "")
                    Dim insertLocation As Integer = Me.GetInsertLocation(html2.ToString())
                    If insertLocation >= 0 Then
                        ReloadHTML(html2.ToString().Insert(insertLocation, html))
                    End If
                    Dim item1 As BaseItem = Me.FindGENItemByName(targetName)
                    If Not IsNothing(item1) Then
                        item1.Selected = True
                    End If

                    Me.RestoreFocus()
                    returnFlag = True
                    InsertFieldValueHTML = returnFlag
                    Exit Function
                End If

                ' The current selection is cleared before the tree is changed, so only the
                ' inserted item, or its container, ends up selected.
                Me.DeselectAll(False)

                ' Insert item

                Dim pageInfo As Designer.PageBuilder.PageInfo = Me.GetPageInfo()

                ' The new item gets a fresh id made from the prefix "LANRODEX" plus NewID and is
                ' created under targetCell with the raw html.
                Dim targetItem As HTMLItem = New HTMLItem(Me, targetCell, "LANRODEX" & NewID().ToString(), tag, True, html)

                ' An explicit nonzero index wins. Otherwise: Above gives 0; Below gives the
                ' selected item's own index when it is a single GEN: item, or the cell's last
                ' index otherwise; Right gives the position after the selected item.
                If index = 0 Then
                    Select Case _lastToolboxTargetDropDirection
                        Case DragDirection.Above
                            index = 0
                        Case DragDirection.Below
                            If isSingleItem AndAlso selectedItem.TagName.StartsWith("GEN:") Then
                                index = selectedItem.ItemIndex()
                            Else
                                index = targetCell.ItemList.Count - 1

                            End If
                        Case DragDirection.Right
                            index = selectedItem.ItemIndex() + 1
                    End Select
                End If
                ' The index is clamped to the range 0 to the item count, so it can also mean
                ' "append". Example: with 3 items and index 7, the index becomes 3.
                If index < 0 Then
                    index = 0
                End If
                If index > 0 Then
                    Dim numItems As Integer = targetCell.ItemList.Count
                    If index > numItems Then
                        index = numItems
                    End If
                End If

                ' this is used to check if fieldbox or something else is being inserted into a panel
                Dim origTargetIndex As Integer = Me.GetPanelIndex(targetItem)

                Dim selectedItemIndex As Integer = Me.GetPanelIndex(selectedItem)
                Dim selectedItemCell As BaseItem = selectedItem.FindNearestCell()

                ' When the selected item is not a panel and its cell holds the new item, the panel
                ' is moved into that cell instead of inserting at index. The result of
                ' MovePanelToCell becomes the return value.
                If (Not selectedItem.IsAPanel) AndAlso Not IsNothing(selectedItemCell) AndAlso IsItemADescendent(targetItem, selectedItemCell) Then
                    returnFlag = MovePanelToCell(origTargetIndex, selectedItemCell)
                Else

                    targetCell.InsertItem(index, targetItem)
                    returnFlag = True
                End If

                ' The scroll flags are saved so the selection changes below cannot leave them
                ' altered on the single-item path.
                Dim tmpScrollFlag As Boolean = _scrollIntoView
                Dim tmpScrollFlagVal As Boolean = _scrollIntoViewFlag


                If isSingleItem Then
                    'if container is ASP_Panel
                    'then select the container instead of the item
                    'this done so that the extended RAD property box can get
                    'invoked for the container
                    If tag.StartsWith("ASP:") Then
                        If Not IsNothing(targetCell) Then
                            targetCell.Selected = True
                        End If

                    Else
                        Dim item As BaseItem = Me.FindGENItemByName(targetName)
                        If Not IsNothing(item) Then
                            item.Selected = True
                        End If
                    End If
                    _scrollIntoView = tmpScrollFlag
                    _scrollIntoViewFlag = tmpScrollFlagVal
                Else
                    ' For multi-node fragments the whole layout is regenerated and parsed again,
                    ' so the nested markup becomes real editor items before the named control is
                    ' selected.
                    Dim html2 As New System.Text.StringBuilder()
                    'append HTML into the scratch pad
                    _HTML.AppendLayoutHTML(html2, "", "")

                    ' Update smart book editor data
                    ReloadHTML(html2.ToString())
                    Dim item1 As BaseItem = Me.FindGENItemByName(targetName)
                    If Not IsNothing(item1) Then
                        item1.Selected = True
                    End If

                End If

                InsertFieldValueHTML = returnFlag

            Catch ex As Exception

                ' Errors are reported through HandleException and the function returns False.
                ' Edits made before the failure are not rolled back here.
                HandleException(ex)

                InsertFieldValueHTML = False

            Finally

                EndEdit(True, True)
                RestoreFocus()
            End Try

        End Function

#End Region

        ''' <summary>
        ''' Returns the offset where new page content should go: the start of the first "&lt;/form",
        ''' found without regard to case, or the text length when there is none. Nothing gives -1.
        ''' Example: "&lt;form&gt;&lt;/FORM&gt;" gives 6.
        ''' </summary>
        Private Function GetInsertLocation(ByVal htmlLayout As String) As Integer

            If IsNothing(htmlLayout) Then
                Return -1
            End If

            Dim closeForm As Integer = BaseClasses.Utils.StringUtils.InvariantUCase(htmlLayout).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("</form"), StringComparison.InvariantCulture)
            If closeForm = -1 Then
                closeForm = htmlLayout.Length
            End If
            Return closeForm

        End Function

        'Load the file given into the editor
        Private Sub ReloadHTML(ByVal html As String)

            ' Collapsed groups are read before Inititalize and reapplied after parsing, so the
            ' user's collapsed state survives the rebuild.
            Dim collapsedGroups As String = GetCollapsedGroups()

            Dim tempFullFilePath As String = _fullFilePath

            Inititalize(True, False, False) ' cleanup stuff
            _fullFilePath = tempFullFilePath

            ' Both buffers are set after the reset and before ParseLayoutHTML, so the parse runs
            ' on the new text.
            _fileBuffer = html
            _fileBufferArray = _fileBuffer.ToCharArray()
            ParseLayoutHTML()

            SetCollapsedGroups(collapsedGroups, True)

        End Sub

        Friend ReadOnly Property ComponentBinding() As ComponentDefinition
            Get
                Return _componentBinding
            End Get
        End Property

        ''' <summary>
        ''' queryDef is set to Nothing first, so callers get Nothing when no compositor exists for
        ''' recordName.
        ''' </summary>
        Private Sub GetQueryDef(ByVal recordName As String, ByRef queryDef As ComponentDefinitionTypes.QueryDefinition)
            queryDef = Nothing

            If ComponentBinding.IsCompositorExisting(recordName) Then
                Dim componentAttributeGroup As ComponentAttributeGroup = _
                    PagePropertiesPageUtils.GetCompositor(ComponentBinding, recordName)
                queryDef = componentAttributeGroup.GetQueryDefinition()
            End If
        End Sub


        ''' <summary>
        ''' Both outputs start as "" and are replaced only by properties that exist. A compositor
        ''' with just one of them leaves the other empty.
        ''' </summary>
        Private Sub GetDataSource(ByVal recordName As String, ByRef dataSource As String, ByRef dataSourceArg As String)
            dataSource = ""
            dataSourceArg = ""

            If ComponentBinding.IsCompositorExisting(recordName) Then
                Dim componentAttributeGroup As ComponentAttributeGroup = _
                    PagePropertiesPageUtils.GetCompositor(ComponentBinding, recordName)
                If componentAttributeGroup.IsPropertyExists("InternalUse:DataSource", False) Then
                    dataSource = componentAttributeGroup.GetPropertyString("InternalUse:DataSource", True, Nothing)
                End If
                If componentAttributeGroup.IsPropertyExists("InternalUse:DataSourceArg", False) Then
                    dataSourceArg = componentAttributeGroup.GetPropertyString("InternalUse:DataSourceArg", True, Nothing)
                End If

            End If
        End Sub

        ''' <summary>
        ''' DataReaderSortBy fills the default order and DataReaderAlwaysSortBy the secondary one.
        ''' Either stays "" when the compositor or property is missing.
        ''' </summary>
        Private Sub GetSortOrder(ByVal recordName As String, ByRef defaultSortOrder As String, ByRef secondarySortOrder As String)
            defaultSortOrder = ""
            secondarySortOrder = ""

            If ComponentBinding.IsCompositorExisting(recordName) Then
                Dim componentAttributeGroup As ComponentAttributeGroup = _
                    PagePropertiesPageUtils.GetCompositor(ComponentBinding, recordName)
                If componentAttributeGroup.IsPropertyExists("DataReaderSortBy", False) Then
                    defaultSortOrder = componentAttributeGroup.GetPropertyString("DataReaderSortBy", True, Nothing)
                End If
                If componentAttributeGroup.IsPropertyExists("DataReaderAlwaysSortBy", False) Then
                    secondarySortOrder = componentAttributeGroup.GetPropertyString("DataReaderAlwaysSortBy", True, Nothing)
                End If

            End If
        End Sub

        ''' <summary>
        ''' The first source found wins: the Table attribute, then the Table property, then
        ''' InternalUse:Table, then the table token of a default text date filter. If none applies,
        ''' the result stays "".
        ''' </summary>
        Private Sub GetTableName(ByVal tagName As String, ByRef tableName As String)
            tableName = ""

            If ComponentBinding.IsCompositorExisting(tagName) Then
                Dim componentAttributeGroup As ComponentAttributeGroup = _
                    PagePropertiesPageUtils.GetCompositor(ComponentBinding, tagName)
                If componentAttributeGroup.IsAttributePresent("Table") Then
                    tableName = componentAttributeGroup.GetAttribute("Table", Nothing)

                ElseIf componentAttributeGroup.IsPropertyExists("Table", False) Then
                    tableName = componentAttributeGroup.GetPropertyString("Table", True, Nothing)

                ElseIf componentAttributeGroup.IsPropertyExists("InternalUse:Table", False) Then
                    tableName = componentAttributeGroup.GetPropertyString("InternalUse:Table", True, Nothing)

                ElseIf componentAttributeGroup.IsPropertyExists(PrefixTextDateFilter, False) Then
                    Dim textDateFilter As String
                    textDateFilter = componentAttributeGroup.GetPropertyString(PrefixTextDateFilter, True, Nothing)
                    If textDateFilter.StartsWith("%LANRODEX_DEFAULT%") Then
                        ' "%LANRODEX_DEFAULT%Orders%OrderDate%" splits into "", "LANRODEX_DEFAULT",
                        ' "Orders", "OrderDate", "". Token 2 is the table and token 3 is the
                        ' field.
                        Dim tokens() As String = textDateFilter.Split("%"c)
                        ' At least four tokens are needed before token 2 is read. A value such as
                        ' "%LANRODEX_DEFAULT%" alone splits into three and leaves tableName empty.
                        If tokens.Length >= 4 Then
                            tableName = tokens(2)
                        End If
                    End If

                End If
            End If
        End Sub

        ''' <summary>
        ''' Same order as GetTableName, using the Field attribute or properties. For a default text
        ''' date filter the field is token 3. Example: "%LANRODEX_DEFAULT%Orders%OrderDate%" gives
        ''' "OrderDate".
        ''' </summary>
        Private Sub GetFieldName(ByVal tagName As String, ByRef fieldName As String)
            fieldName = ""

            If ComponentBinding.IsCompositorExisting(tagName) Then
                Dim componentAttributeGroup As ComponentAttributeGroup = _
                    PagePropertiesPageUtils.GetCompositor(ComponentBinding, tagName)
                If componentAttributeGroup.IsAttributePresent("Field") Then
                    fieldName = componentAttributeGroup.GetAttribute("Field", Nothing)

                ElseIf componentAttributeGroup.IsPropertyExists("Field", False) Then
                    fieldName = componentAttributeGroup.GetPropertyString("Field", True, Nothing)

                ElseIf componentAttributeGroup.IsPropertyExists("InternalUse:Field", False) Then
                    fieldName = componentAttributeGroup.GetPropertyString("InternalUse:Field", True, Nothing)

                ElseIf componentAttributeGroup.IsPropertyExists(PrefixTextDateFilter, False) Then
                    Dim textDateFilter As String
                    textDateFilter = componentAttributeGroup.GetPropertyString(PrefixTextDateFilter, True, Nothing)
                    If textDateFilter.StartsWith("%LANRODEX_DEFAULT%") Then
                        Dim tokens() As String = textDateFilter.Split("%"c)
                        ' The length check guards tokens(3). Filters that do not start with the
                        ' default marker leave fieldName as "".
                        If tokens.Length >= 4 Then
                            fieldName = tokens(3)
                        End If
                    End If

                End If
            End If
        End Sub

    End Class

End Namespace
