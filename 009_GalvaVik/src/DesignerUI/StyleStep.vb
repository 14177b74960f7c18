' Drives the panel style step of a page-building wizard by holding a PropertyTable of option specs
' that a property grid shows. The constructor runs the overridable SetUpPropertyTable and
' InitializeUIControls, and OnShowStep runs them again whenever the step reports it is not
' initialized. Helper methods build filtered copies of a table by property name, mark specs
' read-only recursively outside a small editable set, and read the "TableButtons" and
' "TableRowButtons" groups into a name-to-Boolean map. A shared helper sets a button's redirect
' URL from its action type.
Imports GalvaVik.Designer

Namespace DesignerUI
Partial Friend Class StyleStep
    Inherits GalvaVik.DesignerUI.PageBuilderBaseWizardStep

#Region "Member variables"

    ''' <summary>
    ''' FilterUnwantedProperty keeps only the properties whose PropertySpec.Name appears here, and
    ''' drops every other property. Matching is exact and case-sensitive, so a name spelled
    ''' differently here is dropped.
    ''' </summary>
    Dim filter() As String = {"TableButtons", "TableRowButtons", _
                                            "ColumnHeadings", "PageSize", "PaginationControl", "PanelHeading", _
                                            "ExpandCollapse", "HideDataUntilSearched", _
                                            "PanelsLocation", "FieldsLayout", "PanelFieldDirection", "PanelStyle", "NumberOfColumns", _
                                            "TableFieldsLayout", "NumberOfColumnsForGallerywithOverlaidText", "ModernLabelsInRepeaters"}
    ''' <summary>
    ''' These names stay editable when GrayOutOptions grays out a table. They are copied once into
    ''' the shared EditableOptionsTable, so a change here made after the first call has no effect.
    ''' </summary>
    Dim EditableOptionAfterBlockEditList() As String = {"PageSize", "HideDataUntilSearched"}
    ''' <summary>
    ''' Each gallery style hides the column-count property that belongs to the other gallery style
    ''' (see FilterStyleSpecificProperty).
    ''' </summary>
    Dim unWantedPropForGallery() As String = {"NumberOfColumnsForGallerywithOverlaidText"}
    Dim unWantedPropForGalleryWithOverlaidText() As String = {"NumberOfColumns"}

    Friend Const BUTTON_NAME_ADD As String = "AddButton"
    Friend Const BUTTON_NAME_NEW As String = "NewButton"
    Friend Const BUTTON_NAME_CANCEL As String = "CancelButton"
    Friend Const BUTTON_NAME_EDIT As String = "EditButton"
    Friend Const BUTTON_NAME_COPY As String = "CopyButton"
    Friend Const BUTTON_NAME_EXPORT As String = "ExportButton"
    Friend Const BUTTON_NAME_EXPORT_EXCEL As String = "ExportExcelButton"
    Friend Const BUTTON_NAME_REFRESH As String = "RefreshButton"
    Friend Const BUTTON_NAME_REPORT As String = "PDFButton"
    Friend Const BUTTON_NAME_RESET As String = "ResetButton"
    Friend Const BUTTON_NAME_OK As String = "OKButton"
    Friend Const BUTTON_NAME_SAVE As String = "SaveButton"
    Friend Const BUTTON_NAME_DELETE As String = "DeleteButton"
    Friend Const BUTTON_NAME_ROW_SHOW As String = "RowShowButton"
    Friend Const BUTTON_NAME_ROW_DELETE As String = "RowDeleteButton"
    Friend Const BUTTON_NAME_ROW_EDIT As String = "RowEditButton"
    Friend Const BUTTON_NAME_ROW_COPY As String = "RowCopyButton"

    'Constants that hold property names. These constants changed when we switched to the new
    'Style step but I still use constants to store property names as it makes it easier to download
    'values, find a property spec etc. Also in case we decide to change name of these properties 
    'in the future.
    Friend Const PNAME_GLOBALPANELBUTTON As String = "Enable panel buttons"
    'Button property page
    Friend Const PNAME_PAGINATION As String = "Pagination control"
    Friend Const PNAME_CHECKBOX As String = "Table row selection checkbox"
    'DesignStructureRow property page
    Friend Const PNAME_COLUMNHEADING As String = "Column headings"
    Friend Const PNAME_PAGESIZE As String = "Page size"
    'Main properties for panels
    Friend Const PNAME_DIALOGHEADER As String = "Panel heading"

    Private _prevPanelStyle As String

    ''' <summary>
    ''' Pairs an OptionGroup with display text, and ToString returns that text, so list controls
    ''' that call ToString show the display name instead of the type name.
    ''' </summary>
    Protected Class Payload
        Private _style As OptionGroup
        Private _displayName As String

        Friend Sub New(ByVal style As OptionGroup, ByVal displayName As String)
            _style = style
            _displayName = displayName
        End Sub

        Friend ReadOnly Property Style() As OptionGroup
            Get
                Return _style
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return _displayName
        End Function
    End Class

#End Region

#Region "Properties"
    Protected styles As ArrayList
    Private _supressButtonSelectionEvents As Boolean

    Public _pt As PropertyTable
    ''' <summary>
    ''' GetButtonValueFromPropertyTable and setReadOnlyAttribute read this table, so it must be
    ''' assigned before either one runs or they fail on Nothing.
    ''' </summary>
    Public Property propTbl() As PropertyTable
        Get
            Return _pt
        End Get
        Set(ByVal value As PropertyTable)
            _pt = value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' InitializeComponent must come first so the controls exist. The table is then built before
    ''' InitializeUIControls, which sets up the UI. These calls are made from the base constructor,
    ''' so derived overrides run before the derived class's own field initializers.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Call the property sheet initialization routine that sets up all
        'the initial values for the radio buttons.
        SetUpPropertyTable()

        InitializeUIControls()
    End Sub

#Region "Initialization routines called by neGridEdit after a new panel is selected"
    ''' <summary>
    ''' The base version only shows a message box, and every concrete step is expected to override
    ''' it, because it runs from both the constructor and OnShowStep.
    ''' </summary>
    Protected Overridable Sub SetUpPropertyTable()
        MessageBox.Show(Me, "The StyleStep.SetUpPropertyPage method must be defined by the derived class.", "Method Definition Missing")
    End Sub

    Protected Overridable Sub InitializeUIControls()
        MessageBox.Show(Me, "The StyleStep.InitializeUIControls method must be defined by the derived class.", "Method Definition Missing")
    End Sub

    ''' <summary>
    ''' Despite the name, this keeps only whitelisted properties. For example, a table holding
    ''' "PageSize" and "Theme" gives a new table holding only "PageSize", in the order of pt. The
    ''' input table is not changed.
    ''' </summary>
    Friend Function FilterUnwantedProperty(ByVal pt As PropertyTable) As PropertyTable

        Dim newPT As New PropertyTable
        Dim filterList As ArrayList = ArrayList.Adapter(filter)

        For Each P As Designer.PropertySpec In pt.Properties
            If filterList.Contains(P.Name) Then
                newPT.Add(P)
            End If
        Next
        Return newPT
    End Function

    ''' <summary>
    ''' The style name is compared with the enum member's ToString, which is the member name. Any
    ''' style other than the two gallery styles leaves the list empty, so every property is kept.
    ''' </summary>
    Friend Function FilterStyleSpecificProperty(ByVal pt As PropertyTable, ByVal styleName As String) As PropertyTable
        Dim newPT As New PropertyTable
        Dim unWantedPropList As New ArrayList
        If styleName = StyleNameEnum.ShowGallery.ToString Then
            unWantedPropList = ArrayList.Adapter(unWantedPropForGallery)
        ElseIf styleName = StyleNameEnum.ShowGallerywithOverlaidText.ToString Then
            unWantedPropList = ArrayList.Adapter(unWantedPropForGalleryWithOverlaidText)
        End If
        For Each P As Designer.PropertySpec In pt.Properties
            If (Not unWantedPropList.Contains(P.Name)) Then
                newPT.Add(P)
            End If
        Next
        Return newPT
    End Function


