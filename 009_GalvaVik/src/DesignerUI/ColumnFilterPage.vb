' Defines the drag objects that carry column-header filters, action and pagination buttons, filter
' buttons, field values and search or filter controls into the designer through IDragNDropObject.
' Each object reports element names through Names and builds GEN markup fragments from those same
' names in GetGenTagPrototype, so a drop target can insert the markup and know which named
' elements it added. A control-type or filter-mode string picks which elements appear, and an
' unrecognised value yields Nothing or an empty fragment, depending on the class. Objects that
' hold a DesignerTable read TableName and TableAliasName through it, so Table must be set before
' either is read. Most element names have no default, and an unset name ends up as an empty NAME
' attribute, because concatenating Nothing gives an empty string.
Imports System.ComponentModel
Imports ComponentFactory.Krypton.Toolkit
Imports System.Drawing

Imports ComponentFactory.Krypton.Navigator

Imports System.Runtime.InteropServices
Imports GalvaVik.Designer

Namespace DesignerUI
Partial Class ColumnFilterPage
    Inherits ComponentFactory.Krypton.Navigator.KryptonPage

    ''' <summary>
    ''' Contains  field/label controls
    ''' </summary>
    ''' <remarks></remarks>
#Region "Filed label, value and controls details supplied by AbovecolumnControl"
    Partial Private Class AboveColumnFilterDragObject
        Implements IDragNDropObject

        ''' <summary>
        ''' _fieldFilterName, _labelName, _secondFilterName and _buttonName become the NAME
        ''' attributes of the generated markup; _filterFieldName falls back to FieldName when it is
        ''' blank.
        ''' </summary>
        Private _columnName, _controlType, _filterFieldName, _fieldFilterName, _fieldName As String
        Private _buttonName, _labelName, _secondFilterName As String
        Private _table As GalvaVik.Designer.DesignerTable

        'Get name of control 
        Friend ReadOnly Property ColumnName() As String Implements IDragNDropObject.Name
            Get
                Return _columnName
            End Get
        End Property

        'Get control type
        Friend ReadOnly Property ControlType() As String
            Get
                Return _controlType
            End Get
        End Property

        'Get or set the filter field name, defaulting to the field name
        Friend Property FilterFieldName() As String
            Get
                ' A blank or whitespace-only value is replaced by FieldName and stored, so later
                ' reads return that copied value; when the field name is also blank, the stored
                ' result is the literal "FieldName".
                If Me._filterFieldName Is Nothing OrElse Me._filterFieldName.Trim() = "" Then
                    Me._filterFieldName = FieldName
                End If
                Return Me._filterFieldName
            End Get
            Set(ByVal Value As String)
                Me._filterFieldName = Value
            End Set
        End Property

        'Return the html schema for each of gen schema based on the control type of the control.
        Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
            Get
                ' For "TextBox" the four names follow the order of the elements in the TextBox
                ' markup built by GetGenTagPrototype; any control type other than the two listed
                ' returns Nothing rather than an empty array.
                Select Case _controlType
                    Case "TextBox"
                        Return New String() {Me.FieldFilterName, Me.LabelName, Me.SecondFilterName, Me.ButtonName}
                    Case "DropDownList"
                        Return New String() {Me.FieldFilterName, Me.ButtonName}
                    Case Else
                        Return Nothing
                End Select

            End Get
        End Property

        'Get Object type
        Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
            Get
                ' Fixed kind string that lets a consumer tell the drag objects apart; each drag
                ' class here returns a different value ("AboveColumnFilters", "Buttons",
                ' "FieldValue", "FilterButtons", "Filters").
                Return "AboveColumnFilters"
            End Get
        End Property

        'Get the gen schema of the controls
        Friend ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
            Get
                ' Starts empty, so an unrecognised control type still returns a one-element array
                ' holding an empty string, unlike Names, which returns Nothing. For "TextBox" with
                ' names F1, L1, F2 and B1, the single string is a padded div holding FIELDFILTER
                ' F1, LABEL L1 inside a span, FIELDFILTER F2 and BUTTON B1, separated by line
                ' breaks.
                Dim genTag As String = ""
                Select Case _controlType
                    Case "DropDownList"
                        genTag = "<GEN:FIELDFILTER NAME=""" & Me.FieldFilterName & """ />"
                    Case "TextBox"
                        genTag = "<Br/><div class=""columnHeaderFilterPadding""><GEN:FIELDFILTER NAME=""" & Me.FieldFilterName & _
                            """ /><Br/><span class=""rft""><GEN:LABEL NAME=""" & Me.LabelName & _
                            """ /></span><Br/><GEN:FIELDFILTER NAME=""" & Me.SecondFilterName & _
                            """ /><GEN:BUTTON NAME=""" & Me.ButtonName & """/></div>"
                End Select
                Return New String() {genTag}
            End Get
        End Property

        'Name 
        Friend Property FieldFilterName() As String
            Get
                Return _fieldFilterName
            End Get
            Set(ByVal Value As String)
                _fieldFilterName = Value
            End Set
        End Property

        'Name the schema
        Friend Property ButtonName() As String
            Get
                Return _buttonName
            End Get
            Set(ByVal Value As String)
                _buttonName = Value
            End Set
        End Property

        'Name the schema
        Friend Property LabelName() As String
            Get
                Return _labelName
            End Get
            Set(ByVal Value As String)
                _labelName = Value
            End Set
        End Property

        'Name the schema
        Friend Property SecondFilterName() As String
            Get
                Return _secondFilterName
            End Get
            Set(ByVal Value As String)
                _secondFilterName = Value
            End Set
        End Property

        ''' <summary>
        ''' FieldName of dragging control 
        ''' </summary>
        ''' <value>string Value</value>
        ''' <returns>string fieldname>FieldName</returns>
        ''' <remarks></remarks>
        'Name the FieldName
        Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
            Get
                ' Never returns blank: a missing or whitespace-only field name becomes the literal
                ' "FieldName", and FilterFieldName copies that value when its own value is blank.
                If Me._fieldName Is Nothing OrElse Me._fieldName.Trim() = "" Then
                    Return "FieldName"
                End If
                Return Me._fieldName
            End Get
        End Property

        'Name the Table
        Friend Property Table() As GalvaVik.Designer.DesignerTable
            Get
                Return Me._table
            End Get
            Set(ByVal Value As GalvaVik.Designer.DesignerTable)
                Me._table = Value
            End Set
        End Property

        'Return tablename
        Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
            Get
                ' Reads through _table with no null check, so Table must be assigned before
                ' TableName or TableAliasName is used.
                Return Me._table.Name
            End Get
        End Property
        '/// <summary>
        '/// Return tableAlias.
        ' /// </summary>
        ' /// <returns></returns>
        Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
            Get
                Return Me._table.AliasName
            End Get
        End Property
        'Get payload
        Friend ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
            Get
                ' Column-header filters carry no payload object; only the names and the markup
                ' describe what was dragged.
                Return Nothing
            End Get
        End Property
    End Class
#End Region



End Class

''' <summary>
''' Contains  filter/button controls
''' </summary>
''' <remarks></remarks>
#Region "Filter, filter button controls"
Partial Class ButtonDragHost
    Inherits DesignerBase

    Partial Private Class ButtonDragObject
        Implements IDragNDropObject

        ''' <summary>
        ''' _objectKind keeps the objType given to the constructor and picks the markup ("Button",
        ''' "GoButton" or "Pagination"); _canDrop is fixed at construction and answers every CanDrop
        ''' query.
        ''' </summary>
        Private _tableName, _tableCodeName, _buttonName, _objectKind As String
        Private _descriptor As ButtonDescriptors.ButtonDescriptor
        Private _canDrop As Boolean

        ''' <summary>
        ''' Builds the descriptor from the prototype and objType, then derives the button name. With
        ''' a prototype, the name is the table code name plus the action type's text, so code name
        ''' "Orders" and action "Delete" give "OrdersDelete". Without a prototype, "Pagination"
        ''' gives "OrdersPagination" and "GoButton" gives the fixed "GoButton". Any other objType
        ''' with no prototype leaves the name Nothing.
        ''' </summary>
        Public Sub New(ByVal tableName As String, ByVal tableCodeName As String, ByVal btnProtoType As GalvaVik.Designer.ButtonControl, ByVal canDrop As Boolean, ByVal objType As String)
            Me._tableName = tableName
            Me._tableCodeName = tableCodeName
            Me._descriptor = New ButtonDescriptors.ButtonDescriptor(btnProtoType, objType)
            Me._canDrop = canDrop
            If Not btnProtoType Is Nothing Then
                ' The name is read back through TableCodeName, so the assignment to _tableCodeName
                ' above has to stay before this line.
                Me._buttonName = Me.TableCodeName & btnProtoType.ButtonActionType.ToString()
            ElseIf objType = "Pagination" Then
                Me._buttonName = Me.TableCodeName & "Pagination"
            ElseIf objType = "GoButton" Then
                Me._buttonName = "GoButton"
            End If
            Me._objectKind = objType
        End Sub

        'Property fot name of controls
        Friend Property ButtonName() As String Implements IDragNDropObject.Name
            Get
                Return Me._buttonName
            End Get
            Set(ByVal Value As String)
                Me._buttonName = Value
            End Set
        End Property

        'Return names from gen schema
        Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
            Get
                ' A button has exactly one named element, which is the same name the interface
                ' reports as Name.
                Return New String() {_buttonName}
            End Get
        End Property
        'Get the field name
        Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' The section argument is ignored, so the answer is the constructor's flag for every row
        ''' section.
        ''' </summary>
        Friend Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            Return Me._canDrop
        End Function

        ''' <summary>
        ''' Explicit interface member that forwards to CanDrop, so interface callers and Friend
        ''' callers always get the same answer.
        ''' </summary>
        Private Function IDragNDropObject_CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean Implements IDragNDropObject.CanDrop
            Return CanDrop(sectionName)
        End Function

        'Get object type
        Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
            Get
                Return "Buttons"
            End Get
        End Property
        'Get or set the attribute
        Friend Property Descriptor() As ButtonDescriptors.ButtonDescriptor
            Get
                Return Me._descriptor
            End Get
            Set(ByVal Value As ButtonDescriptors.ButtonDescriptor)
                Me._descriptor = Value
            End Set
        End Property

        'get the value for payload
        Friend ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
            Get
                ' The payload is the descriptor built in the constructor, or whatever replaced it
                ' through Descriptor.
                Return Me._descriptor
            End Get
        End Property
        'Get the gen schema for the butoon
        Friend ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
            Get
                ' Chooses the tag by ObjectKind: "Button" gives IMAGEBUTTON, "GoButton" gives
                ' BUTTON and "Pagination" gives PAGINATION, each named by _buttonName, and any
                ' other kind yields one empty string. ObjectKind must not be Nothing here, because
                ' Equals is called on it.
                Dim genTag As String = ""
                If Me.ObjectKind.Equals("Button") Then
                    genTag = "<GEN:IMAGEBUTTON Name=""" & Me._buttonName & """ />"
                ElseIf Me.ObjectKind.Equals("GoButton") Then
                    genTag = "<GEN:BUTTON Name=""" & Me._buttonName & """ />"
                ElseIf Me.ObjectKind.Equals("Pagination") Then
                    genTag = "<GEN:PAGINATION Name=""" & Me._buttonName & """ />"
                End If
                Return New String() {genTag}
            End Get
        End Property

        'Return the tablename
        Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
            Get
                Return _tableName
            End Get
        End Property

        'Return the table alias name
        Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
            Get
                ' No alias is kept for buttons; only the table name passed to the constructor is
                ' stored.
                Return Nothing
            End Get
        End Property

        'Get objecttype
        Friend ReadOnly Property ObjectKind() As String
            Get
                Return _objectKind
            End Get
        End Property
        Friend Property TableCodeName() As String
            Get
                Return _tableCodeName
            End Get
            Set(ByVal Value As String)
                _tableCodeName = Value
            End Set
        End Property
    End Class

End Class
#End Region


''' <summary>
''' Contains   fieldvalues 
''' </summary>
Partial Friend Class FieldValueDragHost
    Inherits DesignerBase

    Partial Private Class FieldValueDragObject
        Implements IDragNDropObject

        ''' <summary>
        ''' _fieldValueName is at once the object's Name, its only entry in Names and the NAME of
        ''' its FIELDVALUE element.
        ''' </summary>
        Private _fieldValueName, _fieldName, _valueAlias As String
        Private _table As GalvaVik.Designer.DesignerTable
        'Get or set the name
        Friend Property FieldValueName() As String Implements IDragNDropObject.Name
            Get
                Return Me._fieldValueName
            End Get
            Set(ByVal Value As String)
                Me._fieldValueName = Value
            End Set
        End Property
        'Rerturn the names of the schema
        Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
            Get
                Return New String() {_fieldValueName}
            End Get
        End Property
        'Get the object type
        Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
            Get
                Return "FieldValue"
            End Get
        End Property
        'Get the name of the schema
        Friend ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
            Get
                ' A single element; for example, name "OrderDate" gives <GEN:FIELDVALUE
                ' NAME="OrderDate" />.
                Return New String() {"<GEN:FIELDVALUE NAME=""" + _fieldValueName + """ />"}
            End Get
        End Property

        'Get the field name 
        Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
            Get
                ' Unlike the filter objects, there is no placeholder here, so an unset field name
                ' is returned as Nothing.
                Return Me._fieldName
            End Get
        End Property

        'Get or set the table
        Friend Property Table() As GalvaVik.Designer.DesignerTable
            Get
                Return Me._table
            End Get
            Set(ByVal Value As GalvaVik.Designer.DesignerTable)
                Me._table = Value
            End Set
        End Property
        'Get or set the value alias
        Friend Property ValueAlias() As String
            Get
                Return Me._valueAlias
            End Get
            Set(ByVal Value As String)
                Me._valueAlias = Value
            End Set
        End Property

        'Get the tablename
        Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
            Get
                ' Table must be set first, because both table properties read through it with no
                ' check.
                Return Me._table.Name
            End Get
        End Property

        'Get the table aliasname
        Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
            Get
                Return Me._table.AliasName
            End Get
        End Property

        'Get the payload
        Friend ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
            Get
                Return Nothing
            End Get
        End Property
    End Class
End Class


''' <summary>
''' Contains  filter/button controls
''' </summary>
''' <remarks></remarks>
#Region "FilterButtons"
Partial Class FilterButtonDragHost
    Inherits DesignerBase

    Partial Private Class FilterButtonDragObject
        Implements IDragNDropObject

        Private _tableName, _tableCodeName, _buttonName, _objectKind As String
        Private _descriptor As ButtonDescriptors.FilterButtonDescriptor
        Private _canDrop As Boolean

        ''' <summary>
        ''' Names the button the same way ButtonDragObject does, but takes no object type: a
        ''' prototype gives table code name plus action type, and no prototype always gives
        ''' "GoButton".
        ''' </summary>
        Public Sub New(ByVal tableName As String, ByVal tableCodeName As String, ByVal btnProtoType As GalvaVik.Designer.ButtonControl, ByVal canDrop As Boolean)
            Me._tableName = tableName
            Me._tableCodeName = tableCodeName
            ' The filter-button descriptor is built from the prototype alone, and that descriptor
            ' is what Payload later returns.
            Me._descriptor = New ButtonDescriptors.FilterButtonDescriptor(btnProtoType)
            Me._canDrop = canDrop
            If Not btnProtoType Is Nothing Then
                ' _tableCodeName is assigned above because this name is built through
                ' TableCodeName.
                Me._buttonName = Me.TableCodeName & btnProtoType.ButtonActionType.ToString()
            Else
                Me._buttonName = "GoButton"
            End If
            Me._objectKind = Me.ObjectKind
        End Sub

        'Get or set the name 
        Friend Property ButtonName() As String Implements IDragNDropObject.Name
            Get
                Return Me._buttonName
            End Get
            Set(ByVal Value As String)
                Me._buttonName = Value
            End Set
        End Property
        'Return thename of the schema
        Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
            Get
                Return New String() {_buttonName}
            End Get
        End Property
        'Get the fieleName
        Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
            Get
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' As with ButtonDragObject, the section is ignored and the constructor's flag decides.
        ''' </summary>
        Friend Function CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean
            Return _canDrop
        End Function

        Private Function IDragNDropObject_CanDrop(ByVal sectionName As GalvaVik.Designer.RowSectionType) As Boolean Implements IDragNDropObject.CanDrop
            Return CanDrop(sectionName)
        End Function

        'Objecttype
        Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
            Get
                Return "FilterButtons"
            End Get
        End Property
        'Get or set the attribute
        Friend Property Descriptor() As ButtonDescriptors.FilterButtonDescriptor
            Get
                Return Me._descriptor
            End Get
            Set(ByVal Value As ButtonDescriptors.FilterButtonDescriptor)
                Me._descriptor = Value
            End Set
        End Property
        'Get the payload
        Friend ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
            Get
                Return _descriptor
            End Get
        End Property
        'Get the gen schema
        Friend ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
            Get
                ' Always a plain BUTTON element, whatever the prototype; an object built without a
                ' prototype gives <GEN:BUTTON Name="GoButton" />.
                Return New String() {"<GEN:BUTTON Name=""" + _buttonName + """ />"}
            End Get
        End Property
        'Get the table name
        Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
            Get
                Return _tableName
            End Get
        End Property
        'Get the aliasname
        Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
            Get
                Return Nothing
            End Get
        End Property

        'Get the objecttype
        Friend ReadOnly Property ObjectKind() As String
            Get
                Return _objectKind
            End Get
        End Property
        'get or set the table code name
        Friend Property TableCodeName() As String
            Get
                Return _tableCodeName
            End Get
            Set(ByVal Value As String)
                _tableCodeName = Value
            End Set
        End Property

    End Class

End Class
#End Region

''' <summary>
''' Contains  Filters
''' </summary>
''' 
Partial Class FilterDragHost
    Inherits DesignerBase

    ''' <summary>
    ''' Contains  Filters details
    ''' </summary>
    ''' <remarks></remarks>
#Region "Filter details"
    Partial Private Class FilterDragObject
        Implements IDragNDropObject

        ''' <summary>
        ''' _filterMode ("Search" or "Filter") and _controlType together decide which element names
        ''' and which markup this object produces.
        ''' </summary>
        Private _controlName, _columnFieldName, _controlType, _fieldName, _filterMode As String
        Private _filterName, _labelName, _buttonName, _textLabelName, _secondFilterName As String
        Private _table As GalvaVik.Designer.DesignerTable

        Friend ReadOnly Property ControlName() As String Implements IDragNDropObject.Name
            Get
                Return Me._controlName
            End Get
        End Property
        Friend Property ColumnFieldName() As String
            Get
                ' Blank values are replaced by FieldName and stored. In "Search" mode that is
                ' always the literal "FieldName". In an unrecognised mode FieldName returns
                ' Nothing, so the stored value stays Nothing and the check repeats on every read.
                If Me._columnFieldName Is Nothing OrElse Me._columnFieldName.Trim() = "" Then
                    Me._columnFieldName = FieldName
                End If
                Return Me._columnFieldName
            End Get
            Set(ByVal Value As String)
                Me._columnFieldName = Value
            End Set
        End Property
        Friend ReadOnly Property Names() As String() Implements IDragNDropObject.Names
            Get
                ' Names in markup order for each mode: Search gives label, filter and button,
                ' while Filter depends on the control type, and TextBox adds the text label and
                ' the second filter. An unknown control type or an unknown mode returns Nothing.
                Select Case Me.FilterMode
                    Case "Search"
                        Return New String() {Me.LabelName, Me.FilterName, Me.ButtonName}
                    Case "Filter"
                        Select Case Me._controlType
                            Case "TextBox"
                                'Filter textbox and labels
                                Return New String() {Me.LabelName, Me.FilterName, Me.TextLabelName, Me.SecondFilterName, Me.ButtonName}
                            Case "DropDownList"
                                'Filter dropdown list
                                Return New String() {Me.LabelName, Me.FilterName}
                            Case "ListBox"
                                'Filter listbox
                                Return New String() {Me.LabelName, Me.FilterName, Me.ButtonName}
                            Case Else
                                Return Nothing
                        End Select
                End Select
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property ObjectType() As String Implements IDragNDropObject.ObjectType
            Get
                Return "Filters"
            End Get
        End Property

        Friend ReadOnly Property GetGenTagPrototype() As String() Implements IDragNDropObject.GetGenTagPrototype
            Get
                ' Starts as Nothing, so an unrecognised FilterMode returns Nothing, while an
                ' unknown control type in "Filter" mode returns one empty string.
                Dim genTag() As String = Nothing

                Select Case Me.FilterMode
                    Case "Search"
                        ' Search mode makes three strings; for example, names "L", "F" and "B"
                        ' give <GEN:TEXT NAME="L"/>, <GEN:SEARCHFILTER NAME="F" /> and <GEN:BUTTON
                        ' NAME="B"/>, each followed by a space except the last.
                        genTag = (New String() {"<GEN:TEXT NAME=""" _
                                + Me.LabelName + """/> ", _
                                "<GEN:SEARCHFILTER NAME=""" _
                                + Me.FilterName + """ /> ", _
                                "<GEN:BUTTON NAME=""" _
                                + Me.ButtonName + """/>"})
                    ' Filter mode labels the control with FIELDLABEL instead of TEXT and uses
                    ' FIELDFILTER, adding a BUTTON only for ListBox and TextBox.
                    Case "Filter"
                        Select Case Me._controlType
                            Case "DropDownList"
                                'Dropdown list
                                genTag = (New String() {"<GEN:FIELDLABEL NAME=""" _
                                        + Me.LabelName + """/> ", _
                                        "<GEN:FIELDFILTER NAME=""" _
                                        + Me.FilterName + """ /> "})
                            Case "ListBox"
                                'Listbox
                                genTag = (New String() {"<GEN:FIELDLABEL NAME=""" _
                                        + Me.LabelName + """/> ", _
                                        "<GEN:FIELDFILTER NAME=""" _
                                        + Me.FilterName + """ /> ", _
                                        "<GEN:BUTTON NAME=""" _
                                        + Me.ButtonName + """/>"})

                            Case "TextBox"
                                'Texbox
                                genTag = (New String() {"<GEN:FIELDLABEL NAME=""" _
                                        + Me.LabelName + """/> ", _
                                        "<GEN:FIELDFILTER NAME=""" _
                                        + Me.FilterName + """ /> <span class=""rft""><GEN:LABEL NAME=""" + Me.TextLabelName + """ /></span> <GEN:FIELDFILTER NAME=""" + Me.SecondFilterName + """ /> ", _
                                        "<GEN:BUTTON NAME=""" _
                                        + Me.ButtonName + """/>"})
                            Case Else
                                genTag = (New String() {""})
                        End Select
                End Select

                Return genTag
            End Get
        End Property

        Friend Property FilterName() As String
            Get
                ' A blank filter name is replaced by the literal "FilterName" and stored, so
                ' FilterName, and every tag built from it, is never empty.
                If Me._filterName Is Nothing OrElse Me._filterName.Trim() = "" Then
                    Me._filterName = "FilterName"
                End If
                Return Me._filterName
            End Get
            Set(ByVal Value As String)
                Me._filterName = Value
            End Set
        End Property
        Friend Property LabelName() As String
            Get
                Return Me._labelName
            End Get
            Set(ByVal Value As String)
                Me._labelName = Value
            End Set
        End Property
        Friend Property ButtonName() As String
            Get
                Return Me._buttonName
            End Get
            Set(ByVal Value As String)
                Me._buttonName = Value
            End Set
        End Property
        Friend Property TextLabelName() As String
            Get
                Return Me._textLabelName
            End Get
            Set(ByVal Value As String)
                Me._textLabelName = Value
            End Set
        End Property
        Friend Property SecondFilterName() As String
            Get
                Return Me._secondFilterName
            End Get
            Set(ByVal Value As String)
                Me._secondFilterName = Value
            End Set
        End Property
        Friend ReadOnly Property Payload() As Object Implements IDragNDropObject.Payload
            Get
                ' The payload is the mode string itself, so a drop target receives "Search" or
                ' "Filter" rather than a descriptor.
                Return Me.FilterMode
            End Get
        End Property

        ''' <summary>
        ''' FieldName of dragging control 
        ''' </summary>
        ''' <value>string Value</value>
        ''' <returns>string fieldname>FieldName</returns>
        ''' <remarks></remarks>
        Friend ReadOnly Property FieldName() As String Implements IDragNDropObject.FieldName
            Get
                ' Search mode always reports the placeholder "FieldName"; Filter mode reports the
                ' stored name, or that placeholder when the name is blank; any other mode gives
                ' Nothing.
                Select Case Me.FilterMode
                    Case "Search"
                        Return "FieldName"
                    Case "Filter"
                        If Me._fieldName Is Nothing OrElse Me._fieldName.Trim() = "" Then
                            Return "FieldName"
                        End If
                        Return Me._fieldName
                End Select
                Return Nothing
            End Get
        End Property

        Friend ReadOnly Property FilterMode() As String
            Get
                Return Me._filterMode
            End Get
        End Property
        Friend ReadOnly Property ControlType() As String
            Get
                Return _controlType
            End Get
        End Property
        'Get table name
        Friend ReadOnly Property TableName() As String Implements IDragNDropObject.TableName
            Get
                ' Reads through _table with no check, so Table must be assigned before TableName
                ' or TableAliasName.
                Return _table.Name
            End Get
        End Property
        'Get TableAliasName 
        Private ReadOnly Property TableAliasName() As String Implements IDragNDropObject.TableAliasName
            Get
                Return _table.AliasName
            End Get
        End Property
        'Get or set the filter table 
        Friend Property Table() As GalvaVik.Designer.DesignerTable
            Get
                Return Me._table
            End Get
            Set(ByVal Value As GalvaVik.Designer.DesignerTable)
                Me._table = Value
            End Set
        End Property
    End Class

#End Region
End Class
End Namespace
