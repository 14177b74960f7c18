' Represents a filter control that can be dragged from the panel tree onto a design layout, and
' turns its settings into tag names and GEN tag prototypes. A constructor picks the control names
' from the filter type (Search, OrderSort, Filter, ShowFilter) and, for Filter, from the style
' (DropDownList, ListBox, TextBox). Names, GetGenTagPrototype, FieldName and Clone later branch on
' the same strings, so a type or style that a branch doesn't list leaves names unset and yields
' Nothing or an empty prototype. Field filters carry a FiltersPayload holding the target table,
' field and joins, and Clone passes a clone of it to the new object. CanDrop reads the current
' design page from the main form, so that page and its data layout must exist when it is called.
Namespace DesignerUI
    ''' <summary>
    ''' DnD object for Filters in panel pane on MainForm.
    ''' </summary>
    ''' <remarks>
    ''' For field filter, this object only represents one filterItem component
    ''' and assuming that's the first of the list of filter items coming from
    ''' that field.
    ''' </remarks>
    Friend Class FiltersTreeObject
        Inherits DragNDropObject

#Region "Internal Methods"
        ''' <summary>
        ''' FilterObject for Search, ShowFilter
        ''' </summary>
        ''' <param name="tableName">tableName</param>
        ''' <param name="tableAlias">tableAlias</param>
        ''' <param name="filterName">filterName</param>
        ''' <param name="fieldName">fieldName</param>
        ''' <param name="filterType">filterType</param>
        ''' <param name="filterStyle">filterStyle</param>
        ''' <param name="canDrop">canDrop</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal tableName As String, ByVal tableAlias As String, ByVal tableCodeName As String, ByVal filterName As String, ByVal fieldName As String, ByVal filterType As String, ByVal filterStyle As String, ByVal canDrop As Boolean)
            ' _filterType and _fieldName are stored before the Select because the FieldName getter
            ' branches on FilterType, and the name derivations below read FieldName and Name.
            _fieldName = fieldName
            _tableName = tableName
            _tableAliasName = tableAlias
            _filterType = filterType
            _tableCodeName = tableCodeName

            ' Each branch fixes the names of the generated controls. Search uses fixed names, so
            ' the filterName and fieldName arguments don't affect its tags. A filterType not
            ' listed here leaves the label and button names Nothing and the filter name at its
            ' "FilterName" default.
            Select Case filterType
                Case "Search"
                    _name = "SearchFilter"
                    _canDrop = canDrop
                    Me.LabelName = "SearchLabel"
                    Me.FilterName = "SearchText"
                    Me.ButtonName = "SearchButton"
                Case "OrderSort"
                    _name = "OrderSort"
                    _filterStyle = filterStyle
                    _canDrop = canDrop
                    ' _lableName is the same field that the LabelName setter writes. Only the
                    ' DropDownList style sets a filter and button name here; any other OrderSort
                    ' style leaves FilterName at its "FilterName" default.
                    _lableName = "SortByLabel"
                    Select Case _filterStyle
                        Case "DropDownList"
                            Me.FilterName = "OrderSort"
                            Me.ButtonName = "FilterButton"
                    End Select
                Case "Filter"
                    _name = filterName
                    _filterStyle = filterStyle
                    _canDrop = canDrop
                    Select Case _filterStyle
                        Case "DropDownList"
                            ' Me.FieldName is read instead of _fieldName, so an empty or blank
                            ' field name gives a label of GetVbName("FieldName") & "Label".
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            ' Me.Name is read after _name is set above. If filterName is empty or
                            ' blank, Name falls back to the field name and caches it in _name, so
                            ' the filter is named after the field.
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "Filter"
                            Me.ButtonName = "FilterButton"
                        Case "ListBox"
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "Filter"
                            Me.ButtonName = "FilterButton"
                        Case "TextBox"
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            ' TextBox is a range filter, with one name for the From box and one
                            ' for the To box. For example, a filter named Price gives
                            ' GetVbName("Price") & "FromFilter" and GetVbName("Price") &
                            ' "ToFilter", plus a range text label between them named after the
                            ' field.
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "FromFilter"
                            Me.FilterToName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "ToFilter"
                            Me.DateRangeLabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "RangeFilterText"
                            Me.ButtonName = "FilterButton"
                    End Select
                Case "ShowFilter"
                    _name = filterName
                    _canDrop = canDrop
                    ' ShowFilter uses filterName exactly as given, with no GetVbName conversion,
                    ' sets no button name and leaves _filterStyle Nothing.
                    Me.FilterName = filterName
                    Me.LabelName = filterName & "Label"
            End Select
        End Sub

        ''' <summary>
        ''' FilterObject for Field Filters
        ''' </summary>
        ''' <param name="filterName">filterName</param>
        ''' <param name="fieldName">fieldName</param>
        ''' <param name="filterType">filterType</param>
        ''' <param name="filterStyle">filterStyle</param>
        ''' <param name="canDrop">canDrop</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal p1 As BlockEditor.FiltersPayload, ByVal tableAlias As String, ByVal tableName As String, ByVal tableCodeName As String, ByVal filterName As String, ByVal fieldName As String, ByVal filterType As String, ByVal filterStyle As String, ByVal canDrop As Boolean)
            ' Keeps the caller's payload object as it is. Unlike the first constructor, only
            ' Search and Filter are handled, so OrderSort or ShowFilter passed here leave the
            ' names unset.
            _payload = p1

            'We use the table info from the payload.  This will handle joins.
            _tableName = p1.TargetTable.TableName
            _tableCodeName = p1.TargetTable.TableCodeName
            _tableAliasName = tableAlias

            'We do this because the field name may be qualified with an alias name.
            _fieldName = fieldName
            ' This assignment replaces the value taken from p1.TargetTable above, so _tableName
            ' ends up as the tableName argument, while _tableCodeName keeps the payload's value.
            _tableName = tableName
            _filterType = filterType

            ' The naming rules repeat the first constructor's Search and Filter branches. A change
            ' to them has to be made in all three constructors, or objects built by Clone get
            ' names that differ from the ones built here.
            Select Case filterType
                Case "Search"
                    _name = "SearchFilter"
                    _canDrop = canDrop
                    Me.LabelName = "SearchLabel"
                    Me.FilterName = "SearchText"
                    Me.ButtonName = "SearchButton"
                Case "Filter"
                    _name = filterName
                    _filterStyle = filterStyle
                    _canDrop = canDrop
                    Select Case _filterStyle
                        Case "DropDownList"
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "Filter"
                            Me.ButtonName = "FilterButton"
                        Case "ListBox"
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "Filter"
                            Me.ButtonName = "FilterButton"
                        Case "TextBox"
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "FromFilter"
                            Me.FilterToName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "ToFilter"
                            Me.DateRangeLabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "RangeFilterText"
                            Me.ButtonName = "FilterButton"
                    End Select

            End Select
        End Sub


        ''' <summary>
        ''' FilterObject for Field Filters
        ''' </summary>
        ''' <param name="filterName">filterName</param>
        ''' <param name="fieldName">fieldName</param>
        ''' <param name="filterType">filterType</param>
        ''' <param name="filterStyle">filterStyle</param>
        ''' <param name="canDrop">canDrop</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal joinList As List(Of BlockEditor.Join), ByVal tableAlias As String, ByVal table As Designer.SchemaManagement.XmlTableDefinition, ByVal tableName As String, ByVal tableCodeName As String, ByVal filterName As String, ByVal fieldName As String, ByVal filterType As String, ByVal filterStyle As String, ByVal canDrop As Boolean)
            'We do this because the field name may be qualified with an alias name.
            _fieldName = fieldName
            _tableName = tableName
            _filterType = filterType
            _tableCodeName = tableCodeName
            _tableAliasName = tableAlias

            ' A new payload is created and filled from joinList, fieldName and table, so a Filter
            ' built here has a payload for Clone to copy. The join list is handed to AddJoinList
            ' and is not kept in a field of this class.
            _payload = New BlockEditor.FiltersPayload
            _payload.AddJoinList(joinList)
            _payload.TargetField = fieldName
            _payload.TargetTable = table

            ' As in the second constructor, only Search and Filter set names here.
            Select Case filterType
                Case "Search"
                    _name = "SearchFilter"
                    _canDrop = canDrop
                    Me.LabelName = "SearchLabel"
                    Me.FilterName = "SearchText"
                    Me.ButtonName = "SearchButton"
                Case "Filter"
                    _name = filterName
                    _filterStyle = filterStyle
                    _canDrop = canDrop
                    Select Case _filterStyle
                        Case "DropDownList"
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "Filter"
                            Me.ButtonName = "FilterButton"
                        Case "ListBox"
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "Filter"
                            Me.ButtonName = "FilterButton"
                        Case "TextBox"
                            Me.LabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "Label"
                            Me.FilterName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "FromFilter"
                            Me.FilterToName = BaseClasses.Data.BaseColumn.GetVbName(Me.Name) & "ToFilter"
                            Me.DateRangeLabelName = BaseClasses.Data.BaseColumn.GetVbName(Me.FieldName) & "RangeFilterText"
                            Me.ButtonName = "FilterButton"
                    End Select

            End Select
        End Sub
