' Edits the command and the "action after command" settings of one button tag in the binder
' dialog, and stores them as passthrough properties on the current binding control and in the
' component definition. On load the panel copies the binder, component definition and compositor
' from its parent tag binder. It then works out the button type and calls RestoreButtonParameters,
' which turns the stored CommandName, Consumers, redirect and SendEmailN passthroughs and the
' event bindings into checked radio buttons and filled list boxes. Each radio button's click
' handler shows or hides the table list, record list, pagination panel and causes-validation check
' box. SaveBindings runs mySaveBindings, which writes the choices back and sets IsDataValid. The
' add, edit and delete buttons for actions after the command change passthroughs directly or
' through the wizard, then call RestoreButtonParameters again.
Option Strict On
Option Explicit On
Imports System.Collections.Generic

Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes

Imports BaseClasses.Utils

Imports ListItem = System.Web.UI.WebControls.ListItem

Namespace DesignerUI
Friend Class ButtonPropertiesPanel

    Inherits TagBinderControlBase

    ' In core, Caused Validation is used instead of Client-side Validation. So the pannel is displayed correctly. 
    'The "caused validation" virtual attribute is lost in the cbf file save from core. Anyway, the renaming has been done.

    Friend Const ADDRECORDTOTABLE_COMMAND As String = "AddRecord"
    ''' <summary>
    ''' Command names are the values written to the CommandName passthrough and matched again in
    ''' RestoreButtonParameters. DELETE_COMMAND is written by both the delete-record and the
    ''' delete-from-table radio buttons. On restore the two are told apart only by the type of the
    ''' stored consumer.
    ''' </summary>
    Friend Const DELETE_COMMAND As String = "DeleteRecord"
    Friend Const EXPORTDATA_COMMAND As String = "ExportData"
    Friend Const IMPORTDATA_COMMAND As String = "ImportCSV"
    Friend Const REPORTDATA_COMMAND As String = "ReportData"
    Friend Const WORDREPORT_COMMAND As String = "ExportToWord"
    Friend Const EXPORTDATAEXCEL_COMMAND As String = "ExportDataExcel"
    Friend Const LOGOUT_COMMAND As String = "LogOut"
    Friend Const REDIRECT_COMMAND As String = "Redirect"
    Friend Const RESETDATA_COMMAND As String = "ResetData"
    Friend Const RESETFILTERS_COMMAND As String = "ResetFilters"
    Friend Const SEARCH_COMMAND As String = "Search"
    Friend Const SAVEDATA_COMMAND As String = "UpdateData"
    Friend Const CUSTOM_COMMAND As String = "Custom"
    Friend Const EXPANDCOLLAPSEROW_COMMAND As String = "ExpandCollapseRow"
    Friend Const UPDATEPANELS_COMMAND As String = "UpdatePanels"
    ''' <summary>
    ''' Holds the same string as SAVEDATA_COMMAND, so the stored command name alone does not say
    ''' which save radio button was used. RestoreButtonParameters decides by whether the Consumers
    ''' passthrough is "page". GetCurrentCheckedRadioButton returns the same value for either
    ''' button.
    ''' </summary>
    Friend Const SAVEDATATABLEANDRECORD_COMMAND As String = "UpdateData"

    ''' <summary>
    ''' Each action-after-command choice has a Value kept in the list item and a Text shown to the
    ''' user. AFC_GOTO_TEXT is only a prefix: the URL is appended to it, and the import code strips
    ''' it off again with Replace to get the URL back.
    ''' </summary>
    Friend Const AFC_STAY As String = "Stay"
    Friend Const AFC_STAY_TEXT As String = "Stay on the current page"
    Friend Const AFC_GOBACK As String = "GoBack"
    Friend Const AFC_GOBACK_TEXT As String = "Go back to the previous page"
    Friend Const AFC_GOBACKREFRESH As String = "GoBackAndRefresh"
    Friend Const AFC_GOBACKREFRESH_TEXT As String = "Go back to the previous page and refresh its data"
    Friend Const AFC_CLOSE As String = "Close"
    Friend Const AFC_CLOSE_TEXT As String = "Close the browser window"
    Friend Const AFC_GOTO As String = "GoTo"
    Friend Const AFC_GOTO_TEXT As String = "Go to: "

    ''' <summary>
    ''' Pagination values are written as the CommandName itself. On restore they are compared
    ''' case-insensitively to pick which sub-option under the pagination radio button gets checked.
    ''' </summary>
    Friend Const PAGINATION_FIRSTPAGE As String = "FirstPage"
    Friend Const PAGINATION_LASTPAGE As String = "LastPage"
    Friend Const PAGINATION_PREVIOUSPAGE As String = "PreviousPage"
    Friend Const PAGINATION_NEXTPAGE As String = "NextPage"
    Friend Const PAGINATION_PAGESIZE As String = "PageSize"

    ''' <summary>
    ''' Names of passthrough properties. Calls go through GetPropertyName, which prefixes them with
    ''' BUTTON_PREFIX when ButtonType is "Button". RowDisplayAction, ControlToUpdate and the
    ''' SendEmailN tags are read and written without that prefix.
    ''' </summary>
    Friend Const PASSTHROUGH_CAUSESVALIDATION As String = "CausesValidation"
    Friend Const PASSTHROUGH_CONSUMERS As String = "Consumers"
    Friend Const PASSTHROUGH_REDIRECT_URL As String = "RedirectURL"
    Friend Const PASSTHROUGH_REDIRECT_ARGS As String = "RedirectArgument"
    Friend Const PASSTHROUGH_BACK As String = "Back"
    ''' <summary>
    ''' With RedirectURL "Back", this RedirectArgument value marks "go back and refresh" instead of
    ''' a plain "go back". The comparison when restoring is case-insensitive.
    ''' </summary>
    Friend Const GOTOACTION_UPDATEBACK_ARG As String = "UpdateData"
    Friend Const PASSTHROUGH_CLOSE As String = "Close"
    Friend Const PASSTHROUGH_COMMANDNAME As String = "CommandName"
    Friend Const PASSTHROUGH_COLLAPSESECONDROWONPAGELOAD As String = "CollapseSecondRowOnPageLoad"
    Friend Const PASSTHROUGH_COLLAPSEPREVIOUSSELECTION As String = "CollapsePreviousSelection"
    Friend Const DEFAULT_STRING_TABLE_CONTROL_LABEL As String = "Select table control"
    Friend Const DEFAULT_STRING_RECORD_CONTROL_LABEL As String = "Select record control"
    ''' <summary>
    ''' Appended to an item-template ID in the list text only; the item's Value stays the bare ID.
    ''' Code that selects by text therefore has to append this suffix too.
    ''' </summary>
    Friend Const CLICKED_ROW As String = " (Clicked row)"

    ''' <summary>
    ''' Literal tokens that can appear in the comma-separated Consumers passthrough.
    ''' SplitPassThroughConsumers matches them exactly. GetActualConsumerName turns the parent
    ''' tokens into concrete control names when it can. "None" is dropped when the tokens are read
    ''' back.
    ''' </summary>
    Friend Const ConsumerNone As String = "None"
    Friend Const PARENT_PAGE As String = "page"
    Friend Const PARENT_TABLE As String = "parent:table"
    Friend Const PARENT_RECORD As String = "parent:record"
    Friend Const PARENT_CONTROL As String = "parent"
    ''' <summary>
    ''' A list entry whose Value equals this separator is refused by mySaveBindings with an "Invalid
    ''' ... control" message instead of being saved as a consumer.
    ''' </summary>
    Friend Const ADVANCED_SEPERATOR As String = "---------------------------------------------------------------"

    ''' <summary>
    ''' Display values that the save code accepts as the same as PARENT_RECORD and PARENT_TABLE.
    ''' Either form is resolved through GetActualConsumerName.
    ''' </summary>
    Friend Const listBoxItemParentRecordValue As String = "Parent Record (Advanced)"
    Friend Const listBoxItemParentTableValue As String = "Parent Table (Advanced)"
    Friend Const BUTTON_PREFIX As String = "Button-"
    Friend Const signInControlValue As String = "SignInControl"
    ''' <summary>
    ''' Placeholder in lblCustomCmdInfo. It is replaced with the current compositor name the first
    ''' time the custom command is shown. Once replaced it can no longer be found, so later clicks
    ''' leave the label as it is.
    ''' </summary>
    Private Const btnParameterSubstitution As String = "${ButtonName}"
    ''' <summary>
    ''' Relative page used as the default redirect for an import button. rbtnImportData_Click
    ''' appends "?TableName=" and the class name of the table.
    ''' </summary>
    Friend Const SelectFileToImportRedirectURL As String = "../Shared/SelectFileToImport.aspx"
    Private _previouslyEventsSource As Object
    Private _buttonType As String
    ''' <summary>
    ''' Names of consumers of events whose producer is the current compositor. It is rebuilt in
    ''' RestoreButtonParameters only when event bindings exist. SetConsumerTypeBlocks then sorts it
    ''' into consumerTable, consumerRecord and consumerFilter.
    ''' </summary>
    Friend consumerArrayList As ArrayList
    Friend consumerTable As ArrayList ' of names of table compositors
    Friend consumerRecord As ArrayList ' of names of record compositors
    Friend consumerFilter As ArrayList ' of names of filter compositors
    ''' <summary>
    ''' Item-template record control IDs, one per Table compositor found in the binder tree, in
    ''' depth-first order. PopulateItemTemplatesList replaces the list each time it runs.
    ''' DetermineRecordControlType* and the record list fillers read it.
    ''' </summary>
    Private _hashItemTemplateID As ArrayList ' stores itemTemplateIDs

    ''' <summary>
    ''' RestoreButtonParameters sets this to a new empty list before any command branch runs, so
    ''' SplitPassThroughConsumers only appends to a fresh list. Callers treat its first element as
    ''' the current consumer.
    ''' </summary>
    Private _passThroughconsumerList As ArrayList ' stores passthrough consumer list and used for UI initialization in method RestoreButtonParameters

    Friend Property ButtonType() As String

        Get
            Return _buttonType
        End Get
        Set(ByVal Value As String)
            ' Values other than the four listed are ignored and the previous type is kept. For
            ' example, assigning "FieldValue" leaves an empty type empty. Load relies on that
            ' empty value to decide whether to derive the type from the component definition.
            Select Case Value
                Case "ImageButton", "PushButton", "LinkButton", "Button"
                    _buttonType = Value
                Case Else
            End Select

        End Set
    End Property

    Friend Property HashItemTemplateID() As ArrayList

        Get
            Return _hashItemTemplateID
        End Get
        Set(ByVal Value As ArrayList)
            _hashItemTemplateID = Value
        End Set
    End Property

    Friend Property PassThroughConsumerList() As System.Collections.ArrayList
        Get
            Return _passThroughconsumerList
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _passThroughconsumerList = Value
        End Set
    End Property

    ''' <summary>
    ''' Set to True by SaveBindings and cleared by save branches that reject the selection. While
    ''' False, mySaveBindings skips writing the redirect settings.
    ''' </summary>
    Private _isDataValid As Boolean

    Friend Property IsDataValid() As Boolean
        Get
            Return _isDataValid
        End Get
        Set(ByVal value As Boolean)
            _isDataValid = value
        End Set
    End Property

#Region "Windows generated code"

    Friend Sub New()
        MyBase.New()

        'This call is required by the Control Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#End Region

