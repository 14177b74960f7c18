' Holds the stored settings of one filter control as public properties over private fields, in the
' same XML-serializable shape as the other control classes here. Field initializers give the
' defaults that a new or deserialized instance starts with: a field filter shown as a drop-down
' list, using the "=" operator in single list-box mode. Initialise copies values from another
' instance member by member. It skips string values that are Nothing on the source, so this
' instance keeps its own values for those.
Namespace Designer

'<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class FilterControl

    '<remarks/>
    Public Property FieldName() As String
        Get
            Return Me.fieldNameField
        End Get
        Set(ByVal value As String)
            Me.fieldNameField = value
        End Set
    End Property


    '<remarks/>
    Public Property Name() As String
        Get
            Return Me.nameField
        End Get
        Set(ByVal value As String)
            Me.nameField = value
        End Set
    End Property

    '<remarks/>
    Public Property Index() As Int32
        Get
            Return Me.indexField
        End Get
        Set(ByVal value As Int32)
            Me.indexField = value
        End Set
    End Property

    '<remarks/>
    Public Property ParentName() As String
        Get
            Return Me.parentNameField
        End Get
        Set(ByVal value As String)
            Me.parentNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property TableName() As String
        Get
            Return Me.tableNameField
        End Get
        Set(ByVal value As String)
            Me.tableNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property AboveColumnFilterButtonName() As String
        Get
            Return Me.aboveColumnFilterButtonNameField
        End Get
        Set(ByVal value As String)
            Me.aboveColumnFilterButtonNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property SortByName() As String
        Get
            Return Me.sortByNameField
        End Get
        Set(ByVal value As String)
            Me.sortByNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property FilterLabel() As String
        Get
            Return Me.filterLabelField
        End Get
        Set(ByVal value As String)
            Me.filterLabelField = value
        End Set
    End Property

    '<remarks/>
    Public Property FilterType() As String
        Get
            Return Me.filterTypeField
        End Get
        Set(ByVal value As String)
            Me.filterTypeField = value
        End Set
    End Property

    '<remarks/>
    Public Property FilterStyle() As String
        Get
            Return Me.filterStyleField
        End Get
        Set(ByVal value As String)
            Me.filterStyleField = value
        End Set
    End Property

    '<remarks/>
    Public Property Format() As FilterFormatType
        Get
            Return Me.formatField
        End Get
        Set(ByVal value As FilterFormatType)
            Me.formatField = value
        End Set
    End Property

    '<remarks/>
    Public Property FromFilterName() As String
        Get
            Return Me.fromFilterNameField
        End Get
        Set(ByVal value As String)
            Me.fromFilterNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property RangeFilterText() As String
        Get
            Return Me.rangeFilterTextField
        End Get
        Set(ByVal value As String)
            Me.rangeFilterTextField = value
        End Set
    End Property

    '<remarks/>
    Public Property ToFilterName() As String
        Get
            Return Me.toFilterNameField
        End Get
        Set(ByVal value As String)
            Me.toFilterNameField = value
        End Set
    End Property

    '<remarks/>
    Public Property IsRangeFilter() As Boolean
        Get
            Return Me.isRangeFilterField
        End Get
        Set(ByVal value As Boolean)
            Me.isRangeFilterField = value
        End Set
    End Property

    '<remarks/>
    Public Property [Operator]() As String
        Get
            Return Me.operatorField
        End Get
        Set(ByVal value As String)
            Me.operatorField = value
        End Set
    End Property

    '<remarks/>
    Public Property ListBoxMode() As String
        Get
            Return Me.listBoxModeField
        End Get
        Set(ByVal value As String)
            Me.listBoxModeField = value
        End Set
    End Property

    '<remarks/>
    Public Property SortBy() As String
        Get
            Return Me.sortByField
        End Get
        Set(ByVal value As String)
            Me.sortByField = value
        End Set
    End Property

    '<remarks/>
    Public Property RedirectURL() As String
        Get
            Return Me.redirectURLField
        End Get
        Set(ByVal value As String)
            Me.redirectURLField = value
        End Set
    End Property

    '<remarks/>
    Public Property IsShowSelectedFilter() As Boolean
        Get
            Return Me.isShowSelectedFilterField
        End Get
        Set(ByVal value As Boolean)
            Me.isShowSelectedFilterField = value
        End Set
    End Property

    Private fieldNameField As String = ""
    Private nameField As String = ""
    Private indexField As Integer = 0
    Private parentNameField As String = ""
    Private tableNameField As String = ""
    ''' <summary>
    ''' Empty-string initializers mean a new instance never holds Nothing in these members, so a
    ''' later Initialise that uses such an instance as its source copies every one of them.
    ''' </summary>
    Private aboveColumnFilterButtonNameField As String = ""
    Private sortByNameField As String = ""
    Private filterLabelField As String = ""
    ''' <summary>
    ''' New and deserialized instances start as a field filter shown as a drop-down list until the
    ''' XML or Initialise sets something else.
    ''' </summary>
    Private filterTypeField As String = "FieldFilter"
    Private filterStyleField As String = "DropDownList"
    ''' <summary>
    ''' Has no initializer, so it starts at the default value of FilterFormatType.
    ''' </summary>
    Private formatField As FilterFormatType
    Private fromFilterNameField As String = ""
    Private rangeFilterTextField As String = ""
    Private toFilterNameField As String = ""
    ''' <summary>
    ''' Range filtering is off by default, and the From and To names and RangeFilterText start
    ''' empty.
    ''' </summary>
    Private isRangeFilterField As Boolean = False
    ''' <summary>
    ''' Defaults to "="; the property is declared as [Operator] because Operator is a Visual Basic
    ''' keyword, and it is still serialized under the name Operator.
    ''' </summary>
    Private operatorField As String = "="
    ''' <summary>
    ''' Single-selection list mode is the default for a new or deserialized instance.
    ''' </summary>
    Private listBoxModeField As String = "Single"
    Private sortByField As String = ""
    Private redirectURLField As String = ""
    Private isShowSelectedFilterField As Boolean = False


    'Add new fields here
    'remember to edit the Initialise method below(if needed, eg for all simple types)


    Friend Sub Initialise(ByVal fctrl As FilterControl)

        ' A Nothing source makes this a no-op.
        If IsNothing(fctrl) Then
            Return
        End If

        ' Initialise overlays the source on this instance rather than resetting it: members it
        ' does not assign, and strings that are Nothing on the source, keep this instance's
        ' values.
        Dim s As String
        Dim b As Boolean
        Dim i As Integer
        Dim e As FilterFormatType

        ' Each string is copied only when it is not Nothing, so an empty string on the source does
        ' overwrite a non-empty value here.
        s = fctrl.AboveColumnFilterButtonName
        If Not IsNothing(s) Then
            Me.AboveColumnFilterButtonName = s
        End If

        s = fctrl.SortByName
        If Not IsNothing(s) Then
            Me.SortByName = s
        End If

        s = fctrl.FieldName
        If Not IsNothing(s) Then
            Me.FieldName = s
        End If

        s = fctrl.FilterLabel
        If Not IsNothing(s) Then
            Me.FilterLabel = s
        End If

        s = fctrl.FilterStyle
        If Not IsNothing(s) Then
            Me.FilterStyle = s
        End If

        ' FilterType and FilterStyle are copied even when they still hold their "FieldFilter" and
        ' "DropDownList" defaults, because those values are not Nothing.
        s = fctrl.FilterType
        If Not IsNothing(s) Then
            Me.FilterType = s
        End If

        e = fctrl.Format
        If Not IsNothing(e) Then
            Me.Format = e
        End If

        s = fctrl.FromFilterName
        If Not IsNothing(s) Then
            Me.FromFilterName = s
        End If

        ' Index and IsRangeFilter are value types that are boxed for IsNothing, which never
        ' returns True for them, so both are always copied, including 0 and False.
        i = fctrl.Index
        If Not IsNothing(i) Then
            Me.Index = i
        End If

        b = fctrl.IsRangeFilter
        If Not IsNothing(b) Then
            Me.IsRangeFilter = b
        End If

        ' Name is copied like any other string, so two controls initialised from the same source
        ' end up with the same Name unless the caller renames one of them.
        s = fctrl.Name
        If Not IsNothing(s) Then
            Me.Name = s
        End If

        s = fctrl.ParentName
        If Not IsNothing(s) Then
            Me.ParentName = s
        End If

        s = fctrl.RangeFilterText
        If Not IsNothing(s) Then
            Me.RangeFilterText = s
        End If

        s = fctrl.TableName
        If Not IsNothing(s) Then
            Me.TableName = s
        End If

        s = fctrl.ToFilterName
        If Not IsNothing(s) Then
            Me.ToFilterName = s
        End If


    End Sub

End Class

End Namespace