#End Region

#Region "Private Members"
        Private _tableCodeName As String
        Private _name As String
        Private _filterStyle As String
        ''' <summary>
        ''' The FilterName getter assigns "FilterName" to this field when it is empty.
        ''' </summary>
        Private _filterName As String
        Private _lableName As String
        Private _canDrop As Boolean
        Private _buttonName As String
        ''' <summary>
        ''' Both start as empty strings and are assigned only for the TextBox style of Filter.
        ''' </summary>
        Private _dateRangeLableName As String = ""
        Private _filterToName As String = ""
        Private _filterType As String
        Private _fieldName As String
        Private _tableName As String
        Private _tableAliasName As String
        ''' <summary>
        ''' No constructor sets this; it is read and written only through DatabaseTable.
        ''' </summary>
        Private _databaseTable As GalvaVik.Designer.DatabaseTable
        ''' <summary>
        ''' Stays Nothing after the first constructor unless the Payload setter assigns it.
        ''' </summary>
        Private _payload As BlockEditor.FiltersPayload
#End Region

#Region "Internal Properties"
        ''' <summary>
        ''' Return tableCodeName.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property TableCodeName() As String
            Get
                Return _tableCodeName
            End Get
        End Property

        ''' <summary>
        ''' Return Filter name if is set, otherwise return the fieldName.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property Name() As String
            Get
                ' The fallback is written back into _name, so after the first read a later empty
                ' name no longer applies. For ShowFilter, FieldName is Nothing, so an unnamed
                ' ShowFilter returns Nothing.
                If (_name Is Nothing) OrElse (_name.Trim() = "") Then
                    _name = Me.FieldName
                End If
                Return _name
            End Get
            Set(ByVal value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' Return the array of tag names
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property Names() As String()
            Get
                ' In each listed case, the names follow the order of the tags in the non-modern
                ' GetGenTagPrototype output for the same type and style. OrderSort has no case
                ' here, so it returns Nothing, as does any unlisted type.
                Select Case Me.FilterType
                    Case "Search"
                        Return New String() _
                            {Me.LabelName, Me.FilterName, Me.ButtonName}

                    Case "Filter"
                        Select Case _filterStyle
                            Case "TextBox"
                                Return New String() _
                                    {Me.LabelName, Me.FilterName, Me.DateRangeLabelName, Me.FilterToName, Me.ButtonName}
                            ' DropDownList lists no button, although the constructors set
                            ' ButtonName to FilterButton. This matches its prototype, which has no
                            ' button tag.
                            Case "DropDownList"
                                Return New String() _
                                    {Me.LabelName, Me.FilterName}
                            Case "ListBox"
                                Return New String() _
                                    {Me.LabelName, Me.FilterName, Me.ButtonName}
                        End Select
                        ' A Filter whose style matches none of the three cases gives Nothing
                        ' rather than an empty array.
                        Return Nothing

                    Case "ShowFilter"
                        Return New String() _
                            {Me.LabelName, Me.FilterName}
                End Select

                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Determine if the filter can be dropped into the section.
        ''' </summary>
        ''' <param name="sectionName">sectionName</param>
        ''' <returns>true if the object can be dropped</returns>
        ''' <remarks>Filter cannot be dropped on InsideItemTemplate of SHV/GRV.</remarks>
        Public Overrides Function CanDrop(ByVal sectionName As Designer.RowSectionType) As Boolean
            Dim dataLayout As Designer.DataLayout
            ' The page and its current data layout are read without checking for Nothing, so both
            ' must exist when a drop is tested.
            Dim page As DesignAndPreviewPage = Main.MainForm.Instance.CurrentDesignAndPreviewPage
            dataLayout = page.blockEditor.CurrentDataLayout

            Dim isInsideItemTemplate As Boolean
            ' Blank panels decide the inside-item-template case through a shared page method that
            ' does not use sectionName. Other layouts ask the page about this particular section.
            If dataLayout.Type = Designer.LayoutType.BlankPanel Then
                isInsideItemTemplate = DesignAndPreviewPage.GetInsideItemTemplateForBlankPanel()
            Else
                isInsideItemTemplate = page.GetInsideitemTemplateOfCurrentLayout(sectionName)
            End If
            If isInsideItemTemplate Then
                Return False
            End If

            ' At most one ShowFilter is allowed per panel. If the component definition already has
            ' a show-selected-filter attribute group for the current panel, the drop is refused
            ' before _canDrop is checked.
            If Me.FilterType = "ShowFilter" Then
                'If the Filter Name is duplicated on another ShowFilter object, return false.
                Dim panelName As String = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CurrentPanelName
                Dim compDef As Designer.Cdf.ComponentDefinition = Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.CompDef
                Dim attrGroup As Designer.Cdf.ComponentAttributeGroup = compDef.GetShowSelectedFilter(panelName)
                If Not IsNothing(attrGroup) Then
                    Return False
                End If
            End If

            ' Once both checks pass, the result is the canDrop flag passed to the constructor.
            Return Me._canDrop
        End Function

        ''' <summary>
        ''' Object Type
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ObjectType() As String
            Get
                Return ("Filters")
            End Get
        End Property

        ''' <summary>
        ''' Gets the generated prototype HTML tag
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property GetGenTagPrototype() As String()
            Get

                'Place the search button next to the search box
                Select Case Me.FilterType
                    ' Search output depends on the design family and device size. The modern
                    ' family on a small device gives the search box and a plain button in one
                    ' string. Larger devices wrap the box and an image button in a panelSearchBox
                    ' table. Other families return three strings, and only these include the
                    ' label.
                    Case "Search"

                        'Design views
                        If Designer.SharedUtils.IsModernFamily() Then
                            If Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DeviceSize() = Designer.Cdf.Constants.DeviceSizeEnum.Small Then
                                Return New String() {"<GEN:SEARCHFILTER NAME=""" & Me.FilterName & """ /> " & "<GEN:BUTTON NAME=""" & Me.ButtonName & """/>"}
                            Else
                                Return New String() {"<table class=""panelSearchBox""><tr>" & "<td><GEN:SEARCHFILTER NAME=""" & Me.FilterName & """ /> " & "<GEN:IMAGEBUTTON NAME=""" & Me.ButtonName & """/></td></tr></table>"}
                            End If
                        Else
                            Return New String() {"<GEN:TEXT NAME=""" & Me.LabelName & """/> ", "<GEN:SEARCHFILTER NAME=""" & Me.FilterName & """ /> ", "<GEN:BUTTON NAME=""" & Me.ButtonName & """/>"}
                        End If

                    ' OrderSort has a prototype only for DropDownList. Any other style leaves the
                    ' inner Select and reaches the final Return Nothing.
                    Case "OrderSort"
                        Select Case _filterStyle
                            Case "DropDownList"
                                Return New String() {"<GEN:LABEL NAME=""" & Me.LabelName & """/> ", "<GEN:ORDERSORT NAME=""" & Me.FilterName & """/> "}
                        End Select


                    Case "Filter"

                        Select Case (_filterStyle)
                            Case "DropDownList"
                                Return New String() {"<GEN:FIELDLABEL NAME=""" & Me.LabelName & """/> ", "<GEN:FIELDFILTER NAME=""" & Me.FilterName & """ /> "}

                            Case "ListBox"
                                Return New String() {"<GEN:FIELDLABEL NAME=""" & Me.LabelName & """/> ", "<GEN:FIELDFILTER NAME=""" & Me.FilterName & """ /> ", "<GEN:BUTTON NAME=""" & Me.ButtonName & """/>"}

                            ' In the modern family, the range filter gives two strings: the label,
                            ' then both boxes with the range text in an rft span between them, and
                            ' no button. Other families add the button as a third string.
                            Case "TextBox"

                                'New Design-Scheme
                                If Designer.SharedUtils.IsModernFamily() Then
                                    Return New String() {"<GEN:FIELDLABEL NAME=""" & Me.LabelName & """/> ",
                                                     "<GEN:FIELDFILTER NAME=""" & Me.FilterName & """ /> " _
                                                     & "<span class=""rft""><GEN:TEXT NAME=""" & Me.DateRangeLabelName & """ /></span> " _
                                                     & "<GEN:FIELDFILTER NAME=""" & Me.FilterToName & """ /> "}
                                Else
                                    Return New String() {"<GEN:FIELDLABEL NAME=""" & Me.LabelName & """/> ",
                                                        "<GEN:FIELDFILTER NAME=""" & Me.FilterName & """ /> " _
                                                        & "<span class=""rft""><GEN:TEXT NAME=""" & Me.DateRangeLabelName & """ /></span> " _
                                                        & "<GEN:FIELDFILTER NAME=""" & Me.FilterToName & """ /> ", _
                                                        "<GEN:BUTTON NAME=""" & Me.ButtonName & """/>"}
                                End If
                        End Select
                        ' A Filter style not handled above returns a one-element array holding an
                        ' empty string, whereas Names returns Nothing for the same case.
                        Return New String() {""}


                    Case "ShowFilter"
                        Return New String() {"<GEN:FIELDLABEL NAME=""" & Me.LabelName & """/> ", _
                                              "<GEN:SELECTION NAME=""" & Me.FilterName & """ /> "}

                End Select

                ' Reached for unlisted filter types and for an OrderSort whose style is not
                ' DropDownList.
                Return Nothing

            End Get
        End Property

        ''' <summary>
        ''' Return filterName if is set, otherwise return "FilterName".
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property FilterName() As String
            Get
                ' The default is stored in _filterName, so reading an empty name changes the
                ' object's state.
                If (_filterName Is Nothing) OrElse (_filterName.Trim() = "") Then
                    _filterName = "FilterName"
                End If
                Return _filterName
            End Get
            Set(ByVal value As String)
                _filterName = value
            End Set
        End Property

        ''' <summary>
        ''' Return lablelName if is set, otherwise return null.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property LabelName() As String
            Get
                Return _lableName
            End Get
            Set(ByVal value As String)
                _lableName = value
            End Set
        End Property

        ''' <summary>
        ''' Return buttonName if set, otherwise return null.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property ButtonName() As String
            Get
                Return _buttonName
            End Get
            Set(ByVal value As String)
                _buttonName = value
            End Set
        End Property

        ''' <summary>
        ''' Return DateRangeLabelName if set, otherwise return null.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Property DateRangeLabelName() As String
            Get
                Return _dateRangeLableName
            End Get
            Set(ByVal value As String)
                _dateRangeLableName = value
            End Set
        End Property

        Friend Property FilterToName() As String
            Get
                Return _filterToName
            End Get
            Set(ByVal value As String)
                _filterToName = value
            End Set
        End Property

        ''' <summary>
        ''' Return fieldName
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property FieldName() As String
            Get
                ' Search always reports the placeholder "FieldName". Filter and OrderSort use the
                ' placeholder only when the stored field name is empty or blank. ShowFilter and
                ' unlisted types return Nothing.
                Select Case Me.FilterType
                    Case "Search"
                        Return "FieldName"

                    Case "Filter"
                        If (_fieldName Is Nothing) OrElse (_fieldName.Trim() = "") Then
                            Return "FieldName"
                        End If
                        Return _fieldName

                    Case "OrderSort"
                        If (_fieldName Is Nothing) OrElse (_fieldName.Trim() = "") Then
                            Return "FieldName"
                        End If
                        Return _fieldName
                End Select
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Clone a filterObject.
        ''' </summary>
        ''' <returns>FiltersTreeObject</returns>
        ''' <remarks></remarks>
        Friend Function Clone() As FiltersTreeObject
            ' Search, OrderSort and ShowFilter are rebuilt through the first constructor, which
            ' recomputes the names from type and style. Label, button and range names changed
            ' through the setters after construction are therefore not carried over; Name is
            ' passed in as filterName.
            Select Case _filterType
                Case "Search"
                    Return New FiltersTreeObject(Me.TableName, _tableAliasName, Me.TableCodeName, Me.Name, Me.FieldName, Me.FilterType, Me.FilterStyle, _canDrop)
                Case "OrderSort"
                    Return New FiltersTreeObject(Me.TableName, _tableAliasName, Me.TableCodeName, Me.Name, Me.FieldName, Me.FilterType, Me.FilterStyle, _canDrop)
                Case "Filter"
                    ' Filter goes through the second constructor with _payload.Clone, so _payload
                    ' must not be Nothing here. The alias comes before the table name in this
                    ' call, matching that constructor's parameter order.
                    Return New FiltersTreeObject(_payload.Clone, TableAliasName, TableName, Me.TableCodeName, Me.Name, Me.FieldName, Me.FilterType, Me.FilterStyle, _canDrop)
                Case "ShowFilter"
                    Return New FiltersTreeObject(Me.TableName, _tableAliasName, Me.TableCodeName, Me.Name, Me.FieldName, Me.FilterType, Me.FilterStyle, _canDrop)

            End Select
            ' Unlisted filter types give Nothing.
            Return Nothing
        End Function

        ''' <summary>
        ''' Return payload
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Payload() As BlockEditor.FiltersPayload
            Get
                Return _payload
            End Get
            Set(ByVal value As BlockEditor.FiltersPayload)
                _payload = value
            End Set
        End Property

        ''' <summary>
        ''' Return filterType.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property FilterType() As String
            Get
                Return _filterType
            End Get
        End Property

        ''' <summary>
        ''' Return filterStyle.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property FilterStyle() As String
            Get
                Return _filterStyle
            End Get
        End Property

        ''' <summary>
        ''' Return tableName.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property TableName() As String
            Get
                Return _tableName
            End Get
        End Property

        ''' <summary>
        ''' Return the tableAliasName.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property TableAliasName() As String
            Get
                Return _tableAliasName
            End Get
        End Property

        Friend Property DatabaseTable() As GalvaVik.Designer.DatabaseTable
            Get
                Return _databaseTable
            End Get
            Set(ByVal value As GalvaVik.Designer.DatabaseTable)
                _databaseTable = value
            End Set
        End Property
#End Region

    End Class
End Namespace