#End Region

#Region "Show Step event handler"
    ''' <summary>
    ''' The base handling runs first. The setup pair runs again only when IsInitialized is False, so
    ''' a step created through the constructor can be set up a second time here.
    ''' </summary>
    Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
        MyBase.OnShowStep(e)

        If Not Me.IsInitialized Then
            SetUpPropertyTable()
            InitializeUIControls()

        End If
    End Sub

 
#End Region

#Region "GrayOutOptions"
    'the properties in the EditableOptionsList will not get grayed out
    Private Shared EditableOptionsTable As Hashtable

    Friend Const TABLEBUTTONS As String = "Table Buttons"
    Friend Const TABLEROWBUTTONS As String = "Table Row Buttons"
    Friend Const PNLHEADING As String = "Panel heading"
    Friend Const EXPANDCOLLAPSE As String = "Expand and Collapse Toggle button"
    Friend Const CLMNHEADING As String = "Column heading"
    Friend Const PGNTIONCTRL As String = "Pagination control"
    Friend Const PNLROWS As String = "Default table panel rows"
    Friend Const HIDEUNTILLSEARCH As String = "Hide data until searched"
    Friend Const HASSCROLLING As String = "Has scrolling"
    Friend Const FIELDLABELSLOCATION As String = "Field Labels Location"

    ''' <summary>
    ''' The shared table is filled on the first call and reused by every later instance, and the
    ''' capacity of 3 is only a starting size.
    ''' </summary>
    Private Sub CreateEditableOptionsTable()

        If Not EditableOptionsTable Is Nothing Then
            Return
        End If
        'put the properties which are editable into the hashtable
        EditableOptionsTable = New Hashtable(3)
        For Each value As String In EditableOptionAfterBlockEditList
            EditableOptionsTable.Add(value, value)
        Next

    End Sub
    ''' <summary>
    ''' The method first recurses into any property whose Value is itself a PropertyTable, so nested
    ''' specs get the same treatment and are matched by name against the same editable set. With
    ''' ShouldGrayOut True, PageSize stays editable while TableButtons and its child buttons become
    ''' read-only. With False, every spec is made editable.
    ''' </summary>
    Friend Sub GrayOutOptions(ByRef proTable As PropertyTable, Optional ByVal ShouldGrayOut As Boolean = True)

        CreateEditableOptionsTable()

        For Each property1 As PropertySpec In proTable.Properties
            If TypeOf property1.Value Is PropertyTable Then
                Me.GrayOutOptions(CType(property1.Value, PropertyTable), ShouldGrayOut)
            End If

            If (ShouldGrayOut) Then
                ' The Hashtable indexer returns Nothing for a missing key, so only names in the
                ' editable set are left untouched.
                If Not EditableOptionsTable(property1.Name) Is Nothing Then
                    'Dont gray out

                Else
                    property1.ReadOnlyProperty = True

                End If
            Else
                property1.ReadOnlyProperty = False
            End If
            'For 9.0, we are gragying this option always
            If (property1.Name = "ModernLabelsInRepeaters") Then
                property1.ReadOnlyProperty = True

            End If

        Next

    End Sub


