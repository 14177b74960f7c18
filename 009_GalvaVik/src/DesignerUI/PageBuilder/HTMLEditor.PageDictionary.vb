' Builds the page model (PageInfo) by walking the editor's item list once. GEN: tags become
' records, control containers, field values, labels, filters, totals, searches and buttons, and
' every GEN name met is counted in the model's master dictionary. A current-record pointer follows
' the nesting of GEN:RECORD and GEN:TABLE start and end tags, so a field-level tag joins the
' innermost open record unless its name points at another record's table. A second pass over the
' finished records matches labels to values, sets layout flags and resolves parent links from
' component queries. The result is cached in _pageinfo, and a flag stops re-entrant rebuilds.
#Region "Imports statements"

Imports GalvaVik.Designer.Utility
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Reflection

Imports BaseClasses
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils

Imports GalvaVik.Designer
Imports GalvaVik.Designer.PanelTemplate
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes

#End Region

Namespace DesignerUI.PageBuilder

    Partial Friend Class HTMLEditor
        Implements HTMLUpdator

#Region "PAGEDICTIONARY support"

        ''' <summary>
        ''' Returns the cached model when it is still usable and otherwise rebuilds it. The checks
        ''' run in a fixed order: re-entrancy first, then cache validity, then finish-processing. If
        ''' the build throws, HandleException is called and the function returns Nothing, while the
        ''' older _pageinfo stays in the field.
        ''' </summary>
        Friend Function GetPageInfo() As Designer.PageBuilder.PageInfo
            ' A call that re-enters while a build is running gets the previous model, which is
            ' Nothing during the very first build, instead of starting a second walk over the same
            ' shared fields.
            If _gettingPageInfo Then
                Return _pageinfo
            End If
            ' The cache counts as valid only if no rebuild was forced, a model exists and no edit
            ' is counted as running. With _editsInProgress above zero the model is rebuilt on
            ' every call, even when nothing was forced.
            If Not _forcePageInfoRebuild AndAlso Not IsNothing(_pageinfo) AndAlso _editsInProgress = 0 Then
                'we already have a valid page info
                Return _pageinfo
            End If
            ' While finishing is in progress, any existing model is returned even if it is stale
            ' or a rebuild was forced. Only when no model exists at all does the build go ahead
            ' during finishing.
            If _finishProcessingInProgress AndAlso Not IsNothing(_pageinfo) Then
                Return _pageinfo
            End If
            Try
                ' The flag is raised inside the Try so that the Finally block lowers it on every
                ' exit, including the exception path. Without that, every later call would return
                ' the old model forever.
                _gettingPageInfo = True

                ' The lookup data is refreshed before LookupList() is read, because the walk below
                ' depends on the list order matching the nesting of the tags on the page.
                UpdateLookupTable()

                ' The new model is built aside and stored in _pageinfo only at the very end, so a
                ' failed build leaves the previous model in place for later calls.
                Dim newPageInfo As New Designer.PageBuilder.PageInfo(FullFilePath)
                ' The walk relies on each start tag coming before its contents and each end tag
                ' coming after them. The record nesting kept in currentRecord is derived purely
                ' from that order.
                Dim currentItemsList As ArrayList = LookupList()
                'currentItemsList is list of all items on this page
                Dim currentder As BaseItem

                ' This is the innermost open GEN:RECORD or GEN:TABLE, or Nothing outside any
                ' record. Field, filter, total, search, selection, text and pagination tags are
                ' skipped while it is Nothing.
                Dim currentRecord As RecordInfo = Nothing
                ' These three values live across loop iterations. templateName in particular keeps
                ' the NAME of the most recent GEN:TEMPLATE tag and is copied into every record
                ' created after it, until another template tag replaces it.
                Dim type As String = ""
                Dim file As String = ""
                Dim templateName As String = ""

                Dim hmitem As HTMLItem

                For Each currentder In currentItemsList
                    ' Only items whose tag name begins with the upper-case "GEN:" prefix take this
                    ' branch. All other items are scanned further down for GEN tags embedded in
                    ' their HTML text.
                    If currentder.TagName.StartsWith("GEN:") Then
                        hmitem = CType(currentder, HTMLItem)
                        ' Every GEN item, start or end tag, has its raw HTML checked against the
                        ' idname pattern and any match is added to the model under that key.
                        newPageInfo.CheckRegexAndAdd(hmitem.TagHTML, RXidname, "idname")
                        If currentder.IsStartTag Then
                            'Start tag
                            Dim namepiece As String = hmitem("NAME")
                            ' The NAME attribute is upper-cased with the invariant culture to form
                            ' the master dictionary key. tempicount records that key's count
                            ' before the tag is handled, so the check after the Select can tell
                            ' whether the handling changed it.
                            Dim tempPiece As String = namepiece.ToUpper(CultureInfo.InvariantCulture)
                            Dim tempicount As Integer = 0
                            'which record is this tag a part of?
                            If Not tempPiece = "" Then
                                'this is referred to multiple times, find out if it already exists
                                If Not IsNothing(newPageInfo.MasterDictionary(tempPiece)) Then
                                    'we already have the tag, refer back to it
                                    tempicount = Integer.Parse(newPageInfo.MasterDictionary(tempPiece).ToString)
                                End If
                            End If

                            ' Two kinds of tags land here: tags with no NAME, and GEN:TEMPLATE
                            ' tags even when they carry a name. Nameless tags of any other kind
                            ' only reach the dictionary call below, with an empty name.
                            If namepiece = "" OrElse currentder.TagName = "GEN:TEMPLATE" Then
                                'this is another attribute of a multiple defined tag
                                'Pick of filename here instead.
                                Select Case currentder.TagName
                                    Case "GEN:TEMPLATE"
                                        ' All three template attributes are read each time, even
                                        ' when FILE turns out to be empty. Because of that, a
                                        ' template with no file still changes the templateName
                                        ' given to later records.
                                        file = hmitem("FILE")
                                        templateName = hmitem("NAME")
                                        type = hmitem("TYPE")
                                        If Not file = "" Then
                                            'ready to assign this to the record
                                            If file.IndexOf("/Vertical", StringComparison.InvariantCulture) >= 0 Then
                                                _isVertical = True
                                            End If
                                            'store the relative path as full path
                                            If file.StartsWith("..") Then
                                                'relative file
                                                file = Utils.FileUtils.GetFullPathFromRelativePath(SharedUtils.GetDesignThemesPath(CType(AppInfoSettings.Current.GetOptionValue("Theme"), String), ""), file)
                                            ElseIf file.EndsWith(".xsl") Then
                                                'file is absolute
                                            Else
                                                'relative file with no "..", assume that it's from the theme
                                                file = SharedUtils.GetDesignThemesPath(CType(AppInfoSettings.Current.GetOptionValue("Theme"), String), file)
                                            End If

                                            ' The template is assigned to the record that is open
                                            ' when its tag appears, meaning the enclosing
                                            ' GEN:RECORD or GEN:TABLE. A template met outside any
                                            ' record has its path resolved, but the result is not
                                            ' stored anywhere.
                                            If Not IsNothing(currentRecord) Then
                                                currentRecord.PanelPath = file
                                                currentRecord.PanelType = type
                                                currentRecord.TemplateName = templateName
                                                ' OriginalPanelType keeps the panel type as it was
                                                ' parsed, separately from PanelType, which other
                                                ' code may change later.
                                                currentRecord.OriginalPanelType = currentRecord.PanelType
                                            End If
                                        End If
                                End Select
                                'this is a reference to a previous location of the tag, do not need to add it to the master dictionary
                                newPageInfo.AddToMasterDictionary(namepiece, False)
                            Else
                                'new tag
                                Dim compositor As ComponentAttributeGroup = Nothing
                                ' The compositor is looked up once for each named tag and stays
                                ' Nothing when the component binding has no entry for that name.
                                ' Each branch below either checks for Nothing or catches the
                                ' resulting exception.
                                If ComponentBinding.IsCompositorExisting(namepiece) Then
                                    compositor = PagePropertiesPageUtils.GetCompositor(ComponentBinding, namepiece)
                                End If
                                Select Case currentder.TagName
                                    Case "GEN:RECORD", "GEN:TABLE"
                                        Dim tablename As String
                                        Dim sort As String
                                        Dim sortorder As String
                                        Dim querydef As QueryDefinition
                                        Dim datasource As String
                                        Dim datasourceArg As String

                                        ' Table name, sort field and order, query definition and
                                        ' data source are all derived from the tag's NAME through
                                        ' these helpers before the record is created.
                                        GetTableName(namepiece, tablename)
                                        GetSortOrder(namepiece, sort, sortorder)
                                        GetQueryDef(namepiece, querydef)
                                        GetDataSource(namepiece, datasource, datasourceArg)

                                        ' The argument given as NumberOfRecords = 0 is True only
                                        ' while the model reports no records yet, so only the
                                        ' first record created on the page gets it.
                                        Dim newrecord As RecordInfo = newPageInfo.CreateRecord(namepiece, "", "", currentder.ID, tablename, currentder, _
                                                            False, newPageInfo.NumberOfRecords = 0, querydef, sort, sortorder, ComponentBinding)

                                        ' CreateRecord may return Nothing. In that case the extra
                                        ' properties are skipped, and currentRecord becomes
                                        ' Nothing for the tags inside this record.
                                        If Not IsNothing(newrecord) Then
                                            ' The enclosing record is only a provisional parent.
                                            ' The second pass after the walk can replace it with
                                            ' the record named by this component's query.
                                            newrecord.ParentRecord = currentRecord
                                            ' Only GEN:TABLE records can show multiple rows, and
                                            ' this flag later decides whether buttons inside the
                                            ' record may become page-level buttons.
                                            newrecord.CanHaveMultipleRecords = (currentder.TagName = "GEN:TABLE")
                                            ' The TYPE attribute is upper-cased before the
                                            ' compare, so "placeholder", "PlaceHolder" and
                                            ' "PLACEHOLDER" all mark the record as a placeholder.
                                            newrecord.IsPlaceHolder = (hmitem("TYPE").ToUpper(CultureInfo.InvariantCulture) = "PLACEHOLDER")
                                            newrecord.DataSource = datasource
                                            newrecord.DataSourceArg = datasourceArg
                                            newrecord.TemplateName = templateName
                                        End If
                                        ' This pushes the new record as the current one. Its
                                        ' matching end tag restores ParentRecord.
                                        currentRecord = newrecord
                                        Try
                                            ' If there is no compositor, no record, or a PageSize
                                            ' value that cannot convert to UInt32 (for example
                                            ' empty, "-1" or "abc"), the exception is caught and
                                            ' PageSize keeps whatever value it had.
                                            currentRecord.PageSize = System.Convert.ToUInt32(compositor.GetPropertyString("PageSize", False, Nothing))
                                        Catch ex As Exception
                                            'pagesize implies back compatible with 5.0
                                        End Try

                                    ' A control container is registered as a record of type
                                    ' "Control" but is not made current. Tags that follow it stay
                                    ' attached to the enclosing record.
                                    Case "GEN:CONTROL"
                                        'this has to be pre-parsed so we know what control types we support
                                        '- so have to handle this diff than regular gen tags
                                        Dim controlContainer As RecordInfo = newPageInfo.CreateRecord(namepiece, "Control", "", currentder.ID, "", currentder, _
                                                            False, newPageInfo.NumberOfRecords = 0, Nothing, Nothing, Nothing, ComponentBinding)
                                        ' Group, template and IdMap come straight from the tag's
                                        ' GROUP, TEMPLATE and IDMAP attributes. They are empty
                                        ' strings when an attribute is absent, given how hmitem is
                                        ' used elsewhere here.
                                        If Not IsNothing(controlContainer) Then
                                            controlContainer.Group = hmitem("GROUP")
                                            controlContainer.CtrlTemplate = hmitem("TEMPLATE")
                                            controlContainer.IdMap = hmitem("IDMAP")
                                        End If

                                    Case "GEN:HTML"
                                        ' The "Title" match is case-sensitive. If a record holds
                                        ' several such HTML tags, each one overwrites the last, so
                                        ' the final one wins.
                                        If namepiece.IndexOf("Title", StringComparison.InvariantCulture) >= 0 Then
                                            If Not IsNothing(currentRecord) Then
                                                currentRecord.TitleItem = currentder
                                                currentRecord.TitleName = namepiece
                                            End If
                                        End If
                                    Case "GEN:FIELDVALUE"
                                        ' Field values outside any record are ignored, though
                                        ' their names are still counted in the dictionary after
                                        ' the Select.
                                        If Not IsNothing(currentRecord) Then
                                            Dim temptablename As String
                                            Dim tempfieldname As String
                                            Dim tempfv As RecordInfo

                                            GetTableName(namepiece, temptablename)
                                            GetFieldName(namepiece, tempfieldname)

                                            tempfv = currentRecord
                                            ' The target record is picked the same way for values,
                                            ' labels, filters, totals and searches. It is the
                                            ' current record if its TableAlias equals the table
                                            ' taken from the name, else the record registered for
                                            ' that table, else the current record. Example:
                                            ' current alias "Orders" and a name for table
                                            ' "Customers" goes to the Customers record if one
                                            ' exists, otherwise to Orders.
                                            If IsNothing(tempfv) OrElse Not (tempfv.TableAlias = temptablename) Then
                                                tempfv = newPageInfo.GetRecordByTable(temptablename)
                                                If IsNothing(tempfv) Then
                                                    tempfv = currentRecord
                                                End If
                                            End If
                                            If Not IsNothing(tempfv) Then
                                                'found the record, we can now do to create the field value.
                                                Dim myFieldValue As FieldValueInfo = tempfv.CreateFieldValue(namepiece, temptablename, tempfieldname, currentder)
                                            End If
                                        End If
                                    Case "GEN:FIELDLABEL"
                                        If Not IsNothing(currentRecord) Then
                                            Dim isSort As Boolean = False
                                            Dim temptablename As String
                                            Dim tempfieldname As String
                                            Dim tempfv As HTMLItem

                                            GetTableName(namepiece, temptablename)
                                            GetFieldName(namepiece, tempfieldname)

                                            ' A label is only turned into a FieldLabelInfo when a
                                            ' matching field value for the same table and field is
                                            ' found for the current record. Otherwise it is just
                                            ' counted.
                                            tempfv = FindCorrespondingFieldValue(currentRecord, temptablename, tempfieldname)
                                            If Not IsNothing(tempfv) Then
                                                'we have found our fieldvalue and we can now create a label
                                                Dim cfilter As HTMLItem = FindCorrespondingFilterFieldLabel(currentRecord, tempfv, FilterInfo.FilterFormatType.AboveTable)
                                                ' The label is taken as a column header when it sits
                                                ' in the same HTML table as its field value, when no
                                                ' above-table filter label exists, or when that
                                                ' filter label lies in a different table from this
                                                ' label.
                                                If tempfv.FindNearestTable() Is currentder.FindNearestTable() OrElse _
                                                    IsNothing(cfilter) OrElse Not cfilter.FindNearestTable() Is currentder.FindNearestTable() Then
                                                    'the table is the first table in the row listing sort fields, need to create that concept
                                                    'only do this if the fields and sorts are both above the data table (Multi-Row)

                                                    If Not IsNothing(compositor) AndAlso compositor.IsAttributePresent("Type") Then
                                                        Dim typeValue As String = compositor.GetAttribute("Type")
                                                        If typeValue = "FieldSort" Then
                                                            isSort = True
                                                        End If
                                                    End If
                                                Else
                                                    'nothing to do in this case - the fieldlabel is not associated with a column of data
                                                    newPageInfo.AddToMasterDictionary(namepiece, False)
                                                    ' Exit Select leaves only the tag-name Select, so
                                                    ' label creation is skipped. The dictionary
                                                    ' bookkeeping after the Select still runs for this
                                                    ' tag.
                                                    Exit Select
                                                End If

                                                Dim tempfl As RecordInfo
                                                tempfl = currentRecord

                                                ' This is the same record resolution as for field
                                                ' values. The label attaches to the record of its
                                                ' named table when that differs from the current
                                                ' one.
                                                If IsNothing(tempfl) OrElse Not (tempfl.TableAlias = temptablename) Then
                                                    tempfl = newPageInfo.GetRecordByTable(temptablename)
                                                    If IsNothing(tempfl) Then
                                                        tempfl = currentRecord
                                                    End If
                                                End If

                                                If Not IsNothing(tempfl) Then
                                                    'found the record, we can now do to create the fieldlabel record
                                                    'works because in most cases the fieldlabel is the only fieldlabel on the panel
                                                    'it needs to be
                                                    Dim myFieldValue As FieldLabelInfo = tempfl.CreateFieldLabel(namepiece, temptablename, tempfieldname, currentder, isSort)
                                                End If
                                            Else
                                                'nothing to do in this case - the fieldlabel is not associated with a column of data
                                                newPageInfo.AddToMasterDictionary(namepiece, False)
                                            End If
                                        End If

                                    Case "GEN:FIELDFILTER", "GEN:DATEFILTER"
                                        If Not IsNothing(currentRecord) Then
                                            ' A filter starts out as above-table. Two later checks
                                            ' can promote it to above-column: its field value
                                            ' sharing its HTML table, or an enter-key capture
                                            ' script in its cell.
                                            Dim filterFormat As FilterInfo.FilterFormatType = FilterInfo.FilterFormatType.AboveTable
                                            Dim temptablename As String
                                            Dim tempfieldname As String
                                            Dim tempfv As BaseItem

                                            GetTableName(namepiece, temptablename)
                                            GetFieldName(namepiece, tempfieldname)

                                            tempfv = FindCorrespondingFieldValue(currentRecord, temptablename, tempfieldname)
                                            If Not IsNothing(tempfv) Then
                                                'we have a matching filter for the fieldvalue
                                                Dim begin As HTMLEditor.BaseItem
                                                Dim [end] As BaseItem

                                                begin = tempfv.FindNearestTable()
                                                [end] = currentder.FindNearestTable()

                                                ' Both nearest tables must exist. A filter placed in
                                                ' the same table as its field value is shown above
                                                ' that column.
                                                If Not IsNothing(begin) AndAlso Not IsNothing([end]) Then
                                                    'table is not null in the case where a component has not been added as a table or record yet.
                                                    If begin Is [end] Then
                                                        filterFormat = FilterInfo.FilterFormatType.AboveColumn
                                                    End If
                                                End If
                                            End If
                                            'now do the heavy duty PITA processing!!!
                                            Dim cell As NestedHTMLItem = currentder.FindNearestCell()
                                            ' A text-only filter rendered inside the table is not
                                            ' caught by the table check. An enter-key capture
                                            ' script in the same cell marks it as above-column
                                            ' instead.
                                            If filterFormat = FilterInfo.FilterFormatType.AboveTable AndAlso Not IsNothing(cell) Then
                                                'text only filters may be in the table from the way it is rendered
                                                Dim itemList As ArrayList = cell.ItemList

                                                For Each currentFilterItem As BaseItem In itemList
                                                    Select Case currentFilterItem.TagName
                                                        ' "%=" and "%" are the tag names of server script
                                                        ' blocks. Only these are searched for the enter-key
                                                        ' capture call.
                                                        Case "%=", "%"
                                                            'this is a server script tag - may be the enter key capture from a text only filter
                                                            Dim tout As HTMLItem = currentFilterItem
                                                            If tout.TagHTML.IndexOf(".GenerateEnterKeyCapture", StringComparison.InvariantCulture) >= 0 Then
                                                                'yes, it is the enter key capture - say we found what we wanted
                                                                filterFormat = FilterInfo.FilterFormatType.AboveColumn
                                                                Exit For
                                                            End If
                                                    End Select
                                                Next
                                            End If

                                            Dim tempfl As RecordInfo
                                            tempfl = currentRecord
                                            If IsNothing(tempfl) OrElse Not (tempfl.TableAlias = temptablename) Then
                                                tempfl = newPageInfo.GetRecordByTable(temptablename)
                                                If IsNothing(tempfl) Then
                                                    tempfl = currentRecord
                                                End If
                                            End If

                                            If Not IsNothing(tempfl) Then
                                                'found the record, we can now do to create the fieldvalue.
                                                Dim myFilter As FilterInfo = tempfl.CreateFilter(namepiece, temptablename, tempfieldname, filterFormat, currentder)
                                                ' CreateFilter may return Nothing, and then no
                                                ' button or date pairing is looked up.
                                                If Not IsNothing(myFilter) Then
                                                    Select Case myFilter.Format
                                                        Case FilterInfo.FilterFormatType.AboveColumn
                                                            'we have to find the corresponding filter link
                                                            If myFilter.AboveColumnFilterButtonName = "" Then
                                                                For Each filterButontag As BaseItem In currentItemsList
                                                                    Select Case filterButontag.TagName
                                                                        Case "GEN:BUTTON", "GEN:LINKBUTTON", "GEN:IMAGEBUTTON", "GEN:PUSHBUTTON"
                                                                            If currentder.FindNearestCell() Is filterButontag.FindNearestCell() Then
                                                                                'filter button is in the same cell as we are, it is the card.
                                                                                Dim tout As HTMLItem = filterButontag
                                                                                Dim tempname As String = tout("NAME")
                                                                                If tempname.IndexOf("FilterButton", StringComparison.InvariantCulture) >= 0 Then
                                                                                    'this is the filter button, assign it.
                                                                                    myFilter.AboveColumnFilterButtonName = tempname
                                                                                    ' This exit ends the whole scan. Any matching
                                                                                    ' to-date filter listed after the button in the item
                                                                                    ' list is therefore not paired during this pass.
                                                                                    Exit For
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                    Select Case filterButontag.TagName
                                                                        Case "GEN:FIELDFILTER", "GEN:DATEFILTER"
                                                                            'pair a from date filter with its to date filter
                                                                            Dim toFilterItem As HTMLItem = filterButontag
                                                                            Dim toFilterName As String = toFilterItem("NAME")
                                                                            ' Pairing needs this filter's name to contain the
                                                                            ' from-date prefix, and another filter's name to
                                                                            ' equal this name with that prefix swapped for the
                                                                            ' to-date prefix, compared without regard to case.
                                                                            ' Example: PrefixFromDateFilter & "OrderDate" pairs
                                                                            ' with PrefixToDateFilter & "OrderDate".
                                                                            If toFilterName.Equals(namepiece.Replace(PrefixFromDateFilter, PrefixToDateFilter), StringComparison.InvariantCultureIgnoreCase) AndAlso namepiece.Contains(PrefixFromDateFilter) Then
                                                                                myFilter.FromFilterName = myFilter.Name
                                                                                myFilter.ToFilterName = toFilterName
                                                                            End If
                                                                    End Select
                                                                Next
                                                            End If
                                                        Case FilterInfo.FilterFormatType.AboveTable
                                                            'we have to find the corresponding filter link
                                                            If tempfl.AboveTableFilterButtonName = "" Then
                                                                For Each filterButontag As BaseItem In currentItemsList
                                                                    Select Case filterButontag.TagName
                                                                        Case "GEN:BUTTON", "GEN:LINKBUTTON", "GEN:IMAGEBUTTON", "GEN:PUSHBUTTON"
                                                                            ' Buttons are matched by sharing this tag's record
                                                                            ' panel, which is a wider scope than the cell match
                                                                            ' used for above-column filters.
                                                                            If currentder.RecordPanel Is filterButontag.RecordPanel Then
                                                                                'filter button is in the same record panel as we are.
                                                                                Dim tout As HTMLItem = filterButontag
                                                                                Dim tempname As String = tout("NAME")
                                                                                If tempname.IndexOf("FilterButton", StringComparison.InvariantCulture) >= 0 Then
                                                                                    'this is the filter button, assign it.
                                                                                    tempfl.AboveTableFilterButtonName = tempname

                                                                                    'remember the table in which above Table filter is
                                                                                    If currentder.FindNearestTable() Is filterButontag.FindNearestTable() Then
                                                                                        Exit For
                                                                                    End If
                                                                                End If
                                                                            End If
                                                                    End Select
                                                                    Select Case filterButontag.TagName
                                                                        Case "GEN:FIELDFILTER", "GEN:DATEFILTER"
                                                                            'pair a from date filter with its to date filter
                                                                            Dim toFilterItem As HTMLItem = filterButontag
                                                                            Dim toFilterName As String = toFilterItem("NAME")
                                                                            If toFilterName.Equals(namepiece.Replace(PrefixFromDateFilter, PrefixToDateFilter), StringComparison.InvariantCultureIgnoreCase) AndAlso namepiece.Contains(PrefixFromDateFilter) Then
                                                                                myFilter.FromFilterName = myFilter.Name
                                                                                myFilter.ToFilterName = toFilterName
                                                                            End If
                                                                    End Select
                                                                Next
                                                            End If
                                                    End Select
                                                End If
                                            End If
                                        End If
                                    Case "GEN:FIELDSTATISTIC"
                                        If Not IsNothing(currentRecord) Then
                                            'we found a fieldstatistic tag, now figure out which record we are in and what kind of total it is
                                            Dim temptablename As String
                                            Dim tempfieldname As String

                                            ' SCOPE decides the total kind, and the table and
                                            ' field come from the NAME as for other field tags.
                                            Dim scopeString As String = hmitem("SCOPE")
                                            GetTableName(namepiece, temptablename)
                                            GetFieldName(namepiece, tempfieldname)

                                            Dim fl As RecordInfo
                                            fl = currentRecord
                                            If IsNothing(fl) OrElse Not (fl.TableAlias = temptablename) Then
                                                fl = newPageInfo.GetRecordByTable(temptablename)
                                                If IsNothing(fl) Then
                                                    fl = currentRecord
                                                End If
                                            End If
                                            If Not IsNothing(fl) Then
                                                ' Only an exact, case-sensitive "AllPages" gives a
                                                ' grand total. Any other value, including a missing
                                                ' SCOPE, gives a page total.
                                                If scopeString = "AllPages" Then
                                                    'grand total row
                                                    Dim grandtot As GrandTotalInfo = fl.CreateGrandTotal(namepiece, temptablename, tempfieldname, currentder)
                                                Else
                                                    'page total row
                                                    Dim ptotal As PageTotalInfo = fl.CreatePageTotal(namepiece, temptablename, tempfieldname, currentder)
                                                End If
                                            End If
                                        End If
                                    Case "GEN:SEARCHFILTER"
                                        If Not IsNothing(currentRecord) Then
                                            Dim temptablename As String
                                            Dim casesensitive As Boolean
                                            Dim temptablefield As String
                                            Dim searchoper As String

                                            GetTableName(namepiece, temptablename)

                                            ' These defaults apply when there is no compositor or
                                            ' a property is missing: no fields, no operator, and a
                                            ' case-insensitive search.
                                            temptablefield = ""
                                            searchoper = ""
                                            casesensitive = False
                                            If Not IsNothing(compositor) Then
                                                If compositor.IsPropertyExists("Fields") Then
                                                    temptablefield = compositor.GetPropertyString("Fields", False, "")
                                                End If
                                                If compositor.IsPropertyExists("FilterOperator") Then
                                                    searchoper = compositor.GetPropertyString("FilterOperator", False, "")
                                                End If
                                                If compositor.IsPropertyExists("CaseSensitive") Then
                                                    Dim temp As String = compositor.GetPropertyString("CaseSensitive", False, "")
                                                    ' CaseSensitive is compared after upper-casing, so
                                                    ' "true", "True" and "TRUE" all turn it on. Anything
                                                    ' else leaves it off.
                                                    If temp.ToUpper(CultureInfo.InvariantCulture) = "TRUE" Then
                                                        casesensitive = True
                                                    End If
                                                End If
                                            End If

                                            Dim tempfl As RecordInfo
                                            tempfl = currentRecord
                                            If IsNothing(tempfl) OrElse Not (tempfl.TableAlias = temptablename) Then
                                                tempfl = newPageInfo.GetRecordByTable(temptablename)
                                                If IsNothing(tempfl) Then
                                                    tempfl = currentRecord
                                                End If
                                            End If

                                            If Not IsNothing(tempfl) Then
                                                'I found a fieldvalue above me - am I associated with it?
                                                Dim search As SearchInfo = tempfl.CreateSearch(namepiece, temptablename, temptablefield.Split(CType(",", Char)), searchoper, casesensitive, currentder)
                                                If Not IsNothing(search) Then
                                                    ' Only items before this search tag are checked for
                                                    ' its label. There is no early exit, so the last
                                                    ' "SearchforText" text in the same table before the
                                                    ' tag wins.
                                                    For Each currentpb As BaseItem In currentItemsList
                                                        If currentpb Is currentder Then
                                                            'I have not looked, so quit
                                                            Exit For
                                                        End If

                                                        Select Case currentpb.TagName
                                                            Case "GEN:TEXT"
                                                                Dim tout As HTMLItem = currentpb
                                                                If tout("NAME").IndexOf("SearchforText", StringComparison.InvariantCulture) >= 0 Then
                                                                    'same table?
                                                                    If currentder.FindNearestTable() Is currentpb.FindNearestTable() Then
                                                                        'this is the label
                                                                        search.CorrespondingLabel = tout
                                                                    End If
                                                                End If
                                                        End Select
                                                    Next
                                                    ' The whole item list is checked for the button. The
                                                    ' first button in the same table whose name contains
                                                    ' "SearchButton" wins, and its FILE attribute
                                                    ' becomes the button URL.
                                                    For Each currentpb As BaseItem In currentItemsList
                                                        Select Case currentpb.TagName
                                                            Case "GEN:BUTTON", "GEN:LINKBUTTON", "GEN:IMAGEBUTTON", "GEN:PUSHBUTTON"
                                                                If currentder.FindNearestTable() Is currentpb.FindNearestTable() Then
                                                                    Dim tout As HTMLItem = currentpb
                                                                    Dim tempname As String = tout("NAME")
                                                                    If tempname.IndexOf("SearchButton", StringComparison.InvariantCulture) >= 0 Then
                                                                        'this is the search button, assign it.
                                                                        search.CorrespondingButton = tout
                                                                        search.CorrespondingButtonURL = tout("FILE")
                                                                        Exit For
                                                                    End If
                                                                End If
                                                        End Select
                                                    Next
                                                End If
                                            End If
                                        End If
                                    Case "GEN:BUTTON", "GEN:IMAGEBUTTON"
                                        'get the right button type
                                        Dim isBoundToComponent As Boolean = (Not IsNothing(compositor))
                                        Dim supportedtype As Boolean = True
                                        Dim defaultToPage As Boolean = False
                                        Dim buttonType As ButtonActionTypes

                                        ' Without a compositor the button defaults to the page.
                                        ' With one, it defaults to the page only when
                                        ' P_Button-Consumers is "PAGE" in any case. A compositor
                                        ' without that property leaves it at the record.
                                        If IsNothing(compositor) Then
                                            'I default to page if compositor is not present
                                            defaultToPage = True
                                        ElseIf compositor.IsPropertyExists("P_Button-Consumers") Then
                                            Dim ComboValue As String = (compositor.GetPropertyString("P_Button-Consumers", False, "").ToUpper(CultureInfo.InvariantCulture))
                                            defaultToPage = (ComboValue = "PAGE")
                                        End If

                                        ' Image-button names are matched by substring, so the
                                        ' order of the tests matters. The Row variants come first
                                        ' because "OrdersRowDeleteButton" also contains
                                        ' "DeleteButton"; checked in the other order, a row delete
                                        ' would become a plain delete.
                                        If currentder.TagName = "GEN:IMAGEBUTTON" Then
                                            If namepiece.IndexOf(ButtonActionTypes.RowDeleteButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.RowDeleteButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.RowEditButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.RowEditButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.RowNewButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.RowNewButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.RowViewButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.RowViewButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.RowCopyButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.RowCopyButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.AddButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.AddButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.DeleteButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.DeleteButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.EditButton.ToString(), StringComparison.InvariantCulture) >= 0 AndAlso _
                                                   namepiece.IndexOf(ButtonActionTypes.DialogEditButton.ToString(), StringComparison.InvariantCulture) < 0 Then
                                                buttonType = ButtonActionTypes.EditButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.ExportButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                ' For image buttons, a name containing
                                                ' "ExportButton" is given the ExportCSVButton type,
                                                ' the same as an explicit ExportCSVButton name.
                                                buttonType = ButtonActionTypes.ExportCSVButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.ExportCSVButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.ExportCSVButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.ExportExcelButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.ExportExcelButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.RefreshButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.RefreshButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.PDFButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.PDFButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.WordButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.WordButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.CopyButton.ToString(), StringComparison.InvariantCulture) >= 0 AndAlso Not namepiece.Contains(ButtonActionTypes.RowCopyButton.ToString) Then
                                                buttonType = ButtonActionTypes.CopyButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.ResetButton.ToString()) >= 0 Then
                                                buttonType = ButtonActionTypes.ResetButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.NewButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.NewButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.SaveButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.SaveButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.ViewButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.ViewButton
                                            Else
                                                supportedtype = False
                                            End If
                                        Else
                                            'handle all other seperately, because the way we determine them is different
                                            If namepiece.IndexOf(ButtonActionTypes.AddButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.AddButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.CancelButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.CancelButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.DeleteButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.DeleteButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.EditButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.EditButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.ExportButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.ExportButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.SaveAndNewButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.SaveAndNewButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.NewButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.NewButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.OKButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.OKButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.SaveButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.SaveButton
                                            ElseIf namepiece.IndexOf(ButtonActionTypes.ViewButton.ToString(), StringComparison.InvariantCulture) >= 0 Then
                                                buttonType = ButtonActionTypes.ViewButton
                                            Else
                                                supportedtype = False
                                            End If
                                        End If

                                        ' A button whose name matches no known type creates no
                                        ' button info at all. It is only counted in the
                                        ' dictionary.
                                        If supportedtype Then
                                            ' With no open record, a button can only go to the
                                            ' page.
                                            If IsNothing(currentRecord) Then
                                                defaultToPage = True
                                            End If

                                            'Consumers  == Page, reset it to Component
                                            If Not IsNothing(currentRecord) AndAlso currentRecord.CanHaveMultipleRecords Then
                                                defaultToPage = False
                                            End If

                                            ' Page-level buttons are registered on the model and
                                            ' then handed on by CopyPageLevelButtons after the
                                            ' walk.
                                            If defaultToPage Then
                                                'slam it to Page Level Button - No record found here
                                                Dim mypagelevelbtn As ButtonInfo = newPageInfo.CreatePageLevelButton(namepiece, buttonType, currentder, isBoundToComponent)

                                            ElseIf Not IsNothing(currentRecord) Then
                                                'not a multi-record panel, so create a record panel button bound to the same table as the record panel
                                                Dim mybutton As ButtonInfo = currentRecord.CreateButton(namepiece, buttonType, currentder, isBoundToComponent, True)
                                                ' A record button takes its record's table alias so
                                                ' it acts on the same table as the panel.
                                                If Not IsNothing(mybutton) Then mybutton.TableAlias = currentRecord.TableAlias

                                            End If
                                        End If
                                    Case "GEN:SELECTION"
                                        If (Not IsNothing(currentRecord)) AndAlso (Not IsNothing(compositor)) Then
                                            ' A selection component marked InsideItemTemplate
                                            ' "true" (any case) is the per-row checkbox. Any other
                                            ' selection in the record supplies the select-all
                                            ' checkbox name.
                                            If compositor.IsAttributePresent("InsideItemTemplate") AndAlso compositor.GetAttribute("InsideItemTemplate").Equals("true", System.StringComparison.InvariantCultureIgnoreCase) Then
                                                currentRecord.SelectRowCheckBox = True
                                                currentRecord.SelectionRowCheckBoxName = compositor.GetAttribute("Name")
                                            Else
                                                currentRecord.SelectionAllRowCheckboxName = compositor.GetAttribute("Name")
                                            End If
                                        End If
                                    Case "GEN:TEXT"
                                        If (Not IsNothing(currentRecord)) AndAlso (Not IsNothing(compositor)) Then
                                            ' A text component whose property named by
                                            ' PrefixTextDateFilter is a ResourceReference to
                                            ' "txt:totalitems" names the page-total control. One
                                            ' referencing "txt:grandtotal" names the grand-total
                                            ' control.
                                            If compositor.IsPropertyExists(PrefixTextDateFilter) AndAlso compositor.GetProperty(PrefixTextDateFilter).Value.Equals("txt:totalitems", System.StringComparison.InvariantCultureIgnoreCase) AndAlso compositor.GetProperty(PrefixTextDateFilter).Type.Equals("ResourceReference", System.StringComparison.InvariantCultureIgnoreCase) Then
                                                currentRecord.PageTotalControlName = compositor.GetAttribute("Name")
                                            ElseIf compositor.IsPropertyExists(PrefixTextDateFilter) AndAlso compositor.GetProperty(PrefixTextDateFilter).Value.Equals("txt:grandtotal", System.StringComparison.InvariantCultureIgnoreCase) AndAlso compositor.GetProperty(PrefixTextDateFilter).Type.Equals("ResourceReference", System.StringComparison.InvariantCultureIgnoreCase) Then
                                                currentRecord.GrandTotalControlName = compositor.GetAttribute("Name")
                                            End If
                                        End If
                                    Case "GEN:PAGINATION"
                                        ' Pagination is recorded only for an open record. The
                                        ' tag's NAME becomes the pagination name.
                                        If Not (IsNothing(currentRecord)) Then
                                            currentRecord.PaginationType = True
                                            currentRecord.Pagination = namepiece
                                        End If
                                    Case "GEN:CONTROL"
                                        'recursively process the items found in the IdMAp
                                        Dim ht As HTMLItem = currentder
                                        Dim IDMap As Hashtable = PageUtils.CreateHashtableFromStringMap(PanelTagAttribute("IDMap", ht))
                                        If Not IsNothing(IDMap) AndAlso IDMap.Count > 0 Then
                                            Dim key As String
                                            For Each key In IDMap.Keys
                                                newPageInfo.AddToMasterDictionary(IDMap(key).ToString, False)
                                                Exit For
                                            Next
                                        End If
                                    ' Any other GEN tag kind with a name is only counted in the
                                    ' master dictionary.
                                    Case Else
                                        'this is a reference to a previous location of the tag, do not need to add it to the master dictionary
                                        newPageInfo.AddToMasterDictionary(namepiece, False)
                                End Select

                            End If
                            ' This bookkeeping counts each named start tag once. Example:
                            ' "ORDERSRECORD" seen first has count 0 before and after the RECORD
                            ' branch, so it is added here. A name already added by its branch,
                            ' such as one handled by Case Else, changes the count and is not added
                            ' twice.
                            If tempPiece <> "" Then
                                Dim oldicount As Integer = 0
                                If Not IsNothing(newPageInfo.MasterDictionary(tempPiece)) Then
                                    'we already have the tag, refer back to it
                                    oldicount = Integer.Parse(newPageInfo.MasterDictionary(tempPiece).ToString)
                                End If
                                If tempicount = oldicount Then 'this won't be the case if it was a placeholder
                                    'increment the number so we mark that this item has been processed
                                    newPageInfo.AddToMasterDictionary(tempPiece, False)
                                End If
                            End If
                        Else
                            'end tag
                            Select Case currentder.TagName
                                ' At a record's end tag, its column count is worked out from its
                                ' primary HTML table and its field values.
                                Case "GEN:RECORD", "GEN:TABLE"

                                    Dim thecell As NestedHTMLItem
                                    Dim columns As Integer

                                    If Not IsNothing(currentRecord) Then

                                        'determine the number of columns
                                        thecell = DeterminePrimaryHTMLTableForRecord(currentRecord)
                                        columns = DetermineNumberOfFieldValueColumns(currentRecord, thecell)
                                        ' A record with no field value columns, such as an empty
                                        ' panel, is still given one column.
                                        If columns = 0 Then columns = 1
                                        currentRecord.NumberOfColumns = columns
                                        ' EndingID pairs with the start tag's ID to mark the span
                                        ' of items that belong to this record.
                                        currentRecord.EndingID = currentder.ID
                                        'after finding mated end, move up in tree structure.
                                        currentRecord = currentRecord.ParentRecord

                                    End If
                            End Select

                        End If
                    Else
                        ' Ordinary HTML items can carry GEN tags inside their text, for example in
                        ' attribute values. Their names are counted too, so the dictionary covers
                        ' them.
                        If currentder.IsHTML Then
                            Dim tagItem As HTMLItem = CType(currentder, HTMLItem), str As String
                            newPageInfo.CheckRegexAndAdd(tagItem.TagHTML, RXidname, "idname")
                            ' Searching runs on an upper-case copy so that "<gen:" and "name="
                            ' match in any case. Invariant upper-casing maps character for
                            ' character, so the indexes found also fit the original text, from
                            ' which the name itself is cut.
                            str = tagItem.TagHTML.ToUpper(CultureInfo.InvariantCulture)
                            Dim tempdriter As Integer
                            tempdriter = str.IndexOf("<GEN:", StringComparison.InvariantCulture)
                            While tempdriter >= 0
                                'the name is in the next string from the GEN: tag - start and end.
                                Dim tempdriter1 As Integer
                                Dim tempdriter2 As Integer

                                ' The NAME=" search starts at the GEN tag's position. Example: in
                                ' <a href="<GEN:TEXT NAME="Hdr"/>"> the name "HDR" is taken.
                                tempdriter1 = str.IndexOf("NAME=""", tempdriter, StringComparison.InvariantCulture)

                                If tempdriter1 >= 0 Then
                                    tempdriter1 = tempdriter1 + "NAME=""".Length
                                    tempdriter2 = str.IndexOf("""", tempdriter1, StringComparison.InvariantCulture)

                                    ' An empty NAME="" leaves the start and end indexes equal, and
                                    ' a missing closing quote gives -1. Either case stops the scan
                                    ' of this item.
                                    If tempdriter2 >= 0 AndAlso tempdriter1 < tempdriter2 Then
                                        Dim tname As String = tagItem.TagHTML.Substring(tempdriter1, tempdriter2 - tempdriter1).ToUpper(CultureInfo.InvariantCulture)
                                        newPageInfo.AddToMasterDictionary(tname, False)
                                        ' Scanning resumes after the closing quote, so several
                                        ' embedded GEN tags in one item are each counted.
                                        tempdriter = str.IndexOf("<GEN:", tempdriter2, StringComparison.InvariantCulture)
                                    Else
                                        tempdriter = -1
                                    End If
                                Else
                                    tempdriter = -1
                                End If
                            End While

                            ' The match is exact, including case, spacing and quote style. Only
                            ' this literal cell tag marks the open record as a dialog header.
                            If tagItem.TagHTML = "<td class=""dh"">" Then
                                If Not IsNothing(currentRecord) Then
                                    'this is a dialog header
                                    currentRecord.DialogHeader = True
                                End If
                            End If
                        End If
                    End If
                Next

                'record or table allowing for multiple records is a special case.
                newPageInfo.CopyPageLevelButtons()
                ' Records are looked up by index from 0 to 99999. Indexes with no record are
                ' skipped, and records at higher indexes are not processed by this pass.
                Dim iterator As Integer = 0
                While iterator <= 99999
                    'need to process for the is first record.
                    Dim currentrecord1 As RecordInfo = newPageInfo.GetRecord(CType(iterator, Long))
                    If Not IsNothing(currentrecord1) Then
                        ' Labels are matched to values only now, once every record is complete.
                        ' The format and reordering results below are computed after this
                        ' matching.
                        MatchupFieldValuesWithFieldLabels(currentrecord1)

                        'set up everything else that depends on the columns being presented
                        currentrecord1.FieldValueFormat = DetermineFieldValuesFieldLabelsFormat(currentrecord1)
                        currentrecord1.FieldReorderingSupported = DetermineIfFieldValueReorderingSupported(currentrecord1)

                        'this is the default parent record
                        If ComponentBinding.IsCompositorExisting(currentrecord1.Name) Then
                            ' The compositor is fetched again by record name. Only records with a
                            ' component binding take part in the parent and foreign-key steps.
                            Dim compositor As ComponentAttributeGroup = PagePropertiesPageUtils.GetCompositor(ComponentBinding, currentrecord1.Name)
                            If compositor.HasQuerys() Then
                                ' When the component has queries, the record named on the
                                ' right-hand side of the query becomes the parent, replacing the
                                ' parent taken from the tag nesting.
                                Dim rightSideControlName As String = GetQueryRightControlName(compositor)
                                Dim realparent As RecordInfo = newPageInfo.GetRecord(rightSideControlName)
                                If Not IsNothing(realparent) Then
                                    'either got the parent or it is top most component type
                                    currentrecord1.ParentRecord = realparent
                                End If
                            End If
                            ' A record whose query names itself would be its own parent, so that
                            ' link is cleared and the record is treated as top-level.
                            If currentrecord1 Is currentrecord1.ParentRecord Then currentrecord1.ParentRecord = Nothing

                            If compositor.HasQuerys() Then
                                Dim foreignKeyfromWizard As String = GetQueryForeignKey(compositor)
                                ' ForeignKeyName is overwritten even when the key is empty. A
                                ' child table is registered on the parent only when there is both
                                ' a key and a parent.
                                currentrecord1.ForeignKeyName = foreignKeyfromWizard
                                If foreignKeyfromWizard <> "" AndAlso Not IsNothing(currentrecord1.ParentRecord) Then
                                    currentrecord1.ParentRecord.CreateChildTable(foreignKeyfromWizard, currentrecord1.TableAlias, currentrecord1.Item)
                                End If
                            End If
                        End If
                    End If
                    'need to process for the rest.
                    iterator = iterator + 1
                End While
                ' The model leaves its initializing state only after both passes succeed. A failed
                ' build never reaches this point.
                newPageInfo.Initializing = False

                ' The force flag is cleared and the cache replaced only on success. After a
                ' failure, a forced rebuild is tried again on the next call.
                _forcePageInfoRebuild = False
                _pageinfo = newPageInfo
                Return newPageInfo
            Catch e As Exception
                ' After HandleException the function returns Nothing, because no value is returned
                ' on this path.
                HandleException(e)
            Finally
                _gettingPageInfo = False
            End Try
        End Function


#End Region

    End Class

End Namespace