#Region "Inits"

    Private Sub ButtonPropertiesPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Initialization runs only outside the forms designer and only while the panel is visible.
        ' A hidden panel keeps its fields unset until it is loaded visible.
        If (Me.Site Is Nothing OrElse Not Me.Site.DesignMode) Then

            If (Me.Visible) Then
                ' Order matters: PopulateItemTemplatesList and everything after it read the
                ' _binder and _componentDef references that InitializePrivateMembers copies from
                ' the parent.
                InitializePrivateMembers()
                PopulateItemTemplatesList()

                ' If the compositor is not in the component definition, nothing is restored and
                ' the radio buttons keep their designer defaults.
                If Not _componentDef.IsCompositorExisting(_currentCompositorName) Then
                    Return
                End If

                ' The type is derived only when nothing has set it yet. A compositor Type of
                ' Button, ImageButton, LinkButton or PushButton is used as it is. "FieldValue" is
                ' mapped from the style of the binding control.
                If Me.ButtonType = "" Then
                    Dim btnTypeCDF As String = _componentDef.GetCompositorAttribute(_currentCompositorName, "Type")

                    Select Case btnTypeCDF
                        Case "Button", "ImageButton", "LinkButton", "PushButton"
                            ButtonType = btnTypeCDF

                        Case "FieldValue"
                            If (TypeOf (_currentBindingControl) Is FieldValueStyleBinder) Then
                                Dim btnControl As FieldValueStyleBinder
                                btnControl = CType(_currentBindingControl, FieldValueStyleBinder)
                                ' The first matching style wins. Any other style leaves ButtonType
                                ' empty, so GetPropertyName returns property names without the
                                ' prefix.
                                Select Case True
                                    Case btnControl.ControlStyle = FieldValueStyleBinder.controlStyles.DSImageButton
                                        ButtonType = "ImageButton"
                                    Case btnControl.ControlStyle = FieldValueStyleBinder.controlStyles.DSLinkButton
                                        ButtonType = "LinkButton"
                                    Case btnControl.ControlStyle = FieldValueStyleBinder.controlStyles.DSPushButton
                                        ButtonType = "PushButton"
                                End Select
                            Else
                                ' A FieldValue compositor whose binding control is not a
                                ' FieldValueStyleBinder cannot be mapped to a button type. The
                                ' user is asked whether to drop the bindings, and Cancel is the
                                ' default button.
                                Dim msg As String = "A type mismatch has been detected between the layout file and the component binding file.  " _
                                    & """" & _currentCompositorName & """ is defined in the layout as a " & _currentBindingControl.Node.TagType & ",  " _
                                    & "but is defined as a " & _currentCompositor.GetAttribute("Type").ToUpper _
                                    & " in the component binding file.   This is probably due to a change in the layout file that was made after the original tag was bound." & vbCrLf & vbCrLf _
                                    & "Properties for this tag can no longer be safely edited.  " _
                                    & "Click ""OK"" to discard all bindings for this tag, " _
                                    & "or click ""Cancel"" to exit the Properties dialog without saving."

                                Dim ret As DialogResult
                                ret = MessageBox.Show(msg, _
                                            "Type mismatch detected", _
                                            MessageBoxButtons.OKCancel, _
                                            MessageBoxIcon.Information, _
                                            MessageBoxDefaultButton.Button2)

                                ' On OK the compositor is removed from the component definition,
                                ' the binder is told the selected node is unbound, and the file is
                                ' marked dirty. Loading then continues into
                                ' RestoreButtonParameters. On Cancel the binder closes and loading
                                ' stops.
                                If ret = DialogResult.OK Then
                                    Dim currentNode As BinderTreeNode = CType(_binder.treeBinderMain.SelectedNode, BinderTreeNode)
                                    _componentDef.RemoveCompositor(_currentCompositorName, False)
                                    Dim args As New BinderTreeNodeArgs(currentNode)
                                    _binder.OnNodeUnBound(Me, args)

                                    _binder.CbfIsDirty = True

                                Else
                                    _binder.Close()
                                    Return
                                End If
                            End If
                    End Select
                End If

                ' Fills every control on the panel from the stored settings. It must come after
                ' the button type is known, because every property name it reads depends on
                ' GetPropertyName.
                RestoreButtonParameters()

                ' A non-empty ControlToUpdate passthrough, read without the button prefix,
                ' disables adding an action after the command.
                If (_currentBindingControl.GetPassthrough("ControlToUpdate")) = "" Then
                    btnAddActionAfterCommand.Enabled = True
                Else
                    btnAddActionAfterCommand.Enabled = False
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' The panel may sit directly in the tag binder or inside a Panel within it, so one extra
    ''' Parent step is taken in the second case. The cast fails if neither parent is a
    ''' TagBinderBase.
    ''' </summary>
    Protected Overrides Sub InitializePrivateMembers()
        Dim bc As TagBinderBase
        If (TypeOf Me.Parent Is System.Windows.Forms.Panel) Then
            bc = CType(Me.Parent.Parent, TagBinderBase)
        Else
            bc = CType(Me.Parent, TagBinderBase)
        End If
        ' Set up private member variables
        _binder = bc.Binder
        _componentDef = bc.ComponentDef
        _currentCompositor = bc.CurrentCompositor
        _currentCompositorName = bc.CurrentCompositorName
        _currentBindingControl = bc
    End Sub

#End Region

#Region "Populate UI with Existing Settings"

    ''' <summary>
    ''' Always creates new table, record and filter lists, even for a Nothing or empty input, so
    ''' later code can call Count safely. Each name is kept only if it exists as a compositor with a
    ''' Type attribute, and duplicates are skipped. Example: ["OrdersTable", "OrdersTable",
    ''' "CustRecord", "Missing"] gives consumerTable ["OrdersTable"] and consumerRecord
    ''' ["CustRecord"]; "Missing" is dropped. Unlike the Find* helpers, the Type comparisons here
    ''' are case-sensitive.
    ''' </summary>
    Private Sub SetConsumerTypeBlocks(ByVal consumerArrayList As ArrayList)
        consumerTable = New ArrayList
        consumerRecord = New ArrayList
        consumerFilter = New ArrayList

        ' First loop thru and get the consumers in the events tab
        If Not IsNothing(consumerArrayList) Then
            If consumerArrayList.Count > 0 Then
                For i As Integer = 0 To consumerArrayList.Count - 1

                    ' get the component that is producing an event in the events tab
                    Dim tableConsumerName As String = CType(consumerArrayList.Item(i), String)

                    If _componentDef.IsCompositorExisting(tableConsumerName) = True Then
                        ' found it in the cdf
                        ' get the type of the component
                        Dim controlAttributeGroup As ComponentAttributeGroup
                        controlAttributeGroup = _componentDef.GetCompositor(tableConsumerName, False)

                        If controlAttributeGroup.IsAttributePresent("Type") Then
                            Dim typeOfComponent As String
                            typeOfComponent = controlAttributeGroup.GetAttribute("Type")

                            If typeOfComponent.Equals("Table") Then
                                ' if it's a table put in the table section of the array and ensure in only there once.
                                If consumerTable.Contains(tableConsumerName) = False Then
                                    consumerTable.Add(tableConsumerName)
                                End If
                                ' record can occur more than once in the event tab in the case when a new singff button 
                                ' has been added. Check if record already exists in the consumerArray.
                            ElseIf typeOfComponent.Equals("Record") Then
                                If Not consumerRecord.Contains(tableConsumerName) Then
                                    consumerRecord.Add(tableConsumerName)
                                End If
                            ElseIf typeOfComponent.Equals("CategoryFilter") Or typeOfComponent.Equals("DateFilter") _
                            Or typeOfComponent.Equals("FieldFilter") Or typeOfComponent.Equals("RangeFilter") _
                            Or typeOfComponent.Equals("SearchFilter") Then
                                ' get all the filters too
                                If Not consumerFilter.Contains(tableConsumerName) Then
                                    consumerFilter.Add(tableConsumerName)
                                End If
                            End If
                        End If
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks from currentNode itself up through its parents and returns the first node whose Text
    ''' names a compositor of Type "Table", compared case-insensitively. A node that is itself a
    ''' table is returned. Nothing is returned when no table is found up to the root.
    ''' </summary>
    Private Function FindParentTableNode(ByVal currentNode As BinderTreeNode) As BinderTreeNode
        If Not IsNothing(currentNode) Then
            Dim n As BinderTreeNode = currentNode
            While Not n Is Nothing
                If _componentDef.IsCompositorExisting(n.Text) = True Then
                    ' found it in the cdf
                    ' get the type of the component
                    Dim controlAttributeGroup As ComponentAttributeGroup
                    controlAttributeGroup = _componentDef.GetCompositor(n.Text, False)
                    If Not controlAttributeGroup Is Nothing Then
                        If controlAttributeGroup.IsAttributePresent("Type") Then
                            Dim typeOfComponent As String
                            typeOfComponent = controlAttributeGroup.GetAttribute("Type")
                            If (typeOfComponent.ToLowerInvariant()) = ("Table".ToLowerInvariant()) Then
                                Return n
                            End If
                        End If
                    End If
                End If
                n = CType(n.Parent, BinderTreeNode)
            End While
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Same upward walk as FindParentTableNode, but stops at the first compositor whose Type is
    ''' either Table or Record. GetActualConsumerName uses it to resolve the basic "parent" token.
    ''' </summary>
    Private Function FindParentControlNode(ByVal currentNode As BinderTreeNode) As BinderTreeNode
        If Not IsNothing(currentNode) Then
            Dim n As BinderTreeNode = currentNode
            While Not n Is Nothing
                If _componentDef.IsCompositorExisting(n.Text) = True Then
                    ' found it in the cdf
                    ' get the type of the component
                    Dim controlAttributeGroup As ComponentAttributeGroup
                    controlAttributeGroup = _componentDef.GetCompositor(n.Text, False)
                    If Not controlAttributeGroup Is Nothing Then
                        If controlAttributeGroup.IsAttributePresent("Type") Then
                            Dim typeOfComponent As String
                            typeOfComponent = controlAttributeGroup.GetAttribute("Type")
                            If (typeOfComponent.ToLowerInvariant()) = ("Table".ToLowerInvariant()) _
                                OrElse (typeOfComponent.ToLowerInvariant()) = ("Record".ToLowerInvariant()) Then
                                Return n
                            End If
                        End If
                    End If
                End If
                n = CType(n.Parent, BinderTreeNode)
            End While
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Upward walk that stops at the first Record compositor. Table ancestors are passed over, so a
    ''' button inside a record inside a table resolves to the record.
    ''' </summary>
    Private Function FindParentRecordNode(ByVal currentNode As BinderTreeNode) As BinderTreeNode
        If Not IsNothing(currentNode) Then
            Dim n As BinderTreeNode = currentNode
            While Not n Is Nothing
                If _componentDef.IsCompositorExisting(n.Text) = True Then
                    ' found it in the cdf
                    ' get the type of the component
                    Dim controlAttributeGroup As ComponentAttributeGroup
                    controlAttributeGroup = _componentDef.GetCompositor(n.Text, False)
                    If Not controlAttributeGroup Is Nothing Then
                        If controlAttributeGroup.IsAttributePresent("Type") Then
                            Dim typeOfComponent As String
                            typeOfComponent = controlAttributeGroup.GetAttribute("Type")
                            If (typeOfComponent.ToLowerInvariant()) = ("Record".ToLowerInvariant()) Then
                                Return n
                            End If
                        End If
                    End If
                End If
                n = CType(n.Parent, BinderTreeNode)
            End While
        End If

        Return Nothing

    End Function

    ' Gets the itemTemplateID for a given table. This tag is in singff.aspx
    ' The table name passed in, must be the same as in singff.aspx

    Private Function GetItemTemplateIDInTable(ByVal tableName As String) As String
        ' The ID comes from NamingPolicy, so it stays in step with how the generated page names
        ' the record control of the table's item template.
        Return NamingPolicy.GetItemTemplateRecordControlId(tableName)
    End Function

    ' Populates an array of item template ids 
    Protected Sub PopulateItemTemplatesList()
        ' Node 0 of the binder tree is taken as the page root. Each of its children is searched
        ' depth-first for Table compositors, so the ID list follows tree order.
        Dim page As BinderTreeNode = CType(_binder.treeBinderMain.Nodes(0), BinderTreeNode)
        Dim searchBranchList As New List(Of BinderTreeNode)
        Dim currentNode As BinderTreeNode
        Dim x As Integer
        If Not page Is Nothing Then
            For Each currentNode In page.Nodes
                FindTablesInSubNodes(currentNode, searchBranchList)
            Next
        End If

        ' Replaced on every call, so tables removed since the last restore drop out of the list.
        ' When no tables exist the list is empty but not Nothing, which the record list fillers
        ' rely on.
        Me.HashItemTemplateID = New ArrayList
        If searchBranchList.Count > 0 Then
            Dim repeaterNode As BinderTreeNode
            For x = 0 To searchBranchList.Count - 1
                repeaterNode = searchBranchList.Item(x)
                If Not IsNothing(repeaterNode) Then
                    ' Get the ItemTemplateID of the repeaters and add to array list
                    Me.HashItemTemplateID.Insert(x, GetItemTemplateIDInTable(repeaterNode.Text))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Pre-order, depth-first search. A node is added when its Text names a compositor whose Type
    ''' is "table" in any case, and then its children are searched. A node with Nothing or blank
    ''' Text returns at once, so its descendants are never visited.
    ''' </summary>
    Private Sub FindTablesInSubNodes(ByVal node As BinderTreeNode, ByRef repeaterList As List(Of BinderTreeNode))
        Dim currentNode As BinderTreeNode
        If Not node Is Nothing Then
            If node.Text Is Nothing Then
                Return
            End If
            If (node.Text.Trim() = "") Then
                Return
            End If

            If (_componentDef.IsCompositorExisting(node.Text)) Then
                Dim controlAttributeGroup As ComponentAttributeGroup
                controlAttributeGroup = _componentDef.GetCompositor(node.Text, False)
                If Not controlAttributeGroup Is Nothing Then
                    If controlAttributeGroup.IsAttributePresent("Type") Then
                        Dim typeOfComponent As String
                        typeOfComponent = controlAttributeGroup.GetAttribute("Type")
                        If (typeOfComponent.ToLowerInvariant()) = ("Table".ToLowerInvariant()) Then
                            repeaterList.Add(node)
                        End If
                    End If
                End If
            End If

            If node.Nodes.Count > 0 Then
                For Each currentNode In node.Nodes
                    FindTablesInSubNodes(currentNode, repeaterList)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Item-template IDs are checked first, so a value that is both an item-template ID and a
    ''' compositor name is reported as "ITEMTEMPLATE". The result is "" when it is neither, and
    ''' callers then leave the consumer unset.
    ''' </summary>
    Private Function DetermineRecordControlTypeWithName(ByVal recordControl As String) As String
        If HashItemTemplateID.Contains(recordControl) Then
            Return "ITEMTEMPLATE"
        ElseIf _componentDef.IsCompositorExisting(recordControl) Then
            Return "CompositorType"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same as DetermineRecordControlTypeWithName, but the value is a control ID that is first
    ''' converted to a component name. If that conversion throws it yields "", which is then not
    ''' found as a compositor.
    ''' </summary>
    Private Function DetermineRecordControlTypeWithID(ByVal recordControl As String) As String
        If HashItemTemplateID.Contains(recordControl) Then
            Return "ITEMTEMPLATE"
        ElseIf _componentDef.IsCompositorExisting(Me.FetchComponentNameFromControlID(recordControl)) Then
            Return "CompositorType"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Sets which command radio buttons are available from what the page contains. tableListBox and
    ''' recordListBox are filled here only to count entries. Both lists are hidden again at the end,
    ''' because the click handlers that RestoreButtonParameters calls next reveal only the ones the
    ''' chosen command needs.
    ''' </summary>
    Private Sub DisableAppropriateRadioButtons()
        Dim actionFromTable As Boolean = False
        ShowAvailableParentTableControls(_currentCompositorName)

        ' With no table to target, every command that needs a table is disabled and unchecked,
        ' including import and search.
        If (IsNothing(tableListBox.Items)) OrElse (tableListBox.Items.Count <= 0) Then
            rbtnAddRecordToTable.Enabled = False
            rbtnAddRecordToTable.Checked = False
            rbtnDeleteRecordFromTable.Enabled = False
            rbtnDeleteRecordFromTable.Checked = False
            rbtnExportDataFromTable.Enabled = False
            rbtnExportDataFromTable.Checked = False
            rbtnReportDataFromTable.Enabled = False
            rbtnReportDataFromTable.Checked = False
            rbtnWordReportFromTable.Enabled = False
            rbtnWordReportFromTable.Checked = False
            rbtnExportDataExcelFromTable.Enabled = False
            rbtnExportDataExcelFromTable.Checked = False
            rbtnImportData.Enabled = False
            rbtnImportData.Checked = False
            rbtnSearch.Enabled = False
            rbtnSearch.Checked = False
            actionFromTable = True
        End If

        Dim actionFromRecord As Boolean = False
        ' Fills recordListBox with the record consumers and all Record compositors. Only whether
        ' it ends up empty is used below.
        ShowAvailableRecordControls(consumerRecord, False, False)

        If (IsNothing(recordListBox.Items)) OrElse (recordListBox.Items.Count <= 0) Then
            rbtnDeleteRecord.Enabled = False
            rbtnDeleteRecord.Checked = False
            actionFromRecord = True
        End If

        ' Update-panels and expand/collapse-row only apply to a button inside an item template.
        If Not Me.IsCurrentButtonInsideItemTemplate Then

            rbtnUpdatePanels.Enabled = False
            rbtnUpdatePanels.Checked = False

            rbtnExpandCollapseRow.Enabled = False
            rbtnExpandCollapseRow.Checked = False

        End If

        ' Save-on-table-or-record and reset-filters are disabled only when both the table list and
        ' the record list were empty.
        If actionFromTable And actionFromRecord Then

            ' if there is one button in the Button_PageInitialize for updating table, and button wizard is
            ' invoked on another unbound button, then disable the "Save data on table or record command"
            ' this will make sure not more than one button can update the table at page initialize
            rbtnSaveDataTableAndRecord.Enabled = False
            rbtnSaveDataTableAndRecord.Checked = False

            ' if there are no filters, disable reset filters radio button
            rbtnResetFilters.Enabled = False
            rbtnResetFilters.Checked = False
        End If

        ' ShowAvailableFilterControls clears recordListBox and refills it with filters. The check
        ' below therefore tests for filters, not records, and disables search when the page has
        ' none.
        ShowAvailableFilterControls(consumerFilter)
        If (IsNothing(recordListBox.Items)) OrElse (recordListBox.Items.Count <= 0) Then
            rbtnSearch.Enabled = False
            rbtnSearch.Checked = False
        End If

        tableListBox.Visible = False
        pnlPagination.Visible = False
        lblRecordControl.Visible = False
        recordListBox.Visible = False

        Dim inSideControl As String
        inSideControl = _currentBindingControl.GetAttribute("InsideControl")
        ' Pagination needs a containing control, because mySaveBindings writes InsideControl as
        ' the pagination consumer.
        If IsNothing(inSideControl) OrElse (inSideControl = "") Then
            rbtnPagination.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Reads the comma-separated Consumers passthrough and appends each usable entry once to
    ''' PassThroughConsumerList, which the caller must already have created. Special tokens are kept
    ''' as they are and "None" is dropped. A control ID whose compositor exists becomes its
    ''' component name, an item-template ID is kept, and anything else is dropped. Example:
    ''' "page,None,UnknownId" gives ["page"].
    ''' </summary>
    Private Sub SplitPassThroughConsumers()
        Dim currentPropertyName As String = ""
        currentPropertyName = _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS))

        If currentPropertyName <> "" Then
            Dim psSeparator() As Char = New Char() {","c}
            Dim csConsumerList() As String = currentPropertyName.Split(psSeparator)
            If Not IsNothing(csConsumerList) AndAlso (csConsumerList.Length > 0) Then
                For i As Integer = 0 To csConsumerList.Length - 1
                    Dim currentElementValue As String = CStr(csConsumerList.GetValue(i))
                    Dim condition As Boolean = True
                    Dim str As String = ""
                    If currentElementValue.Equals(PARENT_PAGE) Then
                        str = PARENT_PAGE
                    ElseIf currentElementValue.Equals(ConsumerNone) Then
                        str = ""
                        condition = False
                    ElseIf currentElementValue.Equals(PARENT_RECORD) Then
                        str = PARENT_RECORD
                    ElseIf currentElementValue.Equals(PARENT_TABLE) Then
                        str = PARENT_TABLE
                    ElseIf currentElementValue.Equals(signInControlValue) Then
                        str = signInControlValue
                    ElseIf currentElementValue.Equals(PARENT_CONTROL) Then
                        str = PARENT_CONTROL
                    Else
                        If DetermineRecordControlTypeWithID(currentElementValue).Equals("CompositorType") Then
                            str = Me.FetchComponentNameFromControlID(currentElementValue)
                            ' A component name that is literally "Record" or "Table" is replaced
                            ' by the Text of the nearest Record or Table ancestor of the selected
                            ' tree node. That ancestor is found by TagType, not by the component
                            ' definition.
                            If str.Equals("Record") Then
                                Dim recordNode As BinderTreeNode
                                recordNode = GetParentRecordNode()
                                str = recordNode.Text
                            ElseIf str.Equals("Table") Then
                                Dim tableNode As BinderTreeNode
                                tableNode = GetParentTableNode()
                                str = tableNode.Text
                            End If
                        ElseIf DetermineRecordControlTypeWithID(currentElementValue).Equals("ITEMTEMPLATE") Then
                            str = currentElementValue
                        Else
                            str = ""
                            condition = False
                        End If
                    End If
                    If (condition) Then
                        If Not PassThroughConsumerList.Contains(str) Then
                            PassThroughConsumerList.Add(str)
                        End If
                    End If
                Next
            End If
        End If

    End Sub