#End Region

#Region "Configuration of Themes, Panels, Buttons, Fields and Events."

    ''' <summary>
    ''' Both groups go into one Hashtable through Add, so a button name that appears in both groups
    ''' raises ArgumentException.
    ''' </summary>
    Protected Function GetButtonValueTable() As Hashtable

        Dim buttonStatusTable As New Hashtable
        GetButtonValueFromPropertyTable(buttonStatusTable, "TableButtons")
        GetButtonValueFromPropertyTable(buttonStatusTable, "TableRowButtons")

        Return buttonStatusTable
    End Function

    ''' <summary>
    ''' When the group is missing, nothing is added. Otherwise the group's Value must be a
    ''' PropertyTable, and each child's Value is turned into a string and compared with "yes"
    ''' ignoring case, so "Yes" maps to True and "No" or any other text maps to False.
    ''' </summary>
    Private Sub GetButtonValueFromPropertyTable(ByVal ht As Hashtable, ByVal ButtonGroupName As String)
        Dim parentValue As PropertySpec = propTbl.Item(ButtonGroupName)

        If Not IsNothing(parentValue) Then
            Dim subTable As PropertyTable = CType(parentValue.Value, PropertyTable)
            For Each valueProp As PropertySpec In subTable.Properties
                If CType(valueProp.Value, String).ToString.ToLower = "yes" Then
                    ht.Add(valueProp.Name, True)
                Else
                    ht.Add(valueProp.Name, False)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' The action type's name selects the URL builder and the page verb. EditButton and
    ''' RowEditButton both use the edit URL, RowCopyButton uses the new-page builder with "Copy",
    ''' and any action not listed leaves RedirectURL unchanged.
    ''' </summary>
    Friend Shared Sub SetUpRedirectURL(ByVal btnctrl As ButtonControl, ByVal TableDef As SchemaManagement.XmlTableDefinition, ByVal suffix As String)
        Dim act As String = btnctrl.ButtonActionType.ToString

        If act = ButtonActionName.NewButton.ToString Then
            btnctrl.RedirectURL = PanelBuilder.GetNewPageRedirectURL(TableDef.TableName, "Add", suffix)
        ElseIf act = ButtonActionName.EditButton.ToString Then
            btnctrl.RedirectURL = PanelBuilder.GetEditPageRedirectURL(TableDef.TableName, "Edit", suffix)
        ElseIf act = ButtonActionName.CopyButton.ToString Then
            btnctrl.RedirectURL = PanelBuilder.GetCopyPageRedirectURL(TableDef.TableName, "Copy", suffix)
        ElseIf act = ButtonActionName.RowViewButton.ToString Then
            btnctrl.RedirectURL = PanelBuilder.GetViewPageRedirectURL(TableDef.TableName, "Show", suffix)
        ElseIf act = ButtonActionName.RowEditButton.ToString Then
            btnctrl.RedirectURL = PanelBuilder.GetEditPageRedirectURL(TableDef.TableName, "Edit", suffix)
        ElseIf act = ButtonActionName.RowCopyButton.ToString Then
            btnctrl.RedirectURL = PanelBuilder.GetNewPageRedirectURL(TableDef.TableName, "Copy", suffix)
        ElseIf act = ButtonActionName.ImportButton.ToString Then
            btnctrl.RedirectURL = PanelBuilder.GetImportPageRedirectURL(TableDef.TableName, "Import", suffix)
        End If

    End Sub

    ''' <summary>
    ''' This is a hook for derived steps, and the base version does nothing.
    ''' </summary>
    Protected Overridable Sub MapCurrentPanelValue()

    End Sub


#End Region

#Region "Button Related Events from the Options Pane"

    Private Function ValueChanged(ByVal e As PropertyValueChangedEventArgs) As Object
        ' True only for a change from BoolEnum.No to BoolEnum.Yes. Every other transition
        ' gives False.
        If e.OldValue = BoolEnum.No AndAlso e.ChangedItem.Value = BoolEnum.Yes Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Changes to top-level grid items, which have no parent item, return at once.
    ''' </summary>
    Private Sub GridButton_Changed(ByVal sender As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs) Handles PropertySheet.PropertyValueChanged
        If e.ChangedItem.Parent Is Nothing Then
            Return
        End If

    End Sub

    ''' <summary>
    ''' Only the category is lowercased, so categoryName must be passed in lowercase to match. For
    ''' example, "buttons" matches the category "Table Buttons", and any spec whose name contains
    ''' "Enable panel buttons" is skipped. Only top-level specs are visited.
    ''' </summary>
    Private Sub setReadOnlyAttribute(ByVal categoryName As String, ByVal value As Boolean)

        For Each prop As Designer.PropertySpec In propTbl.Properties
            If prop.Category.ToLower.Contains(categoryName) And Not prop.Name.Contains(PNAME_GLOBALPANELBUTTON) Then
                prop.ReadOnlyProperty = value
            End If
        Next
    End Sub
#End Region

End Class
End Namespace
