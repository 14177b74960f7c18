Namespace Designer

'<remarks/>
<System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.42"), _
Serializable(), _
System.ComponentModel.DesignerCategoryAttribute("code")> _
Public Class FieldLabelControl

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor. The field initializers below then
    ''' supply the defaults for any element missing from the XML, such as Hyperlink True and
    ''' OrderSort False.
    ''' </summary>
    Public Sub New()
    End Sub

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
    Public Property Hyperlink() As Boolean
        Get
            Return Me.hyperlinkField
        End Get
        Set(ByVal value As Boolean)
            Me.hyperlinkField = value
        End Set
    End Property

    '<remarks/>
    Public Property OrderSort() As Boolean
        Get
            Return Me.orderSortField
        End Get
        Set(ByVal value As Boolean)
            Me.orderSortField = value
        End Set
    End Property

    Private fieldNameField As String = ""
    Private nameField As String = ""
    Private indexField As Integer = 0
    Private parentNameField As String = ""
    Private tableNameField As String = ""
    Private hyperlinkField As Boolean = True
    Private orderSortField As Boolean = False

    'when Label is used for orderSort column . we set that column is orderSortLink=true
    'so, when render OrderSort link , It is rendered with proper id which is same as orderSort column link id
    'orderSort column Link Id is set in orderSort column FieldLabel Control Id and while rendering this is used


    ''new properties added for Flex-2 view. which only supports panel inside panel.
    'Panel(s) get added inside   a panel after Panel
    'each Pnl-in-Pnl is saved in FormView.Panel.Pnl(no index). can be N
    'each FLctrl in RD or PnlCtrl is saved as usual
    'but the FLctrl.Name now has the Pnl prefixed with '_' . This will be the prefix for optional controls on Pnl(no index) also - to give a simple way for NestedPnl, mapping of FLctrl to Pnl(no index) and mapping of OptCtrl to Pnl(no index if has their own web controls to handle Rep Def)
    'the PropGrid will use row in <format>_ Name for FLctrl & OptCtrl (which have NestedPnl as its types in xml)
    'but only render the <format> part of the Name, this way a kind of namespace is maintained while still different controls have unique names1
    Private nestedPanelNameField As String = ""

    '<remarks/>
    Public Property NestedPanelName() As String
        Get
            Return Me.nestedPanelNameField
        End Get
        Set(ByVal value As String)
            Me.nestedPanelNameField = value
        End Set
    End Property


    'when this panel holds   fldlbl within itemTemplate in repeater.
    '(as opposed to direct in control panels used for control case)
    'the fldlabels inside repeater get populated only at runtime
    'there is no need to maintain metadata for each  fldlbl inside repeater
    'at designtime because there is no control overcontrol/prop settig/RD

    Private insideItemTemplateField As Boolean = False


    ''''over methods on FLctrl

    Public Function DoFieldLabelsGoInRepeater(ByVal panelStyle As String) As Boolean

        Return SharedUtils.DoFieldLabelsGoInRepeater(panelStyle)
    End Function

    Public Function ShouldGenerateOrderSort(ByVal panelStyle As String) As Boolean
        'orderSort and pageSort can not go together, code code is changing for both of them
        'we do only one. For set based we create orderSort which has same-link for sort and Filter

        'multi-col/mleft-Col should always have OrderSort

        Return AppWizardUtils.ShouldGenerateOrderSort(panelStyle)
    End Function

    Public Property InsideItemTemplate() As Boolean
        Get
            Return insideItemTemplateField
        End Get
        Set(ByVal value As Boolean)
            insideItemTemplateField = value
        End Set
    End Property

    'Add new fields here
    'remember to edit the Initialise method below(if needed, eg for all simple types)

    Friend Sub New(ByVal ctrlName As String, ByVal tblName As String, ByVal fldName As String)
        Me.New()
        Me.Name = ctrlName
        Me.TableName = tblName
        Me.FieldName = fldName

    End Sub


    '@@ now has packagedByDefault/initialisation for the 2 props we can have as per our decsion.
    Friend Sub Initialise(ByVal columnDef As SchemaManagement.ColumnDefinition, ByVal panelCtrl As PanelControl, ByVal pgDef As PageDefinition, ByVal FldLblPrototype As FieldLabelControl, Optional ByVal useProtoFlg As Boolean = True, Optional ByVal updateMD As Boolean = True)

        ' columnDef and panelCtrl must not be Nothing. pgDef is read only when the label does not
        ' become an order sort.
        Dim byDefHypeLink As Boolean  'if we go with a default to be a link, by default all controls in xml to be un-linker. jst cvrs check. etc.
        Dim byDefOrderSort As Boolean

        Dim LabelName As String = "Label"

        Dim isModern As Boolean = SharedUtils.IsModernFamily()
        byDefHypeLink = True
        byDefOrderSort = True

        ' Three outcomes. A sortable column in a panel that has a sortable column becomes an
        ' OrderSort label when the style calls for order sort and the family is modern, and a sort
        ' hyperlink otherwise. Any other column gets neither. Every branch sets both flags, so the
        ' True values set above never survive and the two flags are never True together.
        If panelCtrl.HasSortableColumn AndAlso AppWizardUtils.isSortable(columnDef.Type) Then
            If ShouldGenerateOrderSort(panelCtrl.StyleName.ToString()) AndAlso isModern Then       'styling and orderSort does not combine
                byDefOrderSort = True
                byDefHypeLink = False
            Else
                byDefHypeLink = True
                byDefOrderSort = False
            End If
        Else
            'no sortCol-in Pnl, no sorting at allh.
            byDefOrderSort = False
            byDefHypeLink = False
        End If

        If byDefHypeLink Then
            LabelName = "SortLabel"
        ElseIf byDefOrderSort Then
            LabelName = "OrderSort"
        End If

        'replace vbname here
        If Not byDefOrderSort Then
            ' The Name is rebuilt only when OrderSort is False, so it ends in "SortLabel" for a
            ' link and "Label" otherwise. An order-sort label keeps its current Name because that
            ' id is shared with the order-sort column link. Example: a linked column with
            ' UniqueName "Price" gives the candidate "PriceSortLabel". GetVbName then converts it
            ' and GetUniqueName makes it unique on the page.
            Me.Name = pgDef.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnDef.UniqueName + LabelName), updateMD)
        End If
        InitialiseFldLbl(columnDef, panelCtrl, FldLblPrototype, byDefHypeLink, byDefOrderSort, True)
    End Sub
    Friend Sub InitialiseFldLbl(ByVal columnDef As SchemaManagement.ColumnDefinition, ByVal panelCtrl As PanelControl, ByVal FldLblPrototype As FieldLabelControl, ByVal isHyperLink As Boolean, Optional ByVal OrderSort As Boolean = False, Optional ByVal useProtoFlg As Boolean = True)
        ' Takes identity from the column and its panel. Name, Index, NestedPanelName and
        ' InsideItemTemplate are left as they are.
        Me.FieldName = columnDef.UniqueName
        Me.ParentName = panelCtrl.Name
        Me.TableName = columnDef.TableDef.TableName
        Me.OrderSort = OrderSort
        Me.Hyperlink = isHyperLink

    End Sub
    Friend Sub Initialise(ByVal fctrl As FieldLabelControl)

        ' Copies from another label, and a Nothing source leaves this control unchanged. Strings
        ' are copied only when not Nothing, so a source value of "" still overwrites.
        ' NestedPanelName and InsideItemTemplate are not copied.
        If IsNothing(fctrl) Then
            Return
        End If

        Dim s As String
        Dim l As Boolean
        Dim i As Integer

        s = fctrl.FieldName
        If Not IsNothing(s) Then
            Me.FieldName = s
        End If

        l = fctrl.Hyperlink
        ' Boolean and Integer are value types, so IsNothing is always False for them here.
        ' Hyperlink, OrderSort and Index are therefore always copied, including False and 0.
        If Not IsNothing(l) Then
            Me.Hyperlink = l
        End If

        Dim o As Boolean = fctrl.OrderSort
        If Not IsNothing(o) Then
            Me.OrderSort = o
        End If


        i = fctrl.Index
        If Not IsNothing(i) Then
            Me.Index = i
        End If

        s = fctrl.Name
        If Not IsNothing(s) Then
            Me.Name = s
        End If

        s = fctrl.ParentName
        If Not IsNothing(s) Then
            Me.ParentName = s
        End If

        s = fctrl.TableName
        If Not IsNothing(s) Then
            Me.TableName = s
        End If

    End Sub

End Class

End Namespace