#End Region

#Region "Control populators"

    ''' <summary>
    ''' Starts from the page's own event bindings and appends every binding held by each compositor
    ''' that is not already in that list. If the page's own list is Nothing, nothing is appended and
    ''' Nothing is returned.
    ''' </summary>
    Private Function GetAllEvents() As ArrayList
        Dim selfConsumerArrayList As ArrayList
        selfConsumerArrayList = CType(_componentDef.GetEventBindingsForSelf(), ArrayList)

        If Not IsNothing(_componentDef.GetAttributeGroups) Then
            ' For every control compositor get the events too
            For Each controlAttributeGroup As ComponentAttributeGroup In _componentDef.GetAttributeGroups.Values
                Dim consumerArrayList As ArrayList
                consumerArrayList = CType(controlAttributeGroup.GetAllEventBindings(), ArrayList)
                If Not IsNothing(consumerArrayList) AndAlso (consumerArrayList.Count > 0) Then
                    For Each pc As ProducerConsumerPair In consumerArrayList
                        If Not IsNothing(selfConsumerArrayList) Then
                            If Not selfConsumerArrayList.Contains(pc) Then
                                selfConsumerArrayList.Add(pc)
                            End If
                        End If
                    Next
                End If
            Next
        End If
        Return selfConsumerArrayList
    End Function

    ' Populates a listbox with the value within it. Instead of using the ListBox.SelectedValue
    ' This function uses the text as an argument so you can find the right spot in the listbox
    ' and then select the record. Make sure the listbox has populated itself before calling
    ' this function.

    Private Sub SelectItemInListBox(ByRef listBoxToWorkWith As ListBox, ByVal text As String)
        ' ListBox.FindString matches the display text, not the Value, case-insensitively, and
        ' returns the first item whose text starts with the given string. Example: "Orders"
        ' selects "OrdersTable" if that is the first such entry. No match clears the selection
        ' with index -1.
        Dim rowsInList As Integer

        ' Add a string value and return a row number.

        rowsInList = listBoxToWorkWith.FindString(text)

        ' If that number is > 0 then select it in the listbox.

        If Not (rowsInList < 0) Then

            listBoxToWorkWith.SelectedIndex = rowsInList

        Else

            listBoxToWorkWith.SelectedIndex = -1

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the whole panel from the stored settings. It runs on load and again after each
    ''' wizard call or deletion. The command tab is restored from the checked radio button, or from
    ''' the CommandName passthrough, and the action list is rebuilt from the redirect and SendEmailN
    ''' passthroughs.
    ''' </summary>
    Private Sub RestoreButtonParameters()

        Dim currentRadioButton As String
        Dim strCurrentComponentName As String
        Dim strEmailURL As String
        Dim strRedirectURL As String
        Dim strRedirectArgs As String
        Dim strRedirectStyle As String
        Dim li As ListItem
        Dim intContentIndex As Integer
        Dim strHTMLFileName As String
        Dim strTagPrefix As String

        '****************************************************************************************
        ' Figure out what radio button to select in the UI control
        '****************************************************************************************

        currentRadioButton = GetCurrentCheckedRadioButton()

        ' A radio button the user has checked wins over the stored command, so an unsaved choice
        ' survives the restore that follows a wizard edit. Only when nothing is checked is the
        ' saved CommandName used.
        If currentRadioButton = "" Then
            currentRadioButton = _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME))
        End If

        strCurrentComponentName = _currentBindingControl.CurrentCompositorName
        strHTMLFileName = _componentDef.GetSelfAttribute("Name") & ".html"

        Dim eventslist As ArrayList
        eventslist = GetAllEvents()


        '****************************************************************************************
        ' Restore the first command tab
        '****************************************************************************************
        If (eventslist IsNot Nothing) AndAlso (eventslist.Count > 0) Then
            Dim consumer As String
            consumerArrayList = New ArrayList

            Dim fullLayoutFilename As String
            ' Takes the layout file name after the last backslash. With no backslash, LastIndexOf
            ' gives -1 and the whole string is kept.
            fullLayoutFilename = CType(_componentDef.GetSelfAttribute("Layout"), String).ToString
            consumer = fullLayoutFilename.Substring(fullLayoutFilename.LastIndexOf("\") + 1)

            ' A producer has the form "Name.Event", or just "Name". The text before the first dot
            ' is compared to the current compositor, so "SaveButton.Click" counts as produced by
            ' "SaveButton". Each consumer is kept once.
            For Each pc As ProducerConsumerPair In eventslist
                Dim strProducer As String = pc.Producer
                Dim index As Integer = -1
                index = strProducer.IndexOf(".")
                If (index < 0) Then
                    index = strProducer.Length
                End If
                Dim producerCFdfname As String = strProducer.Substring(0, index)
                If (producerCFdfname.Equals(strCurrentComponentName)) Then
                    If Not consumerArrayList.Contains(pc.Consumer) Then
                        consumerArrayList.Add(pc.Consumer)
                    End If
                End If
            Next
        End If

        ' SetConsumerTypeBlocks must run before DisableAppropriateRadioButtons, which reads
        ' consumerRecord. PassThroughConsumerList is reset before the command branches below
        ' append to it through SplitPassThroughConsumers.
        SetConsumerTypeBlocks(consumerArrayList)
        DisableAppropriateRadioButtons()
        PassThroughConsumerList = New ArrayList
        PopulateItemTemplatesList()

        ' The action list is rebuilt in a fixed layout. Index 0 is always the redirect entry, and
        ' SendEmail1, SendEmail2 and so on follow in order. The delete handler depends on that
        ' layout.
        lstbxActionAfterCommand.Items.Clear()

        '****************************************************************************************
        ' Restore the Redirect to page UI in "Go to page" tab
        '****************************************************************************************
        strRedirectURL = _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL))
        strRedirectArgs = _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_ARGS))
        strRedirectStyle = _currentBindingControl.GetPassthrough(GetPropertyName("RedirectStyle"))

        li = New ListItem
        ' Maps the stored redirect to one list entry. An empty URL means Stay. "back" with
        ' argument "updatedata" means go back and refresh, and "back" alone means go back. "close"
        ' means Close, whose Value is PASSTHROUGH_CLOSE (the same string as AFC_CLOSE). Any other
        ' URL becomes a go-to entry whose prefix depends on RedirectStyle.
        Select Case BaseClasses.Utils.StringUtils.InvariantLCase(strRedirectURL)

            Case ""
                li.Text = AFC_STAY_TEXT
                li.Value = AFC_STAY
            Case BaseClasses.Utils.StringUtils.InvariantLCase(PASSTHROUGH_BACK)
                If BaseClasses.Utils.StringUtils.InvariantLCase(strRedirectArgs) = BaseClasses.Utils.StringUtils.InvariantLCase(GOTOACTION_UPDATEBACK_ARG) Then
                    li.Text = AFC_GOBACKREFRESH_TEXT
                    li.Value = AFC_GOBACKREFRESH
                Else
                    li.Text = AFC_GOBACK_TEXT
                    li.Value = AFC_GOBACK
                End If
            Case BaseClasses.Utils.StringUtils.InvariantLCase(PASSTHROUGH_CLOSE)
                li.Text = AFC_CLOSE_TEXT
                li.Value = PASSTHROUGH_CLOSE
            Case Else
                ' URL
                Select Case strRedirectStyle
                    Case ""
                        li.Text = AFC_GOTO_TEXT
                    Case "Popup"
                        li.Text = "Open in modal pop-up: "
                    Case "NewWindow"
                        li.Text = "Open in new window: "
                End Select
                li.Text += strRedirectURL
                li.Value = AFC_GOTO
        End Select
        lstbxActionAfterCommand.Items.Add(li)

        ' Email actions are numbered from 1, and the loop stops at the first number whose From
        ' passthrough is empty. Numbers must therefore have no gaps, which RenumberSendEmailTags
        ' keeps. Subjects are URL-decoded for display, and each item's Value is its tag prefix,
        ' such as "SendEmail2".
        intContentIndex = 1
        strTagPrefix = "SendEmail" & intContentIndex.ToString

        strEmailURL = _currentBindingControl.GetPassthrough(strTagPrefix & "From")

        Do While strEmailURL <> ""
            li = New ListItem
            strEmailURL = System.Web.HttpUtility.UrlDecode(strEmailURL)
            Dim ArgText As String = System.Web.HttpUtility.UrlDecode(_currentBindingControl.GetPassthrough(strTagPrefix & "Subject"))
            li.Text = "Send """ & ArgText & """ email"
            li.Value = strTagPrefix
            lstbxActionAfterCommand.Items.Add(li)

            intContentIndex += 1
            strTagPrefix = "SendEmail" & intContentIndex.ToString

            strEmailURL = _currentBindingControl.GetPassthrough(strTagPrefix & "From")

        Loop
        ' The list was just cleared, so nothing is selected. The redirect entry at index 0 is
        ' selected by default.
        If lstbxActionAfterCommand.SelectedIndex < 0 Then
            lstbxActionAfterCommand.SelectedIndex = 0
        End If
        ' The redirect entry cannot be deleted while no redirect URL is stored, because it then
        ' only shows "Stay on the current page".
        If lstbxActionAfterCommand.SelectedIndex = 0 AndAlso _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL)) = "" Then
            btnDeleteActionAfterCommand.Enabled = False
        Else
            btnDeleteActionAfterCommand.Enabled = True
        End If


        '****************************************************************************************
        ' Restore the controls in events tab 
        '****************************************************************************************

        If currentRadioButton <> "" Then

            ' Names accepted by BinderUtils.IsBuiltInCommand go through the Select below.
            ' Pagination names and any other command fall to the ElseIf chain, where unknown names
            ' end up as Custom.
            If BinderUtils.IsBuiltInCommand(currentRadioButton) Then
                Select Case currentRadioButton

                    ' The click handler is called directly so the table list is shown and
                    ' refilled. The saved consumer is then selected by prefix match on its text.
                    ' When the command is disabled, its list stays hidden.
                    Case ADDRECORDTOTABLE_COMMAND   ' control is selected in the child table

                        If (rbtnAddRecordToTable.Enabled) Then
                            rbtnAddRecordToTable.Checked = True
                            rbtnAddRecordToTable_Click(Me, Nothing)

                            Dim currentConsumer As String = ""
                            SplitPassThroughConsumers()
                            If Me.PassThroughConsumerList.Count > 0 Then
                                currentConsumer = CType(Me.PassThroughConsumerList.Item(0), String)
                            End If

                            If Not currentConsumer = "" Then
                                ' Populate the tableListBox with the PassThroughConsumerList.
                                If (tableListBox.SelectedIndex < 0) Then
                                    Me.SelectItemInListBox(tableListBox, currentConsumer)
                                End If
                            End If
                        Else
                            tableListBox.Visible = False
                            lblTableControl.Visible = False
                        End If


                    ' Delete has two radio buttons, chosen by the type of the first stored
                    ' consumer. With no consumer, which happens for old settings or "None", it
                    ' picks delete-record only when there are record consumers and no table
                    ' consumers. Otherwise it falls back to delete-from-table.
                    Case DELETE_COMMAND             ' control is selected in record or table 

                        SplitPassThroughConsumers()
                        Dim currentConsumer As String = ""
                        If Not IsNothing(PassThroughConsumerList) AndAlso (PassThroughConsumerList.Count > 0) Then
                            currentConsumer = CType(PassThroughConsumerList.Item(0), String)
                        Else
                            currentConsumer = ""
                        End If

                        ' old style delete command will be resolved in the following block, and marked as ConsumerNone
                        If currentConsumer = "" Then
                            If consumerRecord.Count <= 0 And consumerTable.Count > 0 Then
                                ' Select the Delete From Table Radio Button
                                rbtnDeleteRecordFromTable.Checked = True
                                If rbtnDeleteRecordFromTable.Enabled Then
                                    ' picks the first table in the list as the default
                                    rbtnDeleteRecordFromTable_Click(Me, Nothing)
                                Else
                                    tableListBox.Visible = False
                                    tableListBox.Enabled = False
                                End If
                            ElseIf consumerRecord.Count > 0 And consumerTable.Count <= 0 Then
                                ' Select the Delete Action UI
                                rbtnDeleteRecord.Checked = True
                                If rbtnDeleteRecord.Enabled Then
                                    rbtnDeleteRecord_Click(Me, Nothing)
                                Else
                                    recordListBox.Visible = False
                                    recordListBox.Enabled = False
                                End If
                            Else
                                rbtnDeleteRecordFromTable.Checked = True
                                If rbtnDeleteRecordFromTable.Enabled Then
                                    ' picks the first table in the list as the default
                                    rbtnDeleteRecordFromTable_Click(Me, Nothing)
                                Else
                                    tableListBox.Visible = False
                                    tableListBox.Enabled = False
                                End If
                            End If
                        Else
                            ' A compositor consumer picks delete-from-table for a Table and
                            ' delete-record for a Record. An item-template consumer picks
                            ' delete-record and is selected with CLICKED_ROW appended, because
                            ' that suffix is part of the list text.
                            Dim _tempControlType As String
                            _tempControlType = DetermineRecordControlTypeWithName(currentConsumer)
                            Dim controlAttributeGroup As ComponentAttributeGroup
                            Dim selectedConsumer As String


                            If _tempControlType.Equals("CompositorType") Then
                                controlAttributeGroup = _componentDef.GetCompositor(currentConsumer, False)
                                If controlAttributeGroup.IsAttributePresent("Type") Then
                                    selectedConsumer = controlAttributeGroup.GetAttribute("Type")
                                    If selectedConsumer.Equals("Table") Then

                                        rbtnDeleteRecordFromTable.Checked = True

                                        ' Delete Action from Table
                                        If (rbtnDeleteRecordFromTable.Enabled) Then
                                            rbtnDeleteRecordFromTable_Click(Me, Nothing)
                                            If tableListBox.SelectedIndex < 0 Then
                                                Me.SelectItemInListBox(tableListBox, currentConsumer)
                                            End If
                                        Else ' Delete from table not enabled
                                            tableListBox.Visible = False
                                            tableListBox.Enabled = False
                                        End If

                                    ElseIf selectedConsumer.Equals("Record") Then
                                        rbtnDeleteRecord.Checked = True

                                        ' Select the Delete Action for Table and Record
                                        If rbtnDeleteRecord.Enabled Then
                                            rbtnDeleteRecord_Click(Me, Nothing)
                                            If recordListBox.SelectedIndex < 0 Then
                                                Me.SelectItemInListBox(recordListBox, currentConsumer)
                                            End If
                                        Else
                                            recordListBox.Visible = False
                                            recordListBox.Enabled = False
                                        End If

                                    End If
                                End If
                            ElseIf _tempControlType.Equals("ITEMTEMPLATE") Then
                                rbtnDeleteRecord.Checked = True
                                If rbtnDeleteRecord.Enabled Then
                                    rbtnDeleteRecord_Click(Me, Nothing)
                                    If recordListBox.SelectedIndex < 0 Then
                                        If recordListBox.Items.Count > 0 Then
                                            Me.SelectItemInListBox(recordListBox, currentConsumer & CLICKED_ROW)
                                        End If
                                    End If
                                Else
                                    recordListBox.Visible = False
                                    recordListBox.Enabled = False
                                End If
                            End If
                        End If

                    ' The four export and report commands are restored the same way: check the
                    ' button, let the shared export handler refill the table list, then select the
                    ' first stored consumer if nothing is selected yet.
                    Case EXPORTDATA_COMMAND         ' this fire an event to the table

                        rbtnExportDataFromTable.Checked = True
                        If (rbtnExportDataFromTable.Enabled) Then
                            AllKindOfExportFromTable_Click(Me, Nothing)

                            ' Populate the tableListBox with the PassThroughConsumerList.
                            Dim currentConsumer As String = ""
                            SplitPassThroughConsumers()
                            If Me.PassThroughConsumerList.Count > 0 Then
                                'Locate the table name in the consume list, and populate it in tableListBox.
                                currentConsumer = CType(Me.PassThroughConsumerList.Item(0), String)
                            End If

                            If Not currentConsumer = "" Then
                                If (tableListBox.SelectedIndex < 0) Then
                                    Me.SelectItemInListBox(tableListBox, currentConsumer)
                                End If
                            End If
                        Else
                            tableListBox.Visible = False
                            tableListBox.Enabled = False
                        End If

                    Case EXPORTDATAEXCEL_COMMAND         ' this fire an event to the table

                        rbtnExportDataExcelFromTable.Checked = True
                        If (rbtnExportDataExcelFromTable.Enabled) Then
                            AllKindOfExportFromTable_Click(Me, Nothing)

                            ' Populate the tableListBox with the PassThroughConsumerList.
                            Dim currentConsumer As String = ""
                            SplitPassThroughConsumers()
                            If Me.PassThroughConsumerList.Count > 0 Then
                                'Locate the table name in the consume list, and populate it in tableListBox.
                                currentConsumer = CType(Me.PassThroughConsumerList.Item(0), String)
                            End If

                            If Not currentConsumer = "" Then
                                If (tableListBox.SelectedIndex < 0) Then
                                    Me.SelectItemInListBox(tableListBox, currentConsumer)
                                End If
                            End If
                        Else
                            tableListBox.Visible = False
                            tableListBox.Enabled = False
                        End If

                    Case REPORTDATA_COMMAND         ' this fire an event to the table

                        rbtnReportDataFromTable.Checked = True
                        If (rbtnReportDataFromTable.Enabled) Then
                            AllKindOfExportFromTable_Click(Me, Nothing)

                            ' Populate the tableListBox with the PassThroughConsumerList.
                            Dim currentConsumer As String = ""
                            SplitPassThroughConsumers()
                            If Me.PassThroughConsumerList.Count > 0 Then
                                'Locate the table name in the consume list, and populate it in tableListBox.
                                currentConsumer = CType(Me.PassThroughConsumerList.Item(0), String)
                            End If

                            If Not currentConsumer = "" Then
                                If (tableListBox.SelectedIndex < 0) Then
                                    Me.SelectItemInListBox(tableListBox, currentConsumer)
                                End If
                            End If
                        Else
                            tableListBox.Visible = False
                            tableListBox.Enabled = False
                        End If

                    Case WORDREPORT_COMMAND         ' this fire an event to the table

                        rbtnWordReportFromTable.Checked = True
                        If (rbtnWordReportFromTable.Enabled) Then
                            AllKindOfExportFromTable_Click(Me, Nothing)

                            ' Populate the tableListBox with the PassThroughConsumerList.
                            Dim currentConsumer As String = ""
                            SplitPassThroughConsumers()
                            If Me.PassThroughConsumerList.Count > 0 Then
                                'Locate the table name in the consume list, and populate it in tableListBox.
                                currentConsumer = CType(Me.PassThroughConsumerList.Item(0), String)
                            End If

                            If Not currentConsumer = "" Then
                                If (tableListBox.SelectedIndex < 0) Then
                                    Me.SelectItemInListBox(tableListBox, currentConsumer)
                                End If
                            End If
                        Else
                            tableListBox.Visible = False
                            tableListBox.Enabled = False
                        End If

                    Case LOGOUT_COMMAND
                        rbtnLogOut.Checked = True
                        rbtnLogOut_Click(Me, Nothing)

                    ' The restore path only calls rbtnExpandCollapseAltRow_Click. A user click
                    ' also runs rbtnCustom_Click, which handles the same button's Click event.
                    Case EXPANDCOLLAPSEROW_COMMAND
                        rbtnExpandCollapseRow.Checked = True
                        Me.rbtnExpandCollapseAltRow_Click(Me, Nothing)

                        Dim insideControl As String
                        insideControl = _currentBindingControl.GetAttribute("InsideControl")


                    Case UPDATEPANELS_COMMAND
                        rbtnUpdatePanels.Checked = True
                        Me.rbtnUpdateRelatedPanel_Click(Me, Nothing)

                    Case LOGOUT_COMMAND
                        rbtnLogOut.Checked = True
                        rbtnLogOut_Click(Me, Nothing)

                    Case REDIRECT_COMMAND
                        rbtnRedirect.Checked = True
                        rbtnRedirect_Click(Me, Nothing)

                    Case IMPORTDATA_COMMAND
                        rbtnImportData.Checked = True
                        rbtnImportData_Click(Me, Nothing)

                    Case RESETDATA_COMMAND
                        rbtnRefreshData.Checked = True
                        rbtnRefreshData_Click(Me, Nothing)

                    Case RESETFILTERS_COMMAND
                        rbtnResetFilters.Checked = True
                        rbtnResetFilters_Click(Me, Nothing)

                    ' The table is selected from the raw Consumers value, without splitting or
                    ' converting it, because the search branch in mySaveBindings stores the plain
                    ' table name. If search is disabled, Custom is checked without running its
                    ' handler.
                    Case SEARCH_COMMAND

                        If (rbtnSearch.Enabled) Then
                            rbtnSearch.Checked = True
                            rbtnSearch_Click(Me, Nothing)

                            Dim tableBeingFiltered As String
                            tableBeingFiltered = _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS))

                            Me.SelectItemInListBox(tableListBox, tableBeingFiltered)
                        Else
                            rbtnCustom.Checked = True
                        End If

                    ' Covers both save radio buttons, since they share one command name. A
                    ' Consumers value of "page", in any case, means save-in-page. Otherwise
                    ' save-on-table-or-record is restored when enabled and its consumer is
                    ' selected. If it is disabled, neither button is checked.
                    Case SAVEDATA_COMMAND
                        Dim tempConsumer As String = ""

                        ' get the current consumer and check if its the page. If thats selected then do nothing

                        tempConsumer = _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS))
                        If StringUtils.InvariantUCase(tempConsumer).Equals(StringUtils.InvariantUCase(PARENT_PAGE)) Then

                            rbtnSaveData.Checked = True
                            Me.rbtnSaveData_Click(Me, Nothing)

                        ElseIf rbtnSaveDataTableAndRecord.Enabled Then

                            ' keep this command as is and continue
                            rbtnSaveDataTableAndRecord.Checked = True
                            Me.rbtnSaveDataTableAndRecord_Click(Me, Nothing)

                            Dim currentConsumer As String = ""
                            SplitPassThroughConsumers()
                            If Not IsNothing(PassThroughConsumerList) AndAlso (PassThroughConsumerList.Count > 0) Then
                                currentConsumer = CType(PassThroughConsumerList.Item(0), String)
                            Else
                                currentConsumer = ""
                            End If

                            If Not currentConsumer = "" Then
                                If ((recordListBox.SelectedIndex < 0) AndAlso (recordListBox.Items.Count > 0)) Then
                                    Me.SelectItemInListBox(recordListBox, currentConsumer)
                                End If
                            End If
                        End If
                End Select

            ElseIf StringUtils.InvariantUCase(currentRadioButton).Equals(StringUtils.InvariantUCase(PAGINATION_FIRSTPAGE)) Then
                rbtnPagination.Checked = True
                rbtnPagination_Click(Me, Nothing)
                rbtnPaginationFirstPage.Checked = True
            ElseIf StringUtils.InvariantUCase(currentRadioButton).Equals(StringUtils.InvariantUCase(PAGINATION_LASTPAGE)) Then
                rbtnPagination.Checked = True
                rbtnPagination_Click(Me, Nothing)
                rbtnPaginationLastPage.Checked = True
            ElseIf StringUtils.InvariantUCase(currentRadioButton).Equals(StringUtils.InvariantUCase(PAGINATION_NEXTPAGE)) Then
                rbtnPagination.Checked = True
                rbtnPagination_Click(Me, Nothing)
                rbtnPaginationNextPage.Checked = True
            ElseIf StringUtils.InvariantUCase(currentRadioButton).Equals(StringUtils.InvariantUCase(PAGINATION_PAGESIZE)) Then
                rbtnPagination.Checked = True
                rbtnPagination_Click(Me, Nothing)
                rbtnPaginationPageSize.Checked = True
            ElseIf StringUtils.InvariantUCase(currentRadioButton).Equals(StringUtils.InvariantUCase(PAGINATION_PREVIOUSPAGE)) Then
                rbtnPagination.Checked = True
                rbtnPagination_Click(Me, Nothing)
                rbtnPaginationPreviousPage.Checked = True
            Else

                ' Any command name that is not handled above, including names the user typed, is
                ' shown as a custom command.
                rbtnCustom.Checked = True
                Me.rbtnCustom_Click(Me, Nothing)

            End If
        Else

            ' A button with no command at all is shown as a redirect.
            rbtnRedirect.Checked = True
            Me.rbtnRedirect_Click(Me, Nothing)

        End If

        ' The check box is ticked only when the stored value equals "True" in any case.
        ' mySaveBindings writes it through CStr on a Boolean, which gives "True" or "False".
        If StringUtils.InvariantUCase(_currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_CAUSESVALIDATION))) = StringUtils.InvariantUCase(Boolean.TrueString) Then
            cbxCausesValidation.Checked = True
        Else
            cbxCausesValidation.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Select Case True returns the command of the first checked radio button in the order listed.
    ''' Both delete buttons give DELETE_COMMAND, and both save buttons give "UpdateData". The result
    ''' is "" when nothing is checked, which makes RestoreButtonParameters fall back to the stored
    ''' command.
    ''' </summary>
    Private Function GetCurrentCheckedRadioButton() As String
        ' Checks each radio button in the core display and returns the Button.CommandName
        Dim s As String = ""
        Select Case True

            Case rbtnAddRecordToTable.Checked = True
                s = ADDRECORDTOTABLE_COMMAND
                Return s
            Case rbtnCustom.Checked = True
                s = CUSTOM_COMMAND
                Return s
            Case rbtnDeleteRecord.Checked = True
                s = DELETE_COMMAND
                Return s
            Case rbtnDeleteRecordFromTable.Checked = True
                s = DELETE_COMMAND
                Return s
            Case rbtnExportDataExcelFromTable.Checked = True
                s = EXPORTDATAEXCEL_COMMAND
                Return s
            Case rbtnExportDataFromTable.Checked = True
                s = EXPORTDATA_COMMAND
                Return s
            Case rbtnImportData.Checked = True
                s = IMPORTDATA_COMMAND
                Return s
            Case rbtnLogOut.Checked = True
                s = LOGOUT_COMMAND
                Return s
            Case rbtnPagination.Checked = True

                Select Case True

                    Case rbtnPaginationFirstPage.Checked = True
                        s = PAGINATION_FIRSTPAGE
                        Return s
                    Case rbtnPaginationLastPage.Checked = True
                        s = PAGINATION_LASTPAGE
                        Return s
                    Case rbtnPaginationNextPage.Checked = True
                        s = PAGINATION_NEXTPAGE
                        Return s
                    Case rbtnPaginationPageSize.Checked = True
                        s = PAGINATION_PAGESIZE
                        Return s
                    Case rbtnPaginationPreviousPage.Checked = True
                        s = PAGINATION_PREVIOUSPAGE
                        Return s

                End Select

                ' Pagination with no sub-option checked returns "", so the caller falls back to
                ' the stored command name.
                Return s

            Case rbtnUpdatePanels.Checked = True
                s = UPDATEPANELS_COMMAND
                Return s
            Case rbtnExpandCollapseRow.Checked = True
                s = EXPANDCOLLAPSEROW_COMMAND
                Return s
            Case rbtnRedirect.Checked = True
                s = REDIRECT_COMMAND
                Return s
            Case rbtnRefreshData.Checked = True
                s = RESETDATA_COMMAND
                Return s
            Case rbtnReportDataFromTable.Checked = True
                s = REPORTDATA_COMMAND
                Return s
            Case rbtnSaveData.Checked = True
                s = SAVEDATA_COMMAND
                Return s
            Case rbtnSaveDataTableAndRecord.Checked = True
                s = SAVEDATATABLEANDRECORD_COMMAND
                Return s
            Case rbtnSearch.Checked = True
                s = SEARCH_COMMAND
                Return s
            Case rbtnWordReportFromTable.Checked = True
                s = WORDREPORT_COMMAND
                Return s
            Case rbtnResetFilters.Checked = True
                s = RESETFILTERS_COMMAND
                Return s
        End Select

        Return s
    End Function

    ''' <summary>
    ''' True only when the button's compositor has an InsideItemTemplate attribute equal to "true"
    ''' in any case. If the compositor does not exist, the function ends without a Return statement
    ''' and gives the Boolean default, False.
    ''' </summary>
    Private Function IsCurrentButtonInsideItemTemplate() As Boolean

        Dim btnCompName As String

        btnCompName = _currentBindingControl.CurrentCompositorName

        If _componentDef.IsCompositorExisting(btnCompName) Then
            Dim btnComp As ComponentAttributeGroup

            btnComp = _componentDef.GetCompositor(btnCompName)

            If btnComp.IsAttributePresent("InsideItemTemplate") Then
                Dim strInTT As String

                strInTT = btnComp.GetAttribute("InsideItemTemplate")

                If (StringUtils.InvariantLCase(strInTT)).Equals(StringUtils.InvariantLCase(Boolean.TrueString)) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        End If

    End Function

    ''' <summary>
    ''' Fills recordListBox for save-on-table-or-record in this order: the given consumers (skipping
    ''' values that start with "RecordRecord"), then item-template IDs with the clicked-row suffix
    ''' when the button is inside an item template, and otherwise every Table or Record compositor.
    ''' Names starting with "TableTable" or "RecordRecord" are skipped. Contains checks keep each
    ''' entry once.
    ''' </summary>
    Private Sub ShowAvailableTableAndRecordControls(ByVal controlsFromEventsTab As ArrayList)
        Dim x As Integer
        recordListBox.Items.Clear()
        Dim controlHasSelectedIndex As Boolean = False

        If Not IsNothing(controlsFromEventsTab) Then
            If controlsFromEventsTab.Count > 0 Then
                For x = 0 To controlsFromEventsTab.Count - 1
                    Dim li As ListItem = New ListItem(CStr(controlsFromEventsTab(x)), CStr(controlsFromEventsTab(x)))
                    If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")) Then
                        If Not recordListBox.Items.Contains(li) Then
                            recordListBox.Items.Add(li)
                        End If
                    End If
                    ' The first position is selected as soon as the loop starts, so the first
                    ' consumer added becomes the default choice.
                    If x = 0 Then
                        recordListBox.SelectedIndex = x
                        controlHasSelectedIndex = True
                    End If
                Next
            End If
        End If


        ' Get all Repeaters NoBound by events inside an "Re-populate listbox"

        If HashItemTemplateID.Count > 0 Then

            Dim itemTemplateInListBox As String
            For x = 0 To HashItemTemplateID.Count - 1
                itemTemplateInListBox = DirectCast(Me.HashItemTemplateID.Item(x), String)

                If Me.IsCurrentButtonInsideItemTemplate Then
                    Dim li As ListItem
                    li = New ListItem(itemTemplateInListBox & CLICKED_ROW, itemTemplateInListBox)

                    If Not recordListBox.Items.Contains(li) Then
                        If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")) Then
                            If Not recordListBox.Items.Contains(li) Then
                                recordListBox.Items.Add(li)
                            End If
                        End If
                    End If

                End If

            Next
        End If

        ' A button outside an item template can target any table or record on the page. A button
        ' inside one is offered only the consumers and item templates added above.
        If Not Me.IsCurrentButtonInsideItemTemplate Then

            For Each controlAttributeGroup As ComponentAttributeGroup In _componentDef.GetAttributeGroups.Values
                If (controlAttributeGroup.GetAttribute("Type") = "Table") Or (controlAttributeGroup.GetAttribute("Type") = "Record") Then
                    Dim li As ListItem = New ListItem(controlAttributeGroup.GetAttribute("Name"), controlAttributeGroup.GetAttribute("Name"))
                    If Not recordListBox.Items.Contains(li) Then
                        If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("TableTable")) Then
                            If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")) Then
                                If Not recordListBox.Items.Contains(li) Then
                                    recordListBox.Items.Add(li)
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Fills recordListBox in the same order as ShowAvailableTableAndRecordControls. When
    ''' DisplayAllControls is False, all Record compositors are added. When it is True, Table,
    ''' Record and SearchFilter compositors are added. Item-template entries still appear only for a
    ''' button inside an item template.
    ''' </summary>
    Private Sub ShowAvailableRecordControls(ByVal recordsFromEventsTab As ArrayList, ByVal DisplayAllControls As Boolean, Optional ByVal addAdvancedItems As Boolean = True)
        recordListBox.Items.Clear()

        Dim x As Integer
        Dim controlAttributeGroup As ComponentAttributeGroup
        Dim controlHasSelectedIndex As Boolean = False

        If Not IsNothing(recordsFromEventsTab) Then
            If recordsFromEventsTab.Count > 0 Then
                For x = 0 To recordsFromEventsTab.Count - 1
                    Dim li As ListItem = New ListItem(CStr(recordsFromEventsTab(x)), CStr(recordsFromEventsTab(x)))
                    If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")) Then
                        If Not recordListBox.Items.Contains(li) Then
                            recordListBox.Items.Add(li)
                        End If
                    End If
                    If x = 0 Then
                        recordListBox.SelectedIndex = x
                        controlHasSelectedIndex = True
                    End If
                Next
            End If
        End If


        ' Get all Repeaters NoBound by events inside an "Re-populate listbox"

        If HashItemTemplateID.Count > 0 Then

            Dim itemTemplateInListBox As String
            For x = 0 To HashItemTemplateID.Count - 1
                itemTemplateInListBox = DirectCast(Me.HashItemTemplateID.Item(x), String)

                If Me.IsCurrentButtonInsideItemTemplate Then
                    Dim li = New ListItem(itemTemplateInListBox & CLICKED_ROW, itemTemplateInListBox)
                    If Not recordListBox.Items.Contains(li) Then
                        If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")) Then
                            If Not recordListBox.Items.Contains(li) Then
                                recordListBox.Items.Add(li)
                            End If
                        End If
                    End If
                End If
            Next
        End If

        For Each controlAttributeGroup In _componentDef.GetAttributeGroups.Values
            If Not DisplayAllControls Then
                ' Populate with all records
                If (controlAttributeGroup.GetAttribute("Type") = "Record") Then
                    Dim li As ListItem = New ListItem(controlAttributeGroup.GetAttribute("Name"), controlAttributeGroup.GetAttribute("Name"))
                    If Not recordListBox.Items.Contains(li) Then
                        If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")) Then
                            If Not recordListBox.Items.Contains(li) Then
                                recordListBox.Items.Add(li)
                            End If
                        End If
                    End If
                End If
            Else
                ' Populate with all tables, records and search filters
                If (controlAttributeGroup.GetAttribute("Type") = "Table") Or (controlAttributeGroup.GetAttribute("Type") = "Record") Or (controlAttributeGroup.GetAttribute("Type") = "SearchFilter") Then
                    Dim li As ListItem = New ListItem(controlAttributeGroup.GetAttribute("Name"), controlAttributeGroup.GetAttribute("Name"))
                    If Not recordListBox.Items.Contains(li) Then
                        If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("TableTable")) Then
                            If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("RecordRecord")) Then
                                If Not recordListBox.Items.Contains(li) Then
                                    recordListBox.Items.Add(li)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Depth-first search along first-child and next-sibling links for a node whose Text equals the
    ''' target exactly, case-sensitive. nodeFound is set ByRef so that a hit in the child subtree
    ''' returns before siblings are tried. Starting from a node also searches that node's following
    ''' siblings.
    ''' </summary>
    Private Function FindNode(ByVal targetNodeName As String, ByVal currentNode As BinderTreeNode, ByRef nodeFound As Boolean) As BinderTreeNode
        ' the starting node comes only if the pointer is pointing at some node, 
        ' if not try the other possibility
        If (currentNode Is Nothing) Then
            Return Nothing
        End If

        ' see if the current one is the node
        If Not currentNode Is Nothing Then
            If currentNode.Text.Equals(targetNodeName) Then
                nodeFound = True
                Return currentNode
            End If
        End If
        ' else try on the subtrees and/or siblings
        Dim rv As BinderTreeNode
        rv = FindNode(targetNodeName, CType(currentNode.FirstNode, BinderTreeNode), nodeFound)
        If (nodeFound) Then
            Return rv
        End If

        rv = FindNode(targetNodeName, CType(currentNode.NextNode, BinderTreeNode), nodeFound)
        Return rv
    End Function

    ''' <summary>
    ''' Fills recordListBox with the filter consumers and then with every CategoryFilter,
    ''' DateFilter, FieldFilter, RangeFilter and SearchFilter compositor. No name prefixes are
    ''' skipped here. DisableAppropriateRadioButtons calls it last and checks the list to enable
    ''' search.
    ''' </summary>
    Private Sub ShowAvailableFilterControls(ByVal filtersFromEventsTab As ArrayList)
        Dim x As Integer
        recordListBox.Items.Clear()
        Dim controlAttributeGroup As ComponentAttributeGroup
        Dim controlHasSelectedIndex As Boolean = False

        If Not IsNothing(filtersFromEventsTab) Then
            If filtersFromEventsTab.Count > 0 Then
                For x = 0 To filtersFromEventsTab.Count - 1
                    ' for backward compatibility copy the filters to the list
                    Dim li As ListItem = New ListItem(CStr(filtersFromEventsTab(x)), CStr(filtersFromEventsTab(x)))
                    If Not recordListBox.Items.Contains(li) Then
                        recordListBox.Items.Add(li)
                    End If
                    If x = 0 Then
                        recordListBox.SelectedIndex = x
                        controlHasSelectedIndex = True
                    End If
                Next

            End If
        End If

        For Each controlAttributeGroup In _componentDef.GetAttributeGroups.Values
            ' Populate with all filters in page
            If (controlAttributeGroup.GetAttribute("Type") = "CategoryFilter") Or (controlAttributeGroup.GetAttribute("Type") = "DateFilter") _
                Or (controlAttributeGroup.GetAttribute("Type") = "FieldFilter") Or (controlAttributeGroup.GetAttribute("Type") = "RangeFilter") _
                Or (controlAttributeGroup.GetAttribute("Type") = "SearchFilter") Then
                Dim li As ListItem = New ListItem(controlAttributeGroup.GetAttribute("Name"), controlAttributeGroup.GetAttribute("Name"))
                If Not recordListBox.Items.Contains(li) Then
                    recordListBox.Items.Add(li)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Limits table commands to the button's own container. If the compositor has an InsideControl
    ''' whose Type is Table or Record, only that control is listed. If that control has no Type, the
    ''' list stays empty. Otherwise every Table compositor is listed except names starting with
    ''' "TableTable". A compositor that does not exist leaves the list empty, which disables the
    ''' table commands.
    ''' </summary>
    Private Sub ShowAvailableParentTableControls(ByVal compositorName As String)
        tableListBox.Items.Clear()
        Dim controlAttributeGroup As ComponentAttributeGroup
        Dim controlHasSelectedIndex As Boolean = False

        ' don't display controls outside their proper table domain
        ' give the user the list of all tables that are getting updated
        ' by the command from this control
        If _componentDef.IsCompositorExisting(compositorName) Then
            Dim compNode As ComponentAttributeGroup = _componentDef.GetCompositor(compositorName, False)
            Dim gotTable As Boolean = False
            If compNode.IsAttributePresent("InsideControl") Then
                Dim parentControlName As String = compNode.GetAttribute("InsideControl")
                If _componentDef.GetCompositor(parentControlName, False).IsAttributePresent("Type") = False Then
                    Return
                End If
                If _componentDef.IsCompositorExisting(parentControlName) AndAlso _componentDef.GetCompositor(parentControlName, False).IsAttributePresent("Type") Then
                    If StringUtils.InvariantUCase(_componentDef.GetCompositor(parentControlName, False).GetAttribute("Type")).Equals(StringUtils.InvariantUCase("Table")) OrElse StringUtils.InvariantUCase(_componentDef.GetCompositor(parentControlName, False).GetAttribute("Type")).Equals(StringUtils.InvariantUCase("Record")) Then
                        gotTable = True
                        Dim li As ListItem = New ListItem(parentControlName, parentControlName)

                        If Not tableListBox.Items.Contains(li) Then
                            tableListBox.Items.Add(li)
                        End If
                    End If
                End If
            End If

            If Not gotTable Then
                For Each controlAttributeGroup In _componentDef.GetAttributeGroups.Values
                    ' Populate with all tables in page
                    If (controlAttributeGroup.GetAttribute("Type") = "Table") Then
                        Dim li As ListItem = New ListItem(controlAttributeGroup.GetAttribute("Name"), controlAttributeGroup.GetAttribute("Name"))

                        If Not tableListBox.Items.Contains(li) Then
                            If Not StringUtils.InvariantUCase(li.Value).StartsWith(StringUtils.InvariantUCase("TableTable")) Then
                                tableListBox.Items.Add(li)
                            End If
                        End If
                    End If
                Next
            End If
        End If

    End Sub

#End Region

#Region "Helpers"
    ''' <summary>
    ''' Only a plain "Button" gets the prefix. For example, "CommandName" becomes
    ''' "Button-CommandName" for a Button but stays "CommandName" for an ImageButton, LinkButton or
    ''' PushButton.
    ''' </summary>
    Private Function GetPropertyName(ByVal propName As String) As String
        If (ButtonType = "Button") Then
            Return BUTTON_PREFIX & propName
        End If
        Return propName
    End Function

    ''' <summary>
    ''' Searches only the page's own event bindings for ones produced by the given compositor, using
    ''' the same "Name.Event" prefix rule as RestoreButtonParameters. It removes one of them and
    ''' writes the list back. The save branches call it once the target has been moved into the
    ''' Consumers passthrough.
    ''' </summary>
    Friend Sub DeleteFromEventsTab(ByVal myCurrentCompositorName As String)
        Dim tmparraylist As ArrayList

        ' find the index of the consumer
        Dim layoutfile As String = CType(_componentDef.GetSelfAttribute("Layout"), String).ToString
        tmparraylist = CType(_componentDef.GetEventBindingsForSelf(), ArrayList)
        Dim consumerIndex As Integer = -1
        For Each pc As ProducerConsumerPair In tmparraylist


            Dim strProducer As String = pc.Producer
            Dim index As Integer = -1
            index = strProducer.IndexOf(".")
            If (index < 0) Then
                index = strProducer.Length
            End If
            Dim producerCFdfname As String = strProducer.Substring(0, index)
            If (producerCFdfname.Equals(myCurrentCompositorName)) Then

                ' IndexOf gives the first position holding an equal pair, and a later match
                ' overwrites the index. So at most one binding is removed per call.
                consumerIndex = tmparraylist.IndexOf(pc)

            End If
        Next

        If (consumerIndex >= 0) Then

            tmparraylist.RemoveAt(consumerIndex)
            'remove this consumer and get the events list
            _componentDef.setEventBindingsInSelf(tmparraylist)
            'save it back.
        End If

    End Sub

    ''' <summary>
    ''' Any exception from NamingPolicy turns into "". Callers then treat the ID as unknown instead
    ''' of failing.
    ''' </summary>
    Friend Function FetchComponentNameFromControlID(ByVal controlID As String) As String
        Dim componentName As String
        Try
            componentName = NamingPolicy.GetComponentNameFromControlId(controlID)
        Catch ex As Exception
            componentName = ""
        End Try
        Return componentName
    End Function

    Friend Function FetchControlIDFromComponentName(ByVal componentName As String) As String
        Return NamingPolicy.GetControlIdFromComponentName(componentName)
    End Function

    ''' <summary>
    ''' Walks up from the selected tree node, including that node, until TagType is "RECORD" in any
    ''' case. Returns Nothing when there is no such ancestor.
    ''' </summary>
    Friend Function GetParentRecordNode() As BinderTreeNode
        Dim recordNode As BinderTreeNode
        recordNode = CType(_binder.treeBinderMain.SelectedNode, BinderTreeNode)

        While (Not IsNothing(recordNode)) AndAlso (Not StringUtils.InvariantUCase(recordNode.TagType).Equals("RECORD"))
            recordNode = CType(recordNode.Parent, BinderTreeNode)
        End While

        Return recordNode
    End Function

    Friend Function GetParentTableNode() As BinderTreeNode
        Dim tableNode As BinderTreeNode
        tableNode = CType(_binder.treeBinderMain.SelectedNode, BinderTreeNode)

        While (Not IsNothing(tableNode)) AndAlso (Not StringUtils.InvariantUCase(tableNode.TagType).Equals("TABLE"))
            tableNode = CType(tableNode.Parent, BinderTreeNode)
        End While

        Return tableNode
    End Function

    ''' <summary>
    ''' Walks from the selected tree node to the tree root. The root is the starting point when
    ''' GetActualConsumerName searches for the current compositor.
    ''' </summary>
    Friend Function GetPageNode() As BinderTreeNode
        Dim pageNode As BinderTreeNode
        pageNode = CType(_binder.treeBinderMain.SelectedNode, BinderTreeNode)

        While (Not IsNothing(pageNode.Parent))
            pageNode = CType(pageNode.Parent, BinderTreeNode)
        End While

        Return pageNode
    End Function

    Friend Overrides Sub SaveBindings()

        ' Validity is reset to True first. Only the save branches that reject a selection set it
        ' to False, and any branch that assigns nothing leaves it True.
        Me.IsDataValid = True
        Me.mySaveBindings()

    End Sub

    ''' <summary>
    ''' Turns a parent token into a concrete control name. The current compositor is found by exact
    ''' name under the page root. If it is found, the nearest matching ancestor's Text is returned,
    ''' and "" if there is none. If it is not found, the token is kept for runtime resolution. The
    ''' "parent" token with no Table or Record ancestor becomes "page". Any other string is returned
    ''' unchanged. Example: a button under an OrdersTable node with "parent:table" gives
    ''' "OrdersTable".
    ''' </summary>
    Private Function GetActualConsumerName(ByVal currentConsumer As String) As String

        Dim parentNode As BinderTreeNode
        Dim currentSelectedNode As BinderTreeNode
        Dim isItFound As Boolean = False
        currentSelectedNode = FindNode(_currentCompositorName, Me.GetPageNode(), isItFound)
        parentNode = Nothing

        If StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(PARENT_RECORD)) Then

            If (isItFound) Then
                parentNode = Me.FindParentRecordNode(currentSelectedNode)

            Else
                ' when the parent:record(advanced) is selected, need to keep it as "Parent Record(advanced)" in the event. Then it could work in run mode. 
                ' in the runtime code, parent:record(advanced) is resolved to the parent record of control.
                Return currentConsumer
            End If

        ElseIf StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(PARENT_TABLE)) Then

            If (isItFound) Then
                ' Find the name of the parent of the control
                parentNode = Me.FindParentTableNode(currentSelectedNode)
            Else
                ' when the parent:table(advanced) is selected, need to keep it as "Parent Table(advanced)" in the event. Then it could work in run mode. 
                ' in the runtime code, parent:table(advanced) is resolved to the parent table of control.
                Return currentConsumer
            End If

        ElseIf StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(PARENT_CONTROL)) Then

            If (isItFound) Then
                parentNode = Me.FindParentControlNode(currentSelectedNode)
                If IsNothing(parentNode) Then
                    ' this means that the current control is thrown in the self created new table/record.
                    ' set the consumer to be parent page instead of no parent, as default behavior when create new table/record
                    Return PARENT_PAGE
                End If
            Else
                ' when the parent(basic) is selected, need to keep it as "Parent" in the event. Then it could work in run mode. 
                ' in the runtime code, parent(basic) is resolved to the parent table or parent record of control.
                Return currentConsumer
            End If

        Else
            Return currentConsumer
        End If

        If Not IsNothing(parentNode) Then
            Return parentNode.Text
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Order of writes: causes-validation always, then clean-up on the parent control, then command
    ''' name and consumers for the checked radio button, then RowDisplayAction clean-up. The
    ''' redirect passthroughs are written only if validity survived.
    ''' </summary>
    Friend Sub mySaveBindings()


        ' Save the Caused Validation virtual attribute

        _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CAUSESVALIDATION), CStr(cbxCausesValidation.Checked), True)

        Dim insideControl As String
        insideControl = _currentBindingControl.GetAttribute("InsideControl")
        ' The property is removed from the compositor of the containing control, not from the
        ' button. It is removed on every save, whatever command is chosen.
        If Not IsNothing(insideControl) AndAlso insideControl <> "" Then
            ' remove the collapseSecondRowOnPageLoad property
            _currentBindingControl.ComponentDef.GetCompositor(insideControl, False).RemoveProperty(GetPropertyName(PASSTHROUGH_COLLAPSESECONDROWONPAGELOAD), CBool(Boolean.TrueString))
        End If

        '****************************************************************************************
        ' Save the controls in events tab
        '****************************************************************************************
        If rbtnCustom.Checked Then

            ' Custom writes only the command name. Consumers and the event bindings are left as
            ' they are.
            _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), CUSTOM_COMMAND, True)
            Me.IsDataValid = True

        Else

            Select Case True

                Case rbtnAddRecordToTable.Checked 'add record into table

                    ' table list should not be empty
                    If tableListBox.SelectedIndex >= 0 Then
                        Dim currentConsumer As String
                        ' Rules shared by the table-based commands: the separator is refused. The
                        ' parent-table entry is saved through GetActualConsumerName. Any other
                        ' table name is converted to a control ID through NamingPolicy, and the
                        ' button's own event binding is removed, so the target is kept only in
                        ' Consumers.
                        If Not CType(tableListBox.SelectedItem, ListItem).Value.Equals(ADVANCED_SEPERATOR) Then	'  not the blue line -----so save the value
                            currentConsumer = CType(tableListBox.SelectedItem, ListItem).Value

                            If StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(PARENT_TABLE)) OrElse StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(listBoxItemParentTableValue)) Then
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), ADDRECORDTOTABLE_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_TABLE), True)
                            Else

                                Dim objcFDFname As String
                                'change component name to component ID before save it into PASSTHROUGH_CONSUMERS
                                objcFDFname = Me.FetchControlIDFromComponentName(currentConsumer)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), ADDRECORDTOTABLE_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), objcFDFname, True)

                                ' delete the entry from the event tab
                                DeleteFromEventsTab(_currentCompositorName)
                            End If
                            Me.IsDataValid = True
                        Else
                            Me.IsDataValid = False
                            MessageBox.Show("""Invalid Table control"" is selected, select different table control.", """Invalid Table control""", MessageBoxButtons.OK)
                        End If
                    Else
                        Me.IsDataValid = False
                        MessageBox.Show("""Table control"" is ignored, no value selected.", """Table control"" ignored", MessageBoxButtons.OK)
                    End If

                Case rbtnDeleteRecordFromTable.Checked	'Add DeleteRecordFromTable Action

                    If tableListBox.SelectedIndex >= 0 Then
                        Dim strCurrentConsumer As String
                        If Not CType(tableListBox.SelectedItem, ListItem).Value.Equals(ADVANCED_SEPERATOR) Then
                            ' Check if non blue line is selected; -----so save the value
                            strCurrentConsumer = CType(tableListBox.SelectedItem, ListItem).Value

                            If StringUtils.InvariantUCase(strCurrentConsumer).Equals(StringUtils.InvariantUCase(PARENT_TABLE)) OrElse StringUtils.InvariantUCase(strCurrentConsumer).Equals(StringUtils.InvariantUCase(listBoxItemParentTableValue)) Then

                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), DELETE_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_TABLE), True)
                            Else
                                Dim objectName As String
                                'change component name to component ID before save it into PASSTHROUGH_CONSUMERS
                                objectName = Me.FetchControlIDFromComponentName(strCurrentConsumer)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), DELETE_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), objectName, True)
                                ' delete the entry from the event tab
                                DeleteFromEventsTab(_currentCompositorName)
                            End If
                            Me.IsDataValid = True
                        Else
                            Me.IsDataValid = False
                            MessageBox.Show("""Invalid Table control"" is selected, select different table control.", """Invalid Table control""", MessageBoxButtons.OK)
                        End If
                    Else
                        Me.IsDataValid = False
                        MessageBox.Show("""Table control"" is ignored, no value selected.", """Table control"" ignored", MessageBoxButtons.OK)
                    End If

                ' No validity change here. An unchecked sub-option group saves PreviousPage, and
                ' the containing control, when present, becomes the consumer.
                Case rbtnPagination.Checked
                    Dim wizardPaginationType As String = ""
                    If rbtnPaginationFirstPage.Checked Then
                        wizardPaginationType = PAGINATION_FIRSTPAGE
                    ElseIf rbtnPaginationLastPage.Checked Then
                        wizardPaginationType = PAGINATION_LASTPAGE
                    ElseIf rbtnPaginationNextPage.Checked Then
                        wizardPaginationType = PAGINATION_NEXTPAGE
                    ElseIf rbtnPaginationPageSize.Checked Then
                        wizardPaginationType = PAGINATION_PAGESIZE
                    Else
                        wizardPaginationType = PAGINATION_PREVIOUSPAGE
                    End If

                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), wizardPaginationType, True)

                    If insideControl <> "" Then
                        _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), insideControl, True)
                    End If

                ' The parent-record entry is resolved by GetActualConsumerName. An item-template
                ' ID is stored as it is, and a compositor name is stored as its control ID. A
                ' value that is neither leaves controlObjectID as Nothing, and that is what gets
                ' written.
                Case rbtnDeleteRecord.Checked 'Delete current record

                    If recordListBox.SelectedIndex >= 0 Then
                        Dim strCurrentConsumer As String
                        If Not CType(recordListBox.SelectedItem, ListItem).Value.Equals(ADVANCED_SEPERATOR) Then
                            strCurrentConsumer = CType(recordListBox.SelectedItem, ListItem).Value

                            If StringUtils.InvariantUCase(strCurrentConsumer).Equals(StringUtils.InvariantUCase(PARENT_RECORD)) OrElse StringUtils.InvariantUCase(strCurrentConsumer).Equals(StringUtils.InvariantUCase(listBoxItemParentRecordValue)) Then
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), DELETE_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_RECORD), True)
                            Else
                                Dim controlObjectID As String = Nothing

                                'change compname to comp ID before saving it into PASSTHROUGH_CONSUMERS
                                If Me.DetermineRecordControlTypeWithName(strCurrentConsumer).Equals("ITEMTEMPLATE") Then
                                    ' save the itemTemplateID as is 
                                    controlObjectID = strCurrentConsumer
                                ElseIf Me.DetermineRecordControlTypeWithName(strCurrentConsumer).Equals("CompositorType") Then
                                    ' save the control ID for the recordControlID of type CompositorType
                                    controlObjectID = Me.FetchControlIDFromComponentName(strCurrentConsumer)
                                End If
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), DELETE_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), controlObjectID, True)

                                ' delete the entry from the event tab
                                DeleteFromEventsTab(_currentCompositorName)
                            End If
                            Me.IsDataValid = True
                        Else
                            Me.IsDataValid = False
                            MessageBox.Show("""Invalid Record control"" is selected, select different record control.", """Invalid Record control""", MessageBoxButtons.OK)
                        End If
                    Else
                        Me.IsDataValid = False
                        MessageBox.Show("""Record control"" is ignored, no value selected.", """Record control"" ignored", MessageBoxButtons.OK)

                    End If

                ' Same save pattern as add-record. Only the command name differs, and the same
                ' applies to the report, Word report and Excel export branches below.
                Case rbtnExportDataFromTable.Checked  'Export data from Table
                    If tableListBox.SelectedIndex >= 0 Then
                        Dim currentConsumer As String
                        If Not CType(tableListBox.SelectedItem, ListItem).Value.Equals(ADVANCED_SEPERATOR) Then	'  not the blue line ----- so save the value
                            currentConsumer = CType(tableListBox.SelectedItem, ListItem).Value

                            If StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(PARENT_TABLE)) OrElse StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(listBoxItemParentTableValue)) Then
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), EXPORTDATA_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_TABLE), True)
                            Else

                                Dim objcFDFname As String
                                'change component name to component ID before save it into PASSTHROUGH_CONSUMERS
                                objcFDFname = Me.FetchControlIDFromComponentName(currentConsumer)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), EXPORTDATA_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), objcFDFname, True)

                                ' delete the entry from the event tab
                                DeleteFromEventsTab(_currentCompositorName)
                            End If

                            Me.IsDataValid = True
                        Else
                            Me.IsDataValid = False
                            MessageBox.Show("""Invalid Table control"" is selected, select different table control.", """Invalid Table control""", MessageBoxButtons.OK)
                        End If
                    Else
                        Me.IsDataValid = False
                        MessageBox.Show("""Table control"" is ignored, no value selected.", """Table control"" ignored", MessageBoxButtons.OK)
                    End If

                Case rbtnReportDataFromTable.Checked  'Report data from Table
                    If tableListBox.SelectedIndex >= 0 Then
                        Dim strCurrentConsumer As String
                        If Not CType(tableListBox.SelectedItem, ListItem).Value.Equals(ADVANCED_SEPERATOR) Then	'  not the blue line----- so save the value
                            strCurrentConsumer = CType(tableListBox.SelectedItem, ListItem).Value

                            If StringUtils.InvariantUCase(strCurrentConsumer).Equals(StringUtils.InvariantUCase(PARENT_TABLE)) OrElse StringUtils.InvariantUCase(strCurrentConsumer).Equals(StringUtils.InvariantUCase(listBoxItemParentTableValue)) Then
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), REPORTDATA_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_TABLE), True)
                            Else

                                Dim cFDFObjName As String
                                'change component name to component ID before save it into PASSTHROUGH_CONSUMERS
                                cFDFObjName = Me.FetchControlIDFromComponentName(strCurrentConsumer)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), REPORTDATA_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), cFDFObjName, True)

                                ' delete the entry from the event tab
                                DeleteFromEventsTab(_currentCompositorName)

                            End If

                            Me.IsDataValid = True
                        Else
                            Me.IsDataValid = False
                            MessageBox.Show("""Invalid Table control"" is selected, select different table control.", """Invalid Table control""", MessageBoxButtons.OK)
                        End If
                    Else
                        Me.IsDataValid = False
                        MessageBox.Show("""Table control"" is ignored, no value selected.", """Table control"" ignored", MessageBoxButtons.OK)
                    End If

                Case rbtnWordReportFromTable.Checked  'WordReport data from Table
                    If tableListBox.SelectedIndex >= 0 Then
                        Dim strCurrentConsumer As String
                        If Not CType(tableListBox.SelectedItem, ListItem).Value.Equals(ADVANCED_SEPERATOR) Then	'  not the blue line----- so save the value
                            strCurrentConsumer = CType(tableListBox.SelectedItem, ListItem).Value

                            If StringUtils.InvariantUCase(strCurrentConsumer).Equals(StringUtils.InvariantUCase(PARENT_TABLE)) OrElse StringUtils.InvariantUCase(strCurrentConsumer).Equals(StringUtils.InvariantUCase(listBoxItemParentTableValue)) Then
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), WORDREPORT_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_TABLE), True)
                            Else

                                Dim cFDFObjName As String
                                'change component name to component ID before save it into PASSTHROUGH_CONSUMERS
                                cFDFObjName = Me.FetchControlIDFromComponentName(strCurrentConsumer)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), WORDREPORT_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), cFDFObjName, True)

                                ' delete the entry from the event tab
                                DeleteFromEventsTab(_currentCompositorName)

                            End If

                            Me.IsDataValid = True
                        Else
                            Me.IsDataValid = False
                            MessageBox.Show("""Invalid Table control"" is selected, select different table control.", """Invalid Table control""", MessageBoxButtons.OK)
                        End If
                    Else
                        Me.IsDataValid = False
                        MessageBox.Show("""Table control"" is ignored, no value selected.", """Table control"" ignored", MessageBoxButtons.OK)
                    End If

                Case rbtnExportDataExcelFromTable.Checked  'Export data from Table
                    If tableListBox.SelectedIndex >= 0 Then
                        Dim currentConsumer As String
                        If Not CType(tableListBox.SelectedItem, ListItem).Value.Equals(ADVANCED_SEPERATOR) Then	'  not the blue line ----- so save the value
                            currentConsumer = CType(tableListBox.SelectedItem, ListItem).Value

                            If StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(PARENT_TABLE)) OrElse StringUtils.InvariantUCase(currentConsumer).Equals(StringUtils.InvariantUCase(listBoxItemParentTableValue)) Then
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), EXPORTDATAEXCEL_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_TABLE), True)
                            Else

                                Dim objcFDFname As String
                                'change component name to component ID before save it into PASSTHROUGH_CONSUMERS
                                objcFDFname = Me.FetchControlIDFromComponentName(currentConsumer)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), EXPORTDATAEXCEL_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), objcFDFname, True)

                                ' delete the entry from the event tab
                                DeleteFromEventsTab(_currentCompositorName)
                            End If

                            Me.IsDataValid = True
                        Else
                            Me.IsDataValid = False
                            MessageBox.Show("""Invalid Table control"" is selected, select different table control.", """Invalid Table control""", MessageBoxButtons.OK)
                        End If
                    Else
                        Me.IsDataValid = False
                        MessageBox.Show("""Table control"" is ignored, no value selected.", """Table control"" ignored", MessageBoxButtons.OK)
                    End If

                ' Log-out, redirect, refresh and import all target the whole page, so their
                ' consumer is always "page".
                Case rbtnLogOut.Checked
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), LOGOUT_COMMAND, True)
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), PARENT_PAGE, True)
                    Me.IsDataValid = True

                Case rbtnUpdatePanels.Checked
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), UPDATEPANELS_COMMAND, True)
                    Me.IsDataValid = True

                Case rbtnExpandCollapseRow.Checked
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), EXPANDCOLLAPSEROW_COMMAND, True)

                    ' A default row action is written only when none exists. The name has no
                    ' button prefix, matching the RemovePassthrough call after the Select.
                    If _currentBindingControl.GetPassthrough("RowDisplayAction").Equals("") Then
                        _currentBindingControl.SetPassthrough("RowDisplayAction", "ExpandSelectedRow", True)
                    End If
                    Me.IsDataValid = True

                Case rbtnLogOut.Checked
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), LOGOUT_COMMAND, True)
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), PARENT_PAGE, True)
                    Me.IsDataValid = True

                Case rbtnRedirect.Checked
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), REDIRECT_COMMAND, True)
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), PARENT_PAGE, True)
                    Me.IsDataValid = True

                ' For import, the go-to entry's URL is recovered by removing the AFC_GOTO_TEXT
                ' prefix from its text, and stored as RedirectURL. Any exception while doing this
                ' is ignored, so the command is still saved.
                Case rbtnImportData.Checked 'Import Data selected
                    'Save Import Function
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), IMPORTDATA_COMMAND, True)
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), PARENT_PAGE, True)

                    Dim item As ListItem
                    Try
                        ' Set redirect URL from action after command list 
                        ' assume only 1 item in this list
                        If Not lstbxActionAfterCommand.Items Is Nothing Then
                            For Each item In lstbxActionAfterCommand.Items
                                If item.Value = AFC_GOTO Then
                                    Dim url As String
                                    url = item.Text.Replace(AFC_GOTO_TEXT, "")
                                    If url.Trim() <> "" Then

                                        _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL), url, True)

                                    End If
                                End If
                            Next
                        End If
                    Catch ex As Exception
                    End Try

                    Me.IsDataValid = True

                Case rbtnRefreshData.Checked
                    'Refresh Page  
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), RESETDATA_COMMAND, True)
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), PARENT_PAGE, True)
                    Me.IsDataValid = True

                Case rbtnSearch.Checked    'Search and Filter (apply filter)
                    ' Unlike the other table commands, the table name is stored as it is, not
                    ' converted to a control ID. With nothing selected, nothing is written and
                    ' validity stays True.
                    If Not tableListBox.SelectedIndex < 0 Then
                        Dim tableName As String = ""
                        tableName = CType(tableListBox.SelectedItem, ListItem).Value
                        _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), SEARCH_COMMAND, True)
                        _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), tableName, True)
                        Me.IsDataValid = True
                    End If

                Case rbtnResetFilters.Checked 'Reset Filters (Reset filters)
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), RESETFILTERS_COMMAND, True)
                    ' The parent table is preferred. The parent record is used only when no table
                    ' name results.
                    If (GetActualConsumerName(PARENT_TABLE).Trim() <> "") Then
                        _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), GetActualConsumerName(PARENT_TABLE), True)
                    Else
                        _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), GetActualConsumerName(PARENT_RECORD), True)
                    End If
                    Me.IsDataValid = True

                Case rbtnSaveData.Checked 'Save Data in Page
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), SAVEDATA_COMMAND, True)
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), PARENT_PAGE, True)
                    ' Save-in-page also sets RedirectArgument to "UpdateData". The redirect step
                    ' below may remove it again, depending on the chosen action.
                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_ARGS), SAVEDATA_COMMAND, True)
                    Me.IsDataValid = True

                Case rbtnSaveDataTableAndRecord.Checked 'Save data on table or record

                    ' The record list may hold tables as well as records. Parent tokens are
                    ' resolved as in the other branches. Unlike delete, this branch leaves the
                    ' event bindings in place. When nothing is selected, focus moves to the list
                    ' so the user can choose.
                    If Not IsNothing(recordListBox.SelectedItem) Then
                        Dim recordControl As String
                        If Not CType(recordListBox.SelectedItem, ListItem).Value.Equals(ADVANCED_SEPERATOR) Then
                            recordControl = CType(recordListBox.SelectedItem, ListItem).Value

                            If StringUtils.InvariantUCase(recordControl).Equals(StringUtils.InvariantUCase(PARENT_RECORD)) OrElse StringUtils.InvariantUCase(recordControl).Equals(StringUtils.InvariantUCase(listBoxItemParentRecordValue)) Then

                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), SAVEDATATABLEANDRECORD_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_RECORD), True)

                            ElseIf StringUtils.InvariantUCase(recordControl).Equals(StringUtils.InvariantUCase(PARENT_TABLE)) OrElse StringUtils.InvariantUCase(recordControl).Equals(StringUtils.InvariantUCase(listBoxItemParentTableValue)) Then

                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), SAVEDATATABLEANDRECORD_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), Me.GetActualConsumerName(PARENT_TABLE), True)

                            Else
                                Dim objectID As String = Nothing
                                If StringUtils.InvariantUCase(Me.DetermineRecordControlTypeWithName(recordControl)).Equals(StringUtils.InvariantUCase("ITEMTEMPLATE")) Then
                                    objectID = recordControl
                                ElseIf StringUtils.InvariantUCase(Me.DetermineRecordControlTypeWithName(recordControl)).Equals(StringUtils.InvariantUCase("CompositorType")) Then
                                    objectID = Me.FetchControlIDFromComponentName(recordControl)
                                End If
                                'change compname to comp ID before saving it into PASSTHROUGH_CONSUMERS
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_COMMANDNAME), SAVEDATATABLEANDRECORD_COMMAND, True)
                                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_CONSUMERS), objectID, True)

                            End If
                            Me.IsDataValid = True
                        Else
                            Me.IsDataValid = False
                            MessageBox.Show("""Invalid control"" is selected, select different control.", """Invalid control""", MessageBoxButtons.OK)
                        End If
                    Else
                        Me.IsDataValid = False
                        MessageBox.Show("""Control"" is ignored, no value selected from control list.", """Control"" ignored", MessageBoxButtons.OK)
                        ' Active the control list
                        recordListBox.Focus()
                    End If
            End Select
        End If

        If Not rbtnExpandCollapseRow.Checked Then
            ' The row-display setting belongs only to expand/collapse, so it is removed whenever
            ' another command is saved.
            _currentBindingControl.RemovePassthrough("RowDisplayAction")
        End If

        '****************************************************************************************
        ' Save tab "Go to page" 
        '****************************************************************************************

        ' if actionAfterCommand is false then don't save.
        ' May appear in panel but no custom
        ' property is saved.

        If IsDataValid Then

            ' The list Values are checked in fixed precedence: Stay, then GoBack,
            ' GoBackAndRefresh, Close and GoTo. Example: [GoBackAndRefresh, SendEmail1] writes
            ' RedirectURL "Back" and RedirectArgument "UpdateData". GoTo writes nothing here,
            ' because its URL was stored when the action was added.
            Dim afcArrayList As New ArrayList
            For Each item As ListItem In lstbxActionAfterCommand.Items
                afcArrayList.Add(item.Value)
            Next

            ' Generate redirect and send email tags with passthrough data
            If afcArrayList.Contains(AFC_STAY) Then
                ' reset everything first
                _currentBindingControl.RemovePassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL))
                _currentBindingControl.RemovePassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_ARGS))
            ElseIf afcArrayList.Contains(AFC_GOBACK) Then
                ' Go back and don't fresh the page
                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL), PASSTHROUGH_BACK, True)
                _currentBindingControl.RemovePassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_ARGS))
            ElseIf afcArrayList.Contains(AFC_GOBACKREFRESH) Then
                ' Refresh data in the page
                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL), PASSTHROUGH_BACK, True)
                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_ARGS), SAVEDATA_COMMAND, True)
            ElseIf afcArrayList.Contains(PASSTHROUGH_CLOSE) Then
                _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL), PASSTHROUGH_CLOSE, True)
                _currentBindingControl.RemovePassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_ARGS))
            ElseIf afcArrayList.Contains(AFC_GOTO) Then
            Else
                ' Do nothing
            End If

        End If

    End Sub

    ''' <summary>
    ''' When the binder reports a display-style change, the button type is re-derived from the new
    ''' control style. Later GetPropertyName calls use it, so the button prefix can appear or
    ''' disappear.
    ''' </summary>
    Friend Sub ParentsDisplayStyleChanged(ByVal sender As Object, ByVal e As BinderTreeNodeArgs) Handles _binder.ComponentDisplayStyleChanged
        If (TypeOf (_currentBindingControl) Is FieldValueBinder) Then
            Dim btnControl As FieldValueStyleBinder = CType(_currentBindingControl, FieldValueStyleBinder)
            Select Case True

                Case btnControl.ControlStyle = FieldValueStyleBinder.controlStyles.DSImageButton
                    ButtonType = "ImageButton"
                Case btnControl.ControlStyle = FieldValueStyleBinder.controlStyles.DSLinkButton
                    ButtonType = "LinkButton"
                Case btnControl.ControlStyle = FieldValueStyleBinder.controlStyles.DSPushButton
                    ButtonType = "PushButton"
            End Select

        End If
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Opens the help topic for the command group. The topic key is fixed.
    ''' </summary>
    Private Sub pbxButtonActionHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxButtonActionHelp.Click
        HelpMenuHandler.ShowHelp(Me, "ButtonCommand")
    End Sub

    Private Sub pbxGoToPageHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbxGoToPageHelp.Click
        HelpMenuHandler.ShowHelp(Me, "ActionAfterCommand")
    End Sub

    ''' <summary>
    ''' Each radio-button handler sets the same group of controls: causes-validation check box,
    ''' table list and label, record list and label, custom-command note and pagination panel.
    ''' Handlers for table commands also refill tableListBox, which clears its selection, so restore
    ''' code selects the consumer after calling them.
    ''' </summary>
    Private Sub rbtnAddRecordToTable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnAddRecordToTable.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = True
        lblTableControl.Enabled = True
        lblTableControl.Text = DEFAULT_STRING_TABLE_CONTROL_LABEL
        tableListBox.Visible = True
        tableListBox.Enabled = True
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        ShowAvailableParentTableControls(_currentCompositorName)
        pnlPagination.Visible = False
    End Sub

    Private Sub rbtnDeleteRecordFromTable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnDeleteRecordFromTable.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = True
        lblTableControl.Enabled = True
        lblTableControl.Text = DEFAULT_STRING_TABLE_CONTROL_LABEL
        tableListBox.Visible = True
        tableListBox.Enabled = True
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        ShowAvailableParentTableControls(_currentCompositorName)
        pnlPagination.Visible = False
    End Sub

    ''' <summary>
    ''' Delete-record shows only the record list, filled with record consumers and all Record
    ''' compositors, plus item templates when the button is inside one.
    ''' </summary>
    Private Sub rbtnDeleteRecord_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnDeleteRecord.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = True
        lblRecordControl.Enabled = True
        lblRecordControl.Text = DEFAULT_STRING_RECORD_CONTROL_LABEL
        recordListBox.Visible = True
        recordListBox.Enabled = True
        recordListBox.SelectionMode = SelectionMode.One
        ShowAvailableRecordControls(consumerRecord, False)
        pnlPagination.Visible = False
    End Sub

    ''' <summary>
    ''' One handler serves all four export and report radio buttons, because they all need the same
    ''' table list.
    ''' </summary>
    Private Sub AllKindOfExportFromTable_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnExportDataFromTable.Click, rbtnReportDataFromTable.Click, rbtnWordReportFromTable.Click, rbtnExportDataExcelFromTable.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = True
        lblTableControl.Enabled = True
        lblTableControl.Text = DEFAULT_STRING_TABLE_CONTROL_LABEL
        tableListBox.Visible = True
        tableListBox.Enabled = True
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        ShowAvailableParentTableControls(_currentCompositorName)
        pnlPagination.Visible = False
    End Sub

    ''' <summary>
    ''' Handles log-out and update-panels clicks. Log-out clicks also reach the two handlers below,
    ''' and all of them hide the same controls.
    ''' </summary>
    Private Sub rbtnLogOut_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnLogOut.Click, rbtnUpdatePanels.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        pnlPagination.Visible = False
    End Sub

    Private Sub rbtnExpandCollapseAltRow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnExpandCollapseRow.Click, rbtnLogOut.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        pnlPagination.Visible = False
    End Sub

    Private Sub rbtnUpdateRelatedPanel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnUpdatePanels.Click, rbtnLogOut.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        pnlPagination.Visible = False
    End Sub

    ''' <summary>
    ''' Redirect needs no list. The destination is set through the action-after-command list.
    ''' </summary>
    Private Sub rbtnRedirect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnRedirect.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        pnlPagination.Visible = False
    End Sub

    ''' <summary>
    ''' The redirect-URL binder opens this panel on the Redirect action, as a click on it does.
    ''' </summary>
    Friend Sub RedirectURLClick()
        rbtnRedirect.Checked = True
        rbtnRedirect_Click(rbtnRedirect, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The send-email binder opens this panel on its e-mails, which are actions after the command:
    ''' only that list and its buttons show.
    ''' </summary>
    Friend Sub SendEmailActionClick()
        ' Hides the command group, so only the action-after-command list and its buttons remain
        ' visible.
        gbxButtonAction.Visible = False
    End Sub

    Private Sub rbtnRefreshData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnRefreshData.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        pnlPagination.Visible = False
    End Sub

    ''' <summary>
    ''' Search shows the table list. It hides the list and its label again when the page has no
    ''' table to filter.
    ''' </summary>
    Private Sub rbtnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnSearch.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = True
        lblTableControl.Enabled = True
        lblTableControl.Text = DEFAULT_STRING_TABLE_CONTROL_LABEL
        tableListBox.SelectionMode = SelectionMode.One
        tableListBox.Visible = True
        tableListBox.Enabled = True
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        lblRecordControl.Text = "Select filter control(s)"
        recordListBox.Visible = False
        recordListBox.Enabled = False

        ShowAvailableParentTableControls(_currentCompositorName)
        ' if there are no tables in the page hide the table list
        If tableListBox.Items.Count <= 0 Then
            tableListBox.Visible = False
            tableListBox.Enabled = False
            lblTableControl.Visible = False
        End If
        pnlPagination.Visible = False
    End Sub

    ''' <summary>
    ''' Save-in-page is one of the commands that shows the causes-validation check box.
    ''' </summary>
    Private Sub rbtnSaveData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnSaveData.Click
        cbxCausesValidation.Visible = True
        cbxCausesValidation.Enabled = True
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        pnlPagination.Visible = False
    End Sub

    ''' <summary>
    ''' Also wired to the expand/collapse-row click. It shows the custom-command note, with the
    ''' placeholder replaced by the compositor name.
    ''' </summary>
    Private Sub rbtnCustom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnCustom.Click, rbtnExpandCollapseRow.Click

        pnlPagination.Visible = False

        cbxCausesValidation.Visible = True
        cbxCausesValidation.Enabled = True
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        lblRecordControl.Text = "Select a control"
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = True
        Dim i As Integer
        i = StringUtils.InvariantUCase(lblCustomCmdInfo.Text).IndexOf(StringUtils.InvariantUCase(btnParameterSubstitution))
        If (i >= 0) Then
            lblCustomCmdInfo.Text = lblCustomCmdInfo.Text.Replace(btnParameterSubstitution, _currentBindingControl.CurrentCompositorName)
        End If
        pnlPagination.Visible = False
    End Sub

    Private Sub rbtnResetFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbtnResetFilters.Click
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One

        pnlPagination.Visible = False

    End Sub

    ''' <summary>
    ''' The record list is filled from the table consumers followed by the record consumers, each
    ''' kept once, then extended by ShowAvailableTableAndRecordControls.
    ''' </summary>
    Private Sub rbtnSaveDataTableAndRecord_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnSaveDataTableAndRecord.Click
        cbxCausesValidation.Visible = True
        cbxCausesValidation.Enabled = True
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = True
        lblRecordControl.Enabled = True
        lblRecordControl.Text = "Select a table or record control"
        recordListBox.Visible = True
        recordListBox.Enabled = True
        recordListBox.SelectionMode = SelectionMode.One
        Dim i As Integer
        Dim tmp As New ArrayList
        ' Add arrays as per category
        If Not (consumerTable Is Nothing) Then
            For i = 0 To consumerTable.Count - 1
                If tmp.Contains(consumerTable(i)) = False Then
                    tmp.Add(consumerTable(i))
                End If
            Next
        End If
        If Not (consumerRecord Is Nothing) Then
            For i = 0 To consumerRecord.Count - 1
                If tmp.Contains(consumerRecord(i)) = False Then
                    tmp.Add(consumerRecord(i))
                End If
            Next
        End If
        ShowAvailableTableAndRecordControls(tmp)
        pnlPagination.Visible = False

    End Sub

    ''' <summary>
    ''' Pagination shows only its sub-option panel. The consumer is taken from the containing
    ''' control when saved.
    ''' </summary>
    Private Sub rbtnPagination_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnPagination.Click
        pnlPagination.Visible = True
        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        tableListBox.SelectionMode = SelectionMode.One
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        recordListBox.SelectionMode = SelectionMode.One
    End Sub

    ''' <summary>
    ''' When no redirect is stored yet, a default is built from the Table attribute of the
    ''' containing control. The result is SelectFileToImportRedirectURL plus "?TableName=" and
    ''' NamingPolicy's class name for that table. Any URL found replaces the whole action list with
    ''' a single go-to entry.
    ''' </summary>
    Private Sub rbtnImportData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles rbtnImportData.Click

        cbxCausesValidation.Visible = False
        cbxCausesValidation.Enabled = False
        lblTableControl.Visible = False
        lblTableControl.Enabled = False
        tableListBox.Visible = False
        tableListBox.Enabled = False
        lblCustomCmdInfo.Visible = False
        lblRecordControl.Visible = False
        lblRecordControl.Enabled = False
        recordListBox.Visible = False
        recordListBox.Enabled = False
        pnlPagination.Visible = False

        Dim url As String
        ' automatically populate action after command to the wizard for import data.
        ' infer the table name to import

        url = _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL))
        If url.Trim() = "" Then
            If _componentDef.IsCompositorExisting(Me._currentCompositorName) Then
                Dim importComp As ComponentAttributeGroup
                importComp = _componentDef.GetCompositor(Me._currentCompositorName)
                If importComp.IsAttributePresent("InsideControl") Then
                    Dim controlName As String
                    controlName = importComp.GetAttribute("InsideControl")
                    If _componentDef.GetCompositor(controlName).IsAttributePresent("Table") Then
                        Dim tableName As String
                        tableName = _componentDef.GetCompositor(controlName).GetAttribute("Table")

                        url = SelectFileToImportRedirectURL + "?TableName=" + NamingPolicy.GetClassName(tableName)
                    End If
                End If

            End If
        End If

        If url.Trim() <> "" Then
            lstbxActionAfterCommand.Items.Clear()
            Dim li As ListItem
            li = New ListItem()
            li.Text = AFC_GOTO_TEXT + url
            li.Value = AFC_GOTO
            lstbxActionAfterCommand.Items.Add(li)
        End If
    End Sub

    ''' <summary>
    ''' For import, an inferred URL that is not yet stored is written first, so the wizard opens on
    ''' the current redirect. Exceptions there are ignored. The wizard runs in add mode, and
    ''' RestoreButtonParameters then rebuilds the list from what the wizard stored.
    ''' </summary>
    Private Sub btnActionAfterCommandWizard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddActionAfterCommand.Click
        Try
            If rbtnImportData.Checked Then
                ' automatically populate action after command to the wizard for import data.
                If Not _currentBindingControl.CurrentCompositor.IsPropertyExists(PASSTHROUGH_REDIRECT_URL) Then
                    Dim item As ListItem
                    Dim url As String
                    If Not lstbxActionAfterCommand.Items Is Nothing Then
                        For Each item In lstbxActionAfterCommand.Items
                            If item.Value = AFC_GOTO Then
                                url = item.Text.Replace(AFC_GOTO_TEXT, "")
                                If url.Trim() <> "" Then
                                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL), url, True)
                                End If
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
        ActionAfterCommandWizardDialog.InvokeActionAfterCommandWizard(_currentBindingControl, Me.ButtonType, "MODE_ADD", Nothing)
        RestoreButtonParameters()
    End Sub

    ''' <summary>
    ''' Same import pre-step as the add button. The wizard then edits the selected entry, whose
    ''' Value tells it whether the redirect or a particular SendEmailN is being edited.
    ''' </summary>
    Private Sub btnEditActionAfterCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditActionAfterCommand.Click
        Try
            If rbtnImportData.Checked Then
                ' automatically populate action after command to the wizard for import data.
                If Not _currentBindingControl.CurrentCompositor.IsPropertyExists(PASSTHROUGH_REDIRECT_URL) Then
                    Dim item As ListItem
                    Dim url As String
                    If Not lstbxActionAfterCommand.Items Is Nothing Then
                        For Each item In lstbxActionAfterCommand.Items
                            If item.Value = AFC_GOTO Then
                                url = item.Text.Replace(AFC_GOTO_TEXT, "")
                                If url.Trim() <> "" Then
                                    _currentBindingControl.SetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL), url, True)
                                End If
                            End If
                        Next
                    End If
                End If
            End If

        Catch ex As Exception

        End Try

        If Not (lstbxActionAfterCommand.SelectedItem Is Nothing) Then
            ActionAfterCommandWizardDialog.InvokeActionAfterCommandWizard(_currentBindingControl, Me.ButtonType, "MODE_EDIT", CType(lstbxActionAfterCommand.SelectedItem, ListItem))
            RestoreButtonParameters()
        Else
            MessageBox.Show("Please select the action to edit", "Action is not selected")
        End If
    End Sub

    Private Sub btnDeleteActionAfterCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteActionAfterCommand.Click
        ' Index 0 is always the redirect entry, so deleting it only removes RedirectURL and
        ' restores the panel, which shows Stay.
        If lstbxActionAfterCommand.SelectedIndex = 0 Then
            _currentBindingControl.RemovePassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL))
            RestoreButtonParameters()
        ElseIf Not (lstbxActionAfterCommand.SelectedItem Is Nothing) Then
            ' Removes every part of the selected email action. Email items start at index 1 and
            ' are numbered from 1, so the selected index equals that action's number. Example:
            ' deleting "SendEmail2" at index 2 renumbers from "2".
            Dim tagPrefix As String = CType(lstbxActionAfterCommand.SelectedItem, ListItem).Value

            _currentBindingControl.RemovePassthrough(tagPrefix & "From")
            _currentBindingControl.RemovePassthrough(tagPrefix & "To")
            _currentBindingControl.RemovePassthrough(tagPrefix & "CC")
            _currentBindingControl.RemovePassthrough(tagPrefix & "BCC")
            _currentBindingControl.RemovePassthrough(tagPrefix & "ForRecord")
            _currentBindingControl.RemovePassthrough(tagPrefix & "Subject")
            _currentBindingControl.RemovePassthrough(tagPrefix & "ContentURL")
            _currentBindingControl.RemovePassthrough(tagPrefix & PASSTHROUGH_REDIRECT_ARGS)
            _currentBindingControl.RemovePassthrough(tagPrefix & "EmbedImages")
            _currentBindingControl.RemovePassthrough(tagPrefix & "Content")

            RenumberSendEmailTags(CStr(lstbxActionAfterCommand.SelectedIndex))
        Else
            MessageBox.Show("Please select the action to delete", "Action is not selected")
        End If
    End Sub

    Private Sub lstbxActionAfterCommand_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstbxActionAfterCommand.SelectedIndexChanged
        ' Same rule as in RestoreButtonParameters: the redirect entry can be deleted only while a
        ' redirect URL is stored.
        If lstbxActionAfterCommand.SelectedIndex = 0 AndAlso _currentBindingControl.GetPassthrough(GetPropertyName(PASSTHROUGH_REDIRECT_URL)) = "" Then
            btnDeleteActionAfterCommand.Enabled = False
        Else
            btnDeleteActionAfterCommand.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Fills the gap left by a deleted email action by moving each later SendEmailN down one number
    ''' until a From value is empty. Optional parts (CC, BCC, the ContentURL group and Content) are
    ''' removed at the target when the source lacks them, so no stale values remain. Copying a
    ''' ContentURL also resets the target's RedirectArgument to "". The panel is restored at the
    ''' end.
    ''' </summary>
    Private Sub RenumberSendEmailTags(ByVal startingTagIndex As String)
        Dim currentTagName As String
        Dim nextTagName As String
        Dim tmp As String

        ' Example: a start of "2" gives current tag "SendEmail2" and next tag "SendEmail3". A
        ' whole-number Double such as 3 converts to "3", so the names stay in the "SendEmailN"
        ' form.
        nextTagName = "SendEmail" & (CDbl(startingTagIndex) + 1).ToString
        currentTagName = "SendEmail" & startingTagIndex.ToString

        Do While _currentBindingControl.GetPassthrough(nextTagName & "From") <> ""
            _currentBindingControl.SetPassthrough(currentTagName & "From", _currentBindingControl.GetPassthrough(nextTagName & "From"), True)
            _currentBindingControl.RemovePassthrough(nextTagName & "From")
            _currentBindingControl.SetPassthrough(currentTagName & "To", _currentBindingControl.GetPassthrough(nextTagName & "To"), True)
            _currentBindingControl.RemovePassthrough(nextTagName & "To")
            tmp = _currentBindingControl.GetPassthrough(nextTagName & "CC")
            If tmp <> "" Then
                _currentBindingControl.SetPassthrough(currentTagName & "CC", tmp, True)
                _currentBindingControl.RemovePassthrough(nextTagName & "CC")
            Else
                _currentBindingControl.RemovePassthrough(currentTagName & "CC")
            End If
            tmp = _currentBindingControl.GetPassthrough(nextTagName & "BCC")
            If tmp <> "" Then
                _currentBindingControl.SetPassthrough(currentTagName & "BCC", tmp, True)
                _currentBindingControl.RemovePassthrough(nextTagName & "BCC")
            Else
                _currentBindingControl.RemovePassthrough(currentTagName & "BCC")
            End If
            _currentBindingControl.SetPassthrough(currentTagName & "ForRecord", _currentBindingControl.GetPassthrough(nextTagName & "ForRecord"), True)
            _currentBindingControl.RemovePassthrough(nextTagName & "ForRecord")
            _currentBindingControl.SetPassthrough(currentTagName & "Subject", _currentBindingControl.GetPassthrough(nextTagName & "Subject"), True)
            _currentBindingControl.RemovePassthrough(nextTagName & "Subject")
            tmp = _currentBindingControl.GetPassthrough(nextTagName & "ContentURL")
            If tmp <> "" Then
                _currentBindingControl.SetPassthrough(currentTagName & "ContentURL", tmp, True)
                _currentBindingControl.SetPassthrough(currentTagName & PASSTHROUGH_REDIRECT_ARGS, "", True)
                _currentBindingControl.SetPassthrough(currentTagName & "EmbedImages", _currentBindingControl.GetPassthrough(nextTagName & "EmbedImages"), True)
                _currentBindingControl.RemovePassthrough(nextTagName & "ContentURL")
                _currentBindingControl.RemovePassthrough(nextTagName & PASSTHROUGH_REDIRECT_ARGS)
                _currentBindingControl.RemovePassthrough(nextTagName & "EmbedImages")
            Else
                _currentBindingControl.RemovePassthrough(currentTagName & "ContentURL")
                _currentBindingControl.RemovePassthrough(currentTagName & PASSTHROUGH_REDIRECT_ARGS)
                _currentBindingControl.RemovePassthrough(currentTagName & "EmbedImages")
            End If
            tmp = _currentBindingControl.GetPassthrough(nextTagName & "Content")
            If tmp <> "" Then
                _currentBindingControl.SetPassthrough(currentTagName & "Content", tmp, True)
                _currentBindingControl.RemovePassthrough(nextTagName & "Content")
            Else
                _currentBindingControl.RemovePassthrough(currentTagName & "Content")
            End If
            ' Both names advance by one, so the next pass moves SendEmail4 into SendEmail3, and so
            ' on, until the next From is empty.
            startingTagIndex = CStr(CDbl(startingTagIndex) + 1)
            nextTagName = "SendEmail" & (CDbl(startingTagIndex) + 1).ToString
            currentTagName = "SendEmail" & startingTagIndex.ToString
        Loop

        RestoreButtonParameters()
    End Sub

    ''' <summary>
    ''' Double-clicking opens the same edit wizard as the edit button and then restores the panel.
    ''' </summary>
    Private Sub lstbxActionAfterCommand_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstbxActionAfterCommand.DoubleClick
        If Not (lstbxActionAfterCommand.SelectedItem Is Nothing) Then
            ActionAfterCommandWizardDialog.InvokeActionAfterCommandWizard(_currentBindingControl, Me.ButtonType, "MODE_EDIT", CType(lstbxActionAfterCommand.SelectedItem, ListItem))
            RestoreButtonParameters()
        Else
            MessageBox.Show("Please select the action to edit", "Action is not selected")
        End If
    End Sub

#End Region

End Class
End Namespace
