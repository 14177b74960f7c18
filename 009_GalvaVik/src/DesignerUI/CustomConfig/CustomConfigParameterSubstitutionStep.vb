' Lets the user bind a value to each substitution variable of the current code customization. The
' choices go into a Hashtable keyed by type-and-name keys, which is handed back to the
' customization's UserBindings. OnLoad takes the bindings and fills the
' server/database/table/field picker. OnShowStep rebuilds the variable list, and selecting a
' variable dispatches on its TypeParam to one of six value editors, of which
' SetVisibilityForSubstitutionValues shows exactly one. Every edit funnels through
' UpdateSubsitutionBindings, which writes the binding, copies it into MainForm's
' previously-selected-values cache, and enables Finish only once the binding count reaches
' NumUserSubs. Choices based on page controls come from markup parsed by InitializeHtmlRootNode,
' which must run before the Find helpers query finalRootElement.
Imports System.IO
Imports System.Xml
Imports System.ComponentModel
Imports System.Resources
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.CustomConfig
Partial Friend Class CustomConfigParameterSubstitutionStep
  Inherits CustomConfigWizardBaseStep

  Private _supressFieldListRefresh As Boolean
  ''' <summary>
  ''' Set to True while ShowAvailableRecordTableControls fills and preselects cmbParentControl, so
  ''' cmbParentControl_SelectedValueChanged does not rebuild the child list for each programmatic
  ''' add or selection; it is cleared once the fill and the single PopulateChildControlList call are
  ''' done.
  ''' </summary>
  Private _supressChildControlListRefresh As Boolean
  ''' <summary>
  ''' First item of the parent and child control combos. It is built with the one-argument ListItem
  ''' constructor, so its Value equals its Text; the parent handler compares Value and the child
  ''' handler compares Text, and both match.
  ''' </summary>
  Private Const PLEASE_SELECT_STRING As String = "<Please Select>"
  Private Const lblBrowseFileText As String = "will be copied to"
  ''' <summary>
  ''' Value of the placeholder "There are no ... on this page" item added by
  ''' ShowAvailableRecordTableControlClasses; UpdateSubsitutionBindings skips list items with this
  ''' value, so the placeholder never becomes a binding.
  ''' </summary>
  Private Const INVALID_VALUE As String = "Invalid"
  ''' <summary>
  ''' Set to True when ShowAvailableButtons or ShowAvailableRecordTableControlClasses preselects an
  ''' entry in the value list.
  ''' </summary>
  Private _codeUpdated As Boolean = False
  ''' <summary>
  ''' Assigned in OnLoad from the dialog's CustomConfig; OnShowStep, GetCurrentKey and the binding
  ''' updates dereference it, so they rely on OnLoad having run first.
  ''' </summary>
  Private _currentCustomConfig As GalvaVik.Designer.CodeCustomization
  ''' <summary>
  ''' Maps a TypeNameHashkey (substitution type, variable name) to the bound value: a string for
  ''' list, text and combo choices, a SubstitutionVariableInformation for TableName/FieldName picks,
  ''' and the label Tag for files. Its Count is compared with NumUserSubs to decide whether Finish
  ''' is allowed.
  ''' </summary>
  Private _substitutionBindings As Hashtable
  ''' <summary>
  ''' Compositor attribute group of the dialog's current record control, set by
  ''' SetRecordTableCompositor; GetRecordTableControlClass reads its Type attribute to decide which
  ''' class name to preselect.
  ''' </summary>
  Private _recordTableControlClassName As Designer.Cdf.ComponentAttributeGroup

  Friend Property SubstitutionBindings() As Hashtable
    Get
      Return _substitutionBindings
    End Get
    Set(ByVal Value As Hashtable)
      _substitutionBindings = Value
    End Set
  End Property

  Friend Property RecordTableControl() As Designer.Cdf.ComponentAttributeGroup
    Get
      Return _recordTableControlClassName
    End Get
    Set(ByVal Value As Designer.Cdf.ComponentAttributeGroup)
      _recordTableControlClassName = Value
    End Set
  End Property

  ''' <summary>
  ''' Called at the start of OnShowStep. When the record control name is empty or has no compositor,
  ''' RecordTableControl keeps whatever it held before.
  ''' </summary>
  Private Sub SetRecordTableCompositor()
    ' if recordcontrolnamed is valid, get the compositor group and set it into record table control.
    If Not CustomConfigWizardDialog.Instance.RecordControlName = "" Then
      Dim isDefinitionExisting As Boolean = CustomConfigWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(CustomConfigWizardDialog.Instance.RecordControlName)
      If (isDefinitionExisting) Then
        Dim compositor As Designer.Cdf.ComponentAttributeGroup = CustomConfigWizardDialog.Instance.ComponentDefinition.GetCompositor(CustomConfigWizardDialog.Instance.RecordControlName, False)
        RecordTableControl = compositor
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns the class name that ShowAvailableRecordTableControlClasses should highlight. A
  ''' compositor of Type "Record" always yields the control class name; any other type yields the
  ''' item-template record control id when a record class is asked for, else the control class name.
  ''' With no compositor it returns "", which FindItemWithValue normally does not match, so nothing
  ''' is preselected.
  ''' </summary>
  Private Function GetRecordTableControlClass(ByVal isRecordControl As Boolean) As String

    If Not RecordTableControl Is Nothing Then
      If (RecordTableControl.GetAttribute("Type", Nothing) = "Record") Then
        Return Designer.NamingPolicy.GetControlClassName(CustomConfigWizardDialog.Instance.RecordControlName)
      ElseIf isRecordControl Then
        Return Designer.NamingPolicy.GetItemTemplateRecordControlId(CustomConfigWizardDialog.Instance.RecordControlName)
      Else
        Return Designer.NamingPolicy.GetControlClassName(CustomConfigWizardDialog.Instance.RecordControlName)
      End If
    End If
    Return ""
  End Function

  ''' <summary>
  ''' MonitorResourceChanged attaches a handler to cmbResourceList, so it must run after
  ''' InitializeComponent has created the combo.
  ''' </summary>
  Friend Sub New()
    MyBase.New()
    InitializeComponent()
    MonitorResourceChanged()
  End Sub

  ''' <summary>
  ''' Restores the database picker from the first TableName binding met while enumerating the
  ''' Hashtable, whose order is not defined. Server, then database, then table are selected, each
  ''' only when the previous level was found (index 0 or more). The method returns after that
  ''' binding whether or not the selection succeeded, so other TableName bindings are never looked
  ''' at.
  ''' </summary>
  Private Sub PreSelectSvrDBTbl()
    Dim tfKey As Designer.Cdf.TypeNameHashkey
    For Each tfKey In SubstitutionBindings.Keys

      If (TypeOf (SubstitutionBindings.Item(tfKey)) Is Designer.SubstitutionVariableInformation) Then
        Dim substVariable As Designer.SubstitutionVariableInformation = CType(SubstitutionBindings.Item(tfKey), Designer.SubstitutionVariableInformation)
        If (InvariantUCase(substVariable.SubstitutionType).Equals(InvariantUCase("TableName"))) Then
          Dim dbName As String
          Dim tblname As String
          Dim serverName As String

          serverName = substVariable.ServerDisplayName
          dbName = substVariable.DatabaseName
          tblname = substVariable.TableName
          If (Not serverName = "") Then
            Dim selectedIdx As Integer = DatabaseTableFieldGroup1.tblDBGroup.SelectServer(serverName, True)
            If (selectedIdx >= 0) Then
              selectedIdx = DatabaseTableFieldGroup1.tblDBGroup.SelectDatabase(dbName, True)
              If (selectedIdx >= 0) Then
                selectedIdx = DatabaseTableFieldGroup1.tblDBGroup.SelectTable(tblname, False)
              End If
            End If
          End If
          Return
        End If
      End If

    Next
  End Sub

  ''' <summary>
  ''' Called last in OnLoad, after PreSelectSvrDBTbl, so the programmatic selections made during
  ''' preselection do not reach these handlers. The handlers call
  ''' GetCurrentKey/GetCurrentSubstitution, which read the selected variable.
  ''' </summary>
  Private Sub CustomizeDBTableFieldGrp()
    ' Do the customization needed for the the database table field group.

    AddHandler DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedIndexChanged, AddressOf On_CmbSvr_SelectedIndexChanged
    AddHandler DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedIndexChanged, AddressOf On_CmbDB_SelectedIndexChanged
    AddHandler DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf On_CmbTable_SelectedIndexChanged
    AddHandler DatabaseTableFieldGroup1.cmbField.SelectedIndexChanged, AddressOf On_CmbField_SelectedIndexChanged
  End Sub

  ''' <summary>
  ''' CheckIfTableIsLinked is later set to True by lstSubstitutions_SelectedIndexChanged whenever a
  ''' TableName or FieldName variable is shown.
  ''' </summary>
  Private Sub ResetSubstitutionStepProperties()
    ' Set checkIfTableIsLinked to false every time the forms loads 
    Me.CheckIfTableIsLinked = False
  End Sub

  ''' <summary>
  ''' Moving the database combo back to its placeholder, or to no selection, drops the current
  ''' variable's binding. This handler never adds a binding; only the table and field paths create
  ''' one. The Finish state is recomputed on the next UpdateSubsitutionBindings or OnShowStep.
  ''' </summary>
  Private Sub On_CmbDB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ' if Select a DB is set to change the substitution to null

    Dim dbItem As RichListItem = CType(DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
    If Not IsNothing(dbItem) Then
      If (InvariantUCase(dbItem.Value).Equals(InvariantUCase("<Please select a database>"))) Then
        RemoveFromSubstitution(GetCurrentKey())
      End If
    Else
      RemoveFromSubstitution(GetCurrentKey())
    End If
  End Sub

  ''' <summary>
  ''' Same rule as the database handler: the server placeholder or an empty selection removes the
  ''' current variable's binding.
  ''' </summary>
  Private Sub On_CmbSvr_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ' if Select a server is set to change the substitution to null

    Dim serverItem As RichListItem = CType(DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedItem, RichListItem)
    If Not IsNothing(serverItem) Then
      If (InvariantUCase(serverItem.Value).Equals(InvariantUCase("<Please select a server>"))) Then
        RemoveFromSubstitution(GetCurrentKey())
      End If
    Else
      RemoveFromSubstitution(GetCurrentKey())
    End If

  End Sub

  ''' <summary>
  ''' For a TableName variable, any non-null table pick goes through UpdateSubsitutionBindings,
  ''' which itself checks all three placeholders and removes the binding when one is still chosen.
  ''' For other variables (such as FieldName), the table placeholder or no table removes the
  ''' binding, because the field binding depends on that table.
  ''' </summary>
  Private Sub On_CmbTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    ' if Select a table is set to change the substitution to null

    Dim tableItem As RichListItem
    Dim currSub As Designer.CodeSubstitution = GetCurrentSubstitution()
    If (currSub.TypeParam = "TableName") Then
      tableItem = CType(DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem, RichListItem)
      If Not IsNothing(tableItem) Then
        UpdateSubsitutionBindings(DatabaseTableFieldGroup1.tblDBGroup.cmbTable, GetCurrentSubstitution())
      End If
    Else
      tableItem = CType(DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem, RichListItem)
      If Not IsNothing(tableItem) Then
        If (InvariantUCase(tableItem.Value).Equals(InvariantUCase("<Please select a table>"))) Then
          RemoveFromSubstitution(GetCurrentKey())
        End If
      Else
        RemoveFromSubstitution(GetCurrentKey())
      End If
    End If

  End Sub

  ''' <summary>
  ''' Removing a key that is not present does nothing. The Finish button state is not recomputed
  ''' here.
  ''' </summary>
  Private Sub RemoveFromSubstitution(ByVal key As Designer.Cdf.TypeNameHashkey)
    If SubstitutionBindings.ContainsKey(key) Then
      SubstitutionBindings.Remove(key)
    End If
  End Sub

  ''' <summary>
  ''' Only FieldName variables react. A null or placeholder field pick is ignored and leaves any
  ''' existing binding in place, unlike the table handler, which removes it.
  ''' </summary>
  Private Sub On_CmbField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    Dim currSub As Designer.CodeSubstitution = GetCurrentSubstitution()

    If (currSub.TypeParam = "FieldName") Then
      Dim field As RichListItem
      field = CType(DatabaseTableFieldGroup1.cmbField.SelectedItem, RichListItem)
      ' Update the substitution only if a valid field is selected.
      If Not (IsNothing(field) OrElse InvariantUCase(field.Value).Equals(InvariantUCase("<Please select a field>"))) Then
        UpdateSubsitutionBindings(DatabaseTableFieldGroup1.cmbField, GetCurrentSubstitution())
      End If
    End If

  End Sub

  'change bcoz table selection,isfirst_time_for_table is true.
  'and also while selecting a field,isfirst_time_for server, database, table is true.
  'and also while clicking a radio button.
  Private Sub TableNameSelected(ByVal tableInfo As String, ByVal additionalDesc As String)
    'set database combo is enabled only if its first time.
    Dim tableItem As RichListItem = CType(DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem, RichListItem)

    ' A TableName binding is (re)built from the table combo only when none exists or the stored
    ' information has no Connection, so showing an already complete binding does not overwrite it.
    ' The cast expects the SubstitutionVariableInformation that UpdateSubsitutionBindings stores
    ' for database combo picks.
    Dim firstTimeForTable As Boolean = IsNothing(SubstitutionBindings.Item(GetCurrentKey()))

    If (firstTimeForTable OrElse IsNothing(CType(SubstitutionBindings.Item(GetCurrentKey()), Designer.SubstitutionVariableInformation).Connection)) Then
      If Not IsNothing(tableItem) Then
        If Not InvariantUCase(tableItem.Value).Equals(InvariantUCase("<Please select a table>")) Then
          UpdateSubsitutionBindings(DatabaseTableFieldGroup1.tblDBGroup.cmbTable, GetCurrentSubstitution())
        End If
      End If
    End If

    ' A TableName variable needs only server, database and table, so the field row is hidden and
    ' the server/database/table group is made editable.
    DatabaseTableFieldGroup1.lblField.Visible = False
    DatabaseTableFieldGroup1.InfoTipField.Visible = False
    DatabaseTableFieldGroup1.tblDBGroup.InfoTipTable.InfoText = tableInfo
    DatabaseTableFieldGroup1.cmbField.Visible = False
    DatabaseTableFieldGroup1.tblDBGroup.Enabled = True

    ' The extra description box appears only for a non-null, non-empty text; FieldNameSelected
    ' applies the same rule.
    If Not IsNothing(additionalDesc) AndAlso Not additionalDesc = "" Then
      grpDescriptionForSvrDBGrp.Visible = True
      txtDescriptionForSvrDBgrp.Text = additionalDesc
    Else
      grpDescriptionForSvrDBGrp.Visible = False
    End If

  End Sub

  'while selecting field, database table selected index is set to null
  Private Sub ResetFieldDropDown()
    ' Added the reset logic to reset field drop down from inside
    'reset field . to reset we need to set cmbfield selected index to null,ie called selectfield method here
    If DatabaseTableFieldGroup1.cmbField.Items.Count = 2 Then
      ' Reached only from FieldNameSelected when the variable has no binding yet. With exactly two
      ' entries the second is selected by index; any other count goes through SelectField with the
      ' placeholder text.
      DatabaseTableFieldGroup1.cmbField.SelectedIndex = 1
    Else
      DatabaseTableFieldGroup1.SelectField("<Please select a field>")
    End If
  End Sub

  'while selecting field, database table selected index is set to null
  Private Sub FieldNameSelected(ByVal fieldInfo As String, ByVal additionalDesc As String)
    ' The field combo is reset only when the variable is unbound, so an existing field choice
    ' stays selected and lstSubstitutions_SelectedIndexChanged can reselect it from the binding.
    If IsNothing(SubstitutionBindings.Item(GetCurrentKey())) Then
      ResetFieldDropDown()
    End If

    DatabaseTableFieldGroup1.lblField.Visible = True
    DatabaseTableFieldGroup1.InfoTipField.Visible = True
    DatabaseTableFieldGroup1.InfoTipField.InfoText = fieldInfo
    DatabaseTableFieldGroup1.cmbField.Visible = True
    ' While a field is being chosen, the server/database/table group is disabled, so the field
    ' comes from the table already selected in it.
    DatabaseTableFieldGroup1.tblDBGroup.Enabled = False

    If Not IsNothing(additionalDesc) AndAlso Not additionalDesc = "" Then
      grpDescriptionForSvrDBGrp.Visible = True
      txtDescriptionForSvrDBgrp.Text = additionalDesc
    Else
      grpDescriptionForSvrDBGrp.Visible = False
    End If
  End Sub
  ''' <summary>
  ''' Reset to False on every OnLoad and set to True when a TableName or FieldName variable is
  ''' displayed.
  ''' </summary>
  Friend Property CheckIfTableIsLinked() As Boolean
    Get
      Return _checkIfTableIsLinked
    End Get
    Set(ByVal Value As Boolean)
      _checkIfTableIsLinked = Value
    End Set
  End Property

#Region "LoadStep"
  Private _checkIfTableIsLinked As Boolean = False
  ''' <summary>
  ''' Order matters: take the customization and its bindings, fill the picker from the schema
  ''' manager, restore the first table selection, reset the flag, and only then attach the combo
  ''' handlers.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    _currentCustomConfig = CustomConfigWizardDialog.Instance.CustomConfig
    SubstitutionBindings = _currentCustomConfig.UserBindings
    ' Call the populate fields method of database and table field group.
    DatabaseTableFieldGroup1.StartPopulatingDBTblFldGrp(Designer.SchemaManagement.Common.SchemaMgr)

    PreSelectSvrDBTbl()
    ResetSubstitutionStepProperties()
    CustomizeDBTableFieldGrp()
  End Sub
#End Region

  ''' <summary>
  ''' Runs every time the step is shown. The variable list is rebuilt and NumUserSubs is recounted
  ''' from zero as the number of listed variables, so Finish and validation are always measured
  ''' against what the user can actually see.
  ''' </summary>
  Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)
    Dim configWizard As CustomConfigWizard = CType(Me.Wizard, CustomConfigWizard)
    SetRecordTableCompositor()
    Dim substitution As Designer.CodeSubstitution
    Dim substitutionIdx As Integer
    Me.lstSubstitutions.Items.Clear()
    Me.lbxSubstitutionValues.Items.Clear()
    Me.lblDescription.Text = ""
    Me._currentCustomConfig.NumUserSubs = 0
    SubstitutionBindings = _currentCustomConfig.UserBindings
    For Each substitution In _currentCustomConfig.Substitutions
      ' Ignoring UniqueId in the UI.
      If Not substitution.TypeParam = "UniqueId" Then
        ' Only add variables to the list if they are applicable to the current application as the framework can change.
        If IsNothing(substitution.Framework) OrElse InvariantUCase(substitution.Framework).Equals(InvariantUCase(AppInfoSettings.Current.GetFrameworkFromString().ToString())) Then
          Me.lstSubstitutions.Items.Add(New System.Web.UI.WebControls.ListItem(substitution.NameParam, substitution.NameParam))
          Me._currentCustomConfig.NumUserSubs += 1
        End If
      End If
    Next

    ' With nothing to configure, the editor area is hidden and both Next and Finish are enabled,
    ' so the step can be passed straight through.
    If Me._currentCustomConfig.NumUserSubs = 0 Then
      Me.pnlMain.Visible = False
      Me.lblSubstitutionsLabel.Visible = False
      Me.lblDescription.Visible = False
      Me.StepDescription = "There are no variables to configure."
      Me.Wizard.NextEnabled = True
      Me.EnableFinishStep(True)
    Else
      If (Me._currentCustomConfig.NumUserSubs > 0) Then
        ' When every listed variable may already be bound, each index is selected from last to
        ' first. Each selection fires lstSubstitutions_SelectedIndexChanged, which reloads that
        ' variable's editor and re-applies its stored value. For 3 bindings the order is 2, 1, 0,
        ' ending on the first variable.
        If SubstitutionBindings.Count >= Me._currentCustomConfig.NumUserSubs Then
          For substitutionIdx = SubstitutionBindings.Count - 1 To 0 Step -1
            Me.lstSubstitutions.SelectedIndex = substitutionIdx
          Next
        Else
          ' With fewer bindings than variables, only the first variable is selected, and so only
          ' its editor is restored.
          Me.lstSubstitutions.SelectedIndex = 0
        End If
        SetFocusOnVariableListBox()
      End If
      Me.pnlMain.Visible = True
      Me.lblSubstitutionsLabel.Visible = True
      Me.lblDescription.Visible = True
      Me.StepDescription = "Select a value for each variable"
    End If

    ' Finish stays disabled while the binding count is below the number of listed variables; the
    ' count is compared, not which keys are bound.
    If (_currentCustomConfig.NumUserSubs > 0) AndAlso SubstitutionBindings.Count < Me._currentCustomConfig.NumUserSubs Then
      Me.EnableFinishStep(False)
    Else
      Me.EnableFinishStep(True)
    End If
  End Sub

  ''' <summary>
  ''' Selects, shows and focuses the variable list so keyboard input goes to it after an editor has
  ''' been filled in.
  ''' </summary>
  Private Sub SetFocusOnVariableListBox()
    Me.lstSubstitutions.Select()
    Me.lstSubstitutions.Show()
    Me.lstSubstitutions.Focus()
  End Sub

  ''' <summary>
  ''' Matches the selected list item's Value against NameParam, ignoring case, and returns Nothing
  ''' when no substitution matches. A variable must be selected. List items are created with Text
  ''' and Value both equal to NameParam, so this agrees with GetCurrentKey, which reads Text.
  ''' </summary>
  Private Function GetCurrentSubstitution() As Designer.CodeSubstitution
    Dim substitution As Designer.CodeSubstitution
    Dim item As System.Web.UI.WebControls.ListItem = CType(Me.lstSubstitutions.SelectedItem, System.Web.UI.WebControls.ListItem)

    For Each substitution In CustomConfigWizardDialog.Instance.CustomConfig.Substitutions
      If InvariantLCase(substitution.NameParam) = InvariantLCase(item.Value) Then
        Return substitution
      End If
    Next

    Return Nothing
  End Function

  Private _resourceList As SortedList

  ''' <summary>
  ''' Builds a sorted key-to-value map of the application's resources for the culture stored in
  ''' SessionState under DesignerUICulture, and caches it in _resourceList so later calls skip the
  ''' work. A missing culture raises an exception inside the Try, which is wrapped with the
  ''' application name and logged; in that case the function ends without a Return and yields
  ''' Nothing.
  ''' </summary>
  Friend Function GetResourceList() As SortedList

    ' Cache the resource list so we do not do this computation every time.
    If Not IsNothing(_resourceList) Then
      Return _resourceList
    End If

    Try
      _resourceList = New SortedList

      Dim culture As String = CType(Designer.SessionState.Item("DesignerUICulture"), String)
      If culture Is Nothing Then
        Throw New ArgumentNullException("SessionState.Item:DesignerUICulture", "Cannot determine current culture: Designer internal error")
      End If
      Dim res As ResXResourceSet = Designer.CacheUtils.GetResxResourceManagerForCurrentApp.GetResourceSet(New System.Globalization.CultureInfo(culture), False, False)
      Dim dict As System.Collections.IDictionaryEnumerator = res.GetEnumerator()

      While dict.MoveNext()
        _resourceList.Add(dict.Key, dict.Value)
      End While

      Return _resourceList
    Catch ex As Exception
      ex = New Exception("Error initializing resource list for application " & ApplicationFunctions.GetApplicationName, ex)
      Designer.CommonUtils.LogException(ex, "", "CustomConfigParameterSubstitutionStep.GetResourceList()")
    End Try

  End Function

  ''' <summary>
  ''' Prefix bound by InitializeHtmlRootNode to the serializer's namespace URI. Every XPath built
  ''' below uses it, so NameSpaceMgr must be set before any Find call.
  ''' </summary>
  Friend Const ImlNameSpace As String = "GEN"
  ''' <summary>
  ''' Root of the parsed page markup. It is replaced each time InitializeHtmlRootNode succeeds and
  ''' is queried by the Show*Controls, filter and child-list builders.
  ''' </summary>
  Friend finalRootElement As XmlNode

  ''' <summary>
  ''' Parses the page file afresh on every call, which happens each time a control-type variable is
  ''' selected. With no HtmlFilePath it returns False and leaves the previous root and namespace
  ''' manager untouched; callers then add no control entries.
  ''' </summary>
  Private Function InitializeHtmlRootNode() As Boolean
    Dim fileParser As New Designer.ImlParser.FastImlParser()
    Dim imlElement As Designer.ImlParser.LanrodexRootElement

    Dim htmlFilePath As String = CustomConfigWizardDialog.Instance.HtmlFilePath
    If Not htmlFilePath Is Nothing Then
      imlElement = fileParser.ParseFile(htmlFilePath)

      XmlSerializer = New Designer.ImlParser.LanrodexXmlSerializer()
      finalRootElement = CType(XmlSerializer.Visit(imlElement), XmlNode)
      ' The namespace manager is built on the owner document's NameTable, so the prefixes used in
      ' queries are resolved against the same name table as the serialized nodes.
      NameSpaceMgr = New XmlNamespaceManager(finalRootElement.OwnerDocument.NameTable)
      NameSpaceMgr.AddNamespace(ImlNameSpace, Designer.ImlParser.LanrodexXmlSerializer.NameSpaceUri)
      Return True
    End If
    Return False
  End Function

  Private _XmlSerializer As Designer.ImlParser.LanrodexXmlSerializer
  Private _NameSpaceMgr As XmlNamespaceManager

  Private Property XmlSerializer() As Designer.ImlParser.LanrodexXmlSerializer
    Get
      Return _XmlSerializer
    End Get
    Set(ByVal Value As Designer.ImlParser.LanrodexXmlSerializer)
      _XmlSerializer = Value
    End Set
  End Property

  Private Property NameSpaceMgr() As XmlNamespaceManager
    Get
      Return _NameSpaceMgr
    End Get
    Set(ByVal Value As XmlNamespaceManager)
      _NameSpaceMgr = Value
    End Set
  End Property

  ''' <summary>
  ''' Shorthand that uses the step's own NameSpaceMgr.
  ''' </summary>
  Private Function FindElement(ByVal parent As XmlNode, ByVal type As String, ByVal name As String) As XmlElement
    Return FindElement(parent, type, name, NameSpaceMgr)
  End Function

  Friend Function FindElements(ByVal parent As XmlNode, ByVal type As String, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlNodeList
    Dim nodeXPath As String = ".//GEN:" & InvariantUCase(type.ToUpper)
    If name IsNot Nothing AndAlso name.Trim <> "" Then
      nodeXPath = nodeXPath & "[@GEN:NAME='" & name & "']"
    End If
    Return parent.SelectNodes(nodeXPath, nameSpaceMgr)
  End Function

  ''' <summary>
  ''' Same query as FindElements, but returns only the first match in document order, or Nothing,
  ''' cast to XmlElement.
  ''' </summary>
  Friend Function FindElement(ByVal parent As XmlNode, ByVal type As String, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlElement
    Dim nodeXPath As String = ".//GEN:" & InvariantUCase(type.ToUpper)
    If name IsNot Nothing AndAlso name.Trim <> "" Then
      nodeXPath = nodeXPath & "[@GEN:NAME='" & name & "']"
    End If
    Return CType(parent.SelectSingleNode(nodeXPath, nameSpaceMgr), XmlElement)
  End Function

  ''' <summary>
  ''' An empty type matches any GEN element, which lets callers find a control by name alone; a
  ''' non-empty type restricts the element name as in FindElement. The type must not be Nothing,
  ''' because Equals is called on it.
  ''' </summary>
  Friend Function FindNode(ByVal parent As XmlNode, ByVal type As String, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlNode
    Dim nodeXPath As String = ".//GEN:*"
    If Not type.Equals("") Then
      nodeXPath = ".//GEN:" & InvariantUCase(type.ToUpper)
    End If
    If name IsNot Nothing AndAlso name.Trim <> "" Then
      nodeXPath = nodeXPath & "[@GEN:NAME='" & name & "']"
    End If
    Return parent.SelectSingleNode(nodeXPath, nameSpaceMgr)
  End Function

  ''' <summary>
  ''' Returns every GEN descendant at any depth, not only direct children, optionally filtered by
  ''' name; the child list builders pass an empty name and filter afterwards.
  ''' </summary>
  Friend Function FindAllElements(ByVal parent As XmlNode, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlNodeList
    Dim nodeXPath As String = ".//GEN:*"
    If name IsNot Nothing AndAlso name.Trim <> "" Then
      nodeXPath = nodeXPath & "[@GEN:NAME='" & name & "']"
    End If
    Return parent.SelectNodes(nodeXPath, nameSpaceMgr)
  End Function

  ''' <summary>
  ''' Excludes Template and Group elements from child-control lists. The cases are the upper-case
  ''' strings "TEMPLATE" and "GROUP" and Select Case compares exactly, so the LocalName passed in
  ''' matches only when it is upper-case, as the XPath queries above also expect.
  ''' </summary>
  Friend Function IsValidRecordControlElement(ByVal type As String) As Boolean
    Select Case type
      Case "Template".ToUpper
        Return False
      Case "Group".ToUpper
        Return False
      Case Else
        Return True
    End Select
  End Function

  ''' <summary>
  ''' Lists FieldValue components that carry both Table and Field attributes. The text shows the
  ''' binding, while the value, and therefore what gets bound, is just the component name: a
  ''' component "Price" on table "Products", field "UnitPrice" shows as "Price (Products.UnitPrice)"
  ''' and binds "Price".
  ''' </summary>
  Private Sub ShowAvailableFieldValues()
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()

    For Each componentAttr As Designer.Cdf.ComponentAttributeGroup In CustomConfigWizardDialog.Instance.ComponentDefinition.GetAttributeGroups().Values
      If componentAttr.GetAttribute("Type", Nothing) = "FieldValue" Then
        If (componentAttr.IsAttributePresent("Table") AndAlso componentAttr.IsAttributePresent("Field")) Then
          Dim bindingString As String = " (" & componentAttr.GetAttribute("Table", Nothing) & "." & componentAttr.GetAttribute("Field", Nothing) & ")"
          Dim field As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(componentAttr.GetAttribute("Name", Nothing) & bindingString, componentAttr.GetAttribute("Name", Nothing))
          Me.lbxSubstitutionValues.Items.Add(field)
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Assigning a text that differs from the current one raises txtValue_TextChanged, which stores
  ''' the default as the binding at once.
  ''' </summary>
  Private Sub EnableEnterValuePanel(ByVal defaultValue As String)
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.EnterValue)
    Dim key As String = CType(Me.lstSubstitutions.SelectedItem, System.Web.UI.WebControls.ListItem).Value
    Me.txtValue.Text = defaultValue
  End Sub

  ''' <summary>
  ''' The resource list is loaded only when it is missing or empty. If the default is an existing
  ''' resource key, the picker opens in pick-a-resource mode with that key selected; otherwise it
  ''' opens in free-text mode holding the default, and the resource selection is cleared. Checking a
  ''' radio button runs its CheckedChanged handler before the lines that follow it.
  ''' </summary>
  Private Sub EnableEnterResourcePanel(ByVal defaultValue As String)
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.EnterResource)

    'populate drop down and set
    If Not HasValues() Then
      InitializeResourcePicker(Nothing)
    End If

    Dim resourceList As SortedList = GetValues()
    If (defaultValue IsNot Nothing AndAlso resourceList.Contains(defaultValue)) Then
      Me.RadioButton1.Checked = True
      Me.cmbResourceList.Enabled = True
      ShowResourceKey(defaultValue)
      SetFocusOnVariableListBox()
      Me.txtNewvalue.Text = ""
      Me.txtNewvalue.Enabled = False
    Else
      Me.RadioButton2.Checked = True
      Me.txtNewvalue.Enabled = True
      Me.txtNewvalue.Text = defaultValue
      SetFocusOnVariableListBox()
      ShowResourceKey("")
      Me.cmbResourceList.Enabled = False
    End If

  End Sub

  ''' <summary>
  ''' For an unbound variable, a FileInfo remembered in MainForm's cache for the same key is
  ''' re-applied through UpdateBindingsForThisFileInfo, which rebinds it. The labels are then filled
  ''' from SelectedFiles2, keyed by variable name: the source path shows only if the file still
  ''' exists, and a DLL also shows its copy target, for example C:\libs\Foo.dll giving
  ''' &lt;application directory&gt;\bin\Foo.dll. The source and target rows are shown together, only
  ''' the source row, or neither.
  ''' </summary>
  Private Sub EnableFileBrowsePanel(ByVal additionalDesc As String)
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.OpenFileDialog)

    Dim selectedFileFullPath As String = ""
    Dim destinationFileFullPath As String = ""
    Dim fileInfoObj As FileInfo
    Dim key = GetCurrentKey()

    If (IsNothing(SubstitutionBindings(key))) Then
      ' check if value in cached from previous runs.
      If (MainForm.Instance.ConfigWizardPreviouslySelectedValues.ContainsKey(key) AndAlso _
      Not IsNothing(MainForm.Instance.ConfigWizardPreviouslySelectedValues(key)) AndAlso _
      TypeOf (MainForm.Instance.ConfigWizardPreviouslySelectedValues(key)) Is FileInfo) Then
        Dim fi As FileInfo = CType(MainForm.Instance.ConfigWizardPreviouslySelectedValues(key), FileInfo)
        UpdateBindingsForThisFileInfo(fi, GetCurrentSubstitution())
      End If
    End If

    Dim currentSubstitutionName As String = CType(Me.lstSubstitutions.SelectedItem, System.Web.UI.WebControls.ListItem).Value

    selectedFileFullPath = ""
    destinationFileFullPath = ""
    fileInfoObj = CType(Me._currentCustomConfig.SelectedFiles2(currentSubstitutionName), FileInfo)
    If Not IsNothing(fileInfoObj) Then
      If fileInfoObj.Exists() Then
        selectedFileFullPath = fileInfoObj.FullName
        If InvariantUCase(fileInfoObj.Extension.TrimStart("."c)) = "DLL" Then
          destinationFileFullPath = SharedUtils.GetApplicationDirectory() & "\bin\" & fileInfoObj.Name
        End If
      End If
    End If

    lblSelectedFile.Text = selectedFileFullPath
    lblDestinationFile.Text = destinationFileFullPath

    If Not destinationFileFullPath = "" Then
      Label2.Visible = True
      lblSelectedFile.Visible = True
      Label3.Visible = True
      lblDestinationFile.Visible = True
    ElseIf Not selectedFileFullPath = "" Then
      Label2.Visible = True
      lblSelectedFile.Visible = True
      Label3.Visible = False
      lblDestinationFile.Visible = False
    Else
      Label2.Visible = False
      lblSelectedFile.Visible = False
      Label3.Visible = False
      lblDestinationFile.Visible = False
    End If

    ' Unlike the table/field editors, the description box is shown for any non-null text, even an
    ' empty one.
    If Not IsNothing(additionalDesc) Then
      grpDescription.Visible = True
      lblAdditionalDesc.Text = additionalDesc
    Else
      grpDescription.Visible = False
      lblAdditionalDesc.Text = ""
    End If
  End Sub

  ''' <summary>
  ''' Lists every Table component as "Name (Table)" and binds the component name.
  ''' </summary>
  Private Sub ShowAvailableTableComponents()
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()

    For Each componentAttr As Designer.Cdf.ComponentAttributeGroup In CustomConfigWizardDialog.Instance.ComponentDefinition.GetAttributeGroups().Values
      If componentAttr.GetAttribute("Type", Nothing) = "Table" Then
        Dim bindingString As String = " (" & componentAttr.GetAttribute("Table", Nothing) & ")"
        Dim table As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(componentAttr.GetAttribute("Name", Nothing) & bindingString, componentAttr.GetAttribute("Name", Nothing))
        Me.lbxSubstitutionValues.Items.Add(table)
      End If
    Next
  End Sub

  ''' <summary>
  ''' FieldSort and Literal components are listed. The binding suffix comes from the Table and Field
  ''' properties (not attributes) after GetResolvedValue, and is left out unless both exist.
  ''' </summary>
  Private Sub ShowAvailableFieldLabels()
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()

    For Each componentAttr As Designer.Cdf.ComponentAttributeGroup In CustomConfigWizardDialog.Instance.ComponentDefinition.GetAttributeGroups().Values
      If componentAttr.GetAttribute("Type", Nothing) = "FieldSort" OrElse componentAttr.GetAttribute("Type", Nothing) = "Literal" Then
        Dim bindingString As String
        Dim table As String
        Dim field As String
        'if the component is bound to a table and field, show them in ()'s after the name

        If componentAttr.IsPropertyExists("Table", False) AndAlso componentAttr.IsPropertyExists("Field", False) Then
          table = Designer.CommonUtils.GetResolvedValue(componentAttr.GetProperty("Table", True), True)
          field = Designer.CommonUtils.GetResolvedValue(componentAttr.GetProperty("Field", True), True)
          bindingString = " (" & table & "." & field & ")"
        Else
          bindingString = ""
        End If
        Dim fieldLabelItem As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(componentAttr.GetAttribute("Name", Nothing) & bindingString, componentAttr.GetAttribute("Name", Nothing))
        Me.lbxSubstitutionValues.Items.Add(fieldLabelItem)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Lists Button components by name. When the dialog was opened for a specific control, that
  ''' button is preselected; setting SelectedIndex fires lbxSubstitutionValues_SelectedIndexChanged,
  ''' which binds it, and an index of -1 selects nothing.
  ''' </summary>
  Private Sub ShowAvailableButtons()
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()

    For Each componentAttr As Designer.Cdf.ComponentAttributeGroup In CustomConfigWizardDialog.Instance.ComponentDefinition.GetAttributeGroups().Values
      Dim type As String = componentAttr.GetAttribute("Type", Nothing)
      Dim name As String = componentAttr.GetAttribute("Name", Nothing)
      If componentAttr.GetAttribute("Type", Nothing) = "Button" Then
        Dim button As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(componentAttr.GetAttribute("Name", Nothing), componentAttr.GetAttribute("Name", Nothing))
        Me.lbxSubstitutionValues.Items.Add(button)
      End If
    Next
    If Not CustomConfigWizardDialog.Instance.ControlName = "" Then
      Me.lbxSubstitutionValues.SelectedIndex = FindItemWithValue(lbxSubstitutionValues, CustomConfigWizardDialog.Instance.ControlName)
      _codeUpdated = True
    End If

  End Sub

  ''' <summary>
  ''' Only components whose element, located by Type and Name, is present in the parsed page are
  ''' listed, so components defined but not placed on this page are left out. Without markup the
  ''' list stays empty.
  ''' </summary>
  Private Sub ShowAvailableControls(ByVal htmlExists As Boolean)
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()

    If htmlExists Then
      For Each componentAttr As Designer.Cdf.ComponentAttributeGroup In CustomConfigWizardDialog.Instance.ComponentDefinition.GetAttributeGroups().Values
        Dim controlElement As XmlElement
        If componentAttr.IsAttributePresent("Name") AndAlso componentAttr.IsAttributePresent("Type") Then
          controlElement = FindElement(finalRootElement, componentAttr.GetAttribute("Type", Nothing), componentAttr.GetAttribute("Name", Nothing))
          If Not controlElement Is Nothing Then
            Dim control As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(componentAttr.GetAttribute("Name", Nothing), componentAttr.GetAttribute("Name", Nothing))
            Me.lbxSubstitutionValues.Items.Add(control)
          End If
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Fills the parent combo only once, when the controls panel is hidden and the combo is empty.
  ''' Record elements come first (when isRecordControl is True), then tables, and each name must
  ''' have a compositor. In record mode a table entry shows its item-template record control id but
  ''' keeps the table name as value, so the parent lookup by name still works. After the parent is
  ''' chosen the child list is filled, and finally the child combo is set from the current binding.
  ''' </summary>
  Private Sub ShowAvailableRecordTableControls(ByVal isRecordControl As Boolean, ByVal htmlExists As Boolean, ByVal contType As CustomControlType)
    ' default selection is for table.
    If Not htmlExists Then
      Return
    End If

    If Not Me.pnlControlsSelector.Visible Then
      If Me.cmbParentControl.Items.Count < 1 Then
        _supressChildControlListRefresh = True
        Me.cmbParentControl.Items.Clear()
        Me.cmbParentControl.Items.Add(New System.Web.UI.WebControls.ListItem(PLEASE_SELECT_STRING))
        '  1. add the record controls.
        If isRecordControl Then
          Dim recordNodeList As XmlNodeList = FindElements(finalRootElement, "Record", "", NameSpaceMgr)
          Dim indx As Integer = 0
          While indx <= (recordNodeList.Count - 1)
            Dim singleNode As XmlNode = recordNodeList.Item(indx)
            Dim name As String = singleNode.Attributes("GEN:NAME").Value
            Dim isDefinitionExisting As Boolean = CustomConfigWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(name)
            If (isDefinitionExisting) Then
              Dim controlParent As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(name, name)
              Me.cmbParentControl.Items.Add(controlParent)
            End If
            indx = indx + 1
          End While
        End If

        ' next add the table controls.
        Dim tableNodeList As XmlNodeList = FindElements(finalRootElement, "Table", "", NameSpaceMgr)
        Dim tableCount As Integer = tableNodeList.Count
        Dim tblIdx As Integer = 0
        While tblIdx <= tableCount - 1
          Dim singleNode As XmlNode = tableNodeList.Item(tblIdx)
          Dim name As String = singleNode.Attributes("GEN:NAME").Value
          Dim isDefinitionExisting As Boolean = CustomConfigWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(name)
          If (isDefinitionExisting) Then
            Dim itemBindValue As String = name
            If (isRecordControl) Then
              Dim itemtemplateId As String = Designer.NamingPolicy.GetItemTemplateRecordControlId(name)
              itemBindValue = itemtemplateId

            End If
            Dim controlParent As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(itemBindValue, name)
            Me.cmbParentControl.Items.Add(controlParent)
          End If
          tblIdx = tblIdx + 1
        End While

        ' The dialog's RecordControlName is matched against item values, that is against record or
        ' table names, not the displayed item-template ids.
        If Not CustomConfigWizardDialog.Instance.RecordControlName.Equals("") Then
          BinderUtils.SetSelectedItemValue(cmbParentControl, CustomConfigWizardDialog.Instance.RecordControlName, False)
        Else
          ' Leave the Selected item as is <Please Select>, disable the childcontrol.
          BinderUtils.SetSelectedItemValue(cmbParentControl, PLEASE_SELECT_STRING, False)
          Me.cmbChildControl.Enabled = False
          Me.lblChildControlLabel.Enabled = False
        End If

        ' Runs for the placeholder too; no element carries that name, so the child combo then
        ' holds only its own placeholder.
        PopulateChildControlList(CType(Me.cmbParentControl.SelectedItem, System.Web.UI.WebControls.ListItem).Value, contType)
        _supressChildControlListRefresh = False
      End If
      SetVisibilityForSubstitutionValues(CustomValuePanelTypes.ControlsPanel)
    End If
    ' The key is built like GetCurrentKey but from the item's Value, which equals its Text. The
    ' stored binding is read as a string; an empty or missing one selects the child placeholder.
    Dim key As String = CType(Me.lstSubstitutions.SelectedItem, System.Web.UI.WebControls.ListItem).Value
    Dim type As String = _currentCustomConfig.GetSubstitutionType(key)
    Dim tkey As Designer.Cdf.TypeNameHashkey = New Designer.Cdf.TypeNameHashkey(type, key)
    Dim sval As String
    sval = CType(SubstitutionBindings(tkey), String)

    If sval = "" Then
      BinderUtils.SetSelectedItemValue(cmbChildControl, PLEASE_SELECT_STRING, False)
    Else
      BinderUtils.SetSelectedItemValue(cmbChildControl, sval, False)
    End If

  End Sub

  ''' <summary>
  ''' Lists the generated class names of record elements (record mode only) and table elements that
  ''' have compositors; in record mode a table contributes its item-template record control id
  ''' instead of its class name. The class of the dialog's current record control is then
  ''' preselected, which binds it through the list's change handler. An empty list gets one
  ''' INVALID_VALUE item, for example "There are no table on this page".
  ''' </summary>
  Private Sub ShowAvailableRecordTableControlClasses(ByVal isRecordControl As Boolean, ByVal htmlExists As Boolean)
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()

    Dim controlType As String = "table"
    If htmlExists Then
      ' add for records
      If isRecordControl Then
        controlType = "record"
        Dim recordNodeList As XmlNodeList = FindElements(finalRootElement, "Record", "", NameSpaceMgr)
        Dim recordIdx As Integer = 0
        While recordIdx <= (recordNodeList.Count - 1)
          Dim singleNode As XmlNode = recordNodeList.Item(recordIdx)
          Dim name As String = singleNode.Attributes("GEN:NAME").Value
          Dim isDefinitionExisting As Boolean = CustomConfigWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(name)
          If (isDefinitionExisting) Then
            Dim className As String = Designer.NamingPolicy.GetControlClassName(name)
            Dim table As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(className, className)
            Me.lbxSubstitutionValues.Items.Add(table)
          End If
          recordIdx = recordIdx + 1
        End While
      End If
      ' add for table
      Dim tableNodeList As XmlNodeList = FindElements(finalRootElement, "Table", "", NameSpaceMgr)
      Dim tableCount As Integer = tableNodeList.Count
      Dim tableIdx As Integer = 0
      While tableIdx <= (tableCount - 1)
        Dim singleNode As XmlNode = tableNodeList.Item(tableIdx)
        Dim name As String = singleNode.Attributes("GEN:NAME").Value
        Dim isDefinitionExisting As Boolean = CustomConfigWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(name)
        If (isDefinitionExisting) Then
          Dim className As String = Designer.NamingPolicy.GetControlClassName(name)
          If (isRecordControl) Then
            Dim itemtemplateId As String = Designer.NamingPolicy.GetItemTemplateRecordControlId(name)
            className = itemtemplateId
          End If
          Dim table As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(className, className)
          Me.lbxSubstitutionValues.Items.Add(table)
        End If
        tableIdx = tableIdx + 1
      End While
    End If
    If lbxSubstitutionValues.Items.Count > 0 Then
      ' selects the item matching the class of the current record or table control.
      lbxSubstitutionValues.SelectedIndex = FindItemWithValue(Me.lbxSubstitutionValues, GetRecordTableControlClass(isRecordControl))
      _codeUpdated = True
    End If
    If lbxSubstitutionValues.Items.Count = 0 Then
      lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem("There are no " & controlType & " on this page", INVALID_VALUE))
    End If
  End Sub

  ''' <summary>
  ''' Only FieldFilter and DateFilter components that are present in the parsed page are listed.
  ''' </summary>
  Private Sub ShowAvailableFilters(ByVal htmlExists As Boolean)
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()
    If htmlExists Then
      For Each componentAttr As Designer.Cdf.ComponentAttributeGroup In CustomConfigWizardDialog.Instance.ComponentDefinition.GetAttributeGroups().Values
        Dim filterElement As XmlElement
        If componentAttr.IsAttributePresent("Name") AndAlso componentAttr.IsAttributePresent("Type") Then
          If componentAttr.GetAttribute("Type", Nothing) = "FieldFilter" OrElse componentAttr.GetAttribute("Type", Nothing) = "DateFilter" Then

            filterElement = FindElement(finalRootElement, componentAttr.GetAttribute("Type", Nothing), componentAttr.GetAttribute("Name", Nothing))
            If Not filterElement Is Nothing Then
              Dim filter As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(componentAttr.GetAttribute("Name", Nothing), componentAttr.GetAttribute("Name", Nothing))
              Me.lbxSubstitutionValues.Items.Add(filter)
            End If
          End If
        End If
      Next
    End If
  End Sub

  Private Sub ShowDatabaseTableFieldGrp()
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.TableFieldPanel)
  End Sub

  ''' <summary>
  ''' These items have text only, so each item's value equals its text, for example "Boolean",
  ''' and that text is stored as the binding.
  ''' </summary>
  Private Sub ShowAvailableColumnTypes()
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()

    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Binary.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.[Boolean].ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Credit_Card_Date.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Credit_Card_Number.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Currency.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.[Date].ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Email.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.File.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Image.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Number.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Password.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Percentage.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.[String].ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Unique_Identifier.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.USA_Phone_Number.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.USA_State.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.USA_Zip_Code.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Very_Large_String.ToString))
    Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(BaseClasses.Data.BaseColumn.ColumnTypes.Web_Url.ToString))
  End Sub

  ''' <summary>
  ''' Lists FieldValue components displayed as DropDownList. The Table and Field attributes are read
  ''' without the presence check that ShowAvailableFieldValues makes.
  ''' </summary>
  Private Sub ShowAvailableDropDownListControls()
    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()

    For Each componentAttr As Designer.Cdf.ComponentAttributeGroup In CustomConfigWizardDialog.Instance.ComponentDefinition.GetAttributeGroups().Values
      If componentAttr.GetAttribute("Type", Nothing) = "FieldValue" AndAlso componentAttr.GetAttribute("FieldDisplayStyle", Nothing) = "DropDownList" Then
        Dim bindingString As String = " (" & componentAttr.GetAttribute("Table", Nothing) & "." & componentAttr.GetAttribute("Field", Nothing) & ")"
        Dim field As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(componentAttr.GetAttribute("Name", Nothing) & bindingString, componentAttr.GetAttribute("Name", Nothing))
        Me.lbxSubstitutionValues.Items.Add(field)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Fills the list with the substitution's own SpecifiedItems, each with Value equal to Text, so
  ''' the chosen text itself is bound. Nothing is added when GetCodeSubstitution finds no
  ''' substitution.
  ''' </summary>
  Private Sub ShowSpecifiedItems()
    Dim codeSubstitutionItem As Designer.CodeSubstitution

    SetVisibilityForSubstitutionValues(CustomValuePanelTypes.SubstitutionValuesListBox)
    Me.lbxSubstitutionValues.Items.Clear()
    codeSubstitutionItem = CustomConfigWizardDialog.Instance.CustomConfig.GetCodeSubstitution(CType(Me.lstSubstitutions.SelectedItem, System.Web.UI.WebControls.ListItem).Value)
    If Not codeSubstitutionItem Is Nothing Then
      Dim item As String
      For Each item In codeSubstitutionItem.SpecifiedItems
        Me.lbxSubstitutionValues.Items.Add(New System.Web.UI.WebControls.ListItem(item))
      Next
    End If
  End Sub

  ''' <summary>
  ''' Central dispatcher: builds the variable's key, shows the editor that matches its TypeParam and
  ''' fills it, then tries to restore an earlier choice. The variants that depend on page controls
  ''' parse the markup first, so the Find helpers see the current page.
  ''' </summary>
  Private Sub lstSubstitutions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSubstitutions.SelectedIndexChanged
    Dim substitution As Designer.CodeSubstitution = GetCurrentSubstitution()
    If Not substitution Is Nothing Then
      Dim key As Designer.Cdf.TypeNameHashkey = New Designer.Cdf.TypeNameHashkey(substitution.TypeParam, substitution.NameParam)
      Me.lblDescription.Text = substitution.DescriptionParam
      Select Case substitution.TypeParam
        Case "Button"
          ShowAvailableButtons()
        Case "ColumnType"
          ShowAvailableColumnTypes()
        Case "Control"
          Dim htmlExists As Boolean = InitializeHtmlRootNode()
          ShowAvailableControls(htmlExists)
        Case "FieldLabel"
          ShowAvailableFieldLabels()
        Case "FieldName"
          ShowDatabaseTableFieldGrp()
          FieldNameSelected(substitution.DescriptionParam, substitution.AdditionalDescription)
          CheckIfTableIsLinked = True
        Case "FieldValue"
          ShowAvailableFieldValues()
        Case "Filter"
          Dim bIsCorrectHtmlLoaded As Boolean = InitializeHtmlRootNode()
          ShowAvailableFilters(bIsCorrectHtmlLoaded)
        Case "DropDownList"
          ShowAvailableDropDownListControls()
        Case "Table"
          ShowAvailableTableComponents()
        Case "TableName"
          ShowDatabaseTableFieldGrp()
          TableNameSelected(substitution.DescriptionParam, substitution.AdditionalDescription)
          CheckIfTableIsLinked = True
        Case "ListItem"
          ShowSpecifiedItems()
        Case "RecordControl"
          Dim htmlExists As Boolean = InitializeHtmlRootNode()
          ShowAvailableRecordTableControls(True, htmlExists, CustomControlType.All)
        Case "TableControl"
          Dim htmlExists As Boolean = InitializeHtmlRootNode()
          ShowAvailableRecordTableControls(False, htmlExists, CustomControlType.All)
        Case "RecordControlClass"
          Dim htmlExists As Boolean = InitializeHtmlRootNode()
          ShowAvailableRecordTableControlClasses(True, htmlExists)
        Case "TableControlClass"
          Dim htmlExists As Boolean = InitializeHtmlRootNode()
          ShowAvailableRecordTableControlClasses(False, htmlExists)
        Case "File"
          EnableFileBrowsePanel(substitution.AdditionalDescription)
        Case "ResourceValue"
          If Me.lblDescription.Text = "" Then
            Me.lblDescription.Text = "Select/Enter a message to use."
          End If
          Dim existingValue As String = CType(SubstitutionBindings.Item(key), String)
          EnableEnterResourcePanel(existingValue)
      End Select
      ' Restoring uses the working binding first and falls back to MainForm's cache from earlier
      ' runs. For TableName, server, database and table are looked up by exact display text
      ' (ServerDisplayName was stored from the item Text); each SelectedIndex assignment fires the
      ' combo handlers, which may rewrite or remove the binding. If any level is not found, the
      ' choice counts as gone.
      If Not (SubstitutionBindings.Item(key) Is Nothing) OrElse MainForm.Instance.ConfigWizardPreviouslySelectedValues.ContainsKey(key) Then
        Dim itemIsPresent As Boolean = True ' this is used to identify if the existingmessage is in the combobox.
        Dim existingTableItem As Designer.SubstitutionVariableInformation = Nothing
        If (Not IsNothing(SubstitutionBindings.Item(key))) AndAlso (TypeOf (SubstitutionBindings.Item(key)) Is Designer.SubstitutionVariableInformation) Then
          existingTableItem = CType(SubstitutionBindings.Item(key), Designer.SubstitutionVariableInformation)
        ElseIf MainForm.Instance.ConfigWizardPreviouslySelectedValues.ContainsKey(key) AndAlso (TypeOf (MainForm.Instance.ConfigWizardPreviouslySelectedValues(key)) Is Designer.SubstitutionVariableInformation) Then
          existingTableItem = CType(MainForm.Instance.ConfigWizardPreviouslySelectedValues(key), Designer.SubstitutionVariableInformation)
        End If



        If Not IsNothing(existingTableItem) AndAlso existingTableItem.SubstitutionType = "TableName" Then

          Dim indexServer As Integer
          indexServer = DatabaseTableFieldGroup1.tblDBGroup.cmbServers.FindStringExact(existingTableItem.ServerDisplayName)
          DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedIndex = indexServer
          If indexServer >= 0 Then
            Dim indexDatabase As Integer
            indexDatabase = DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.FindStringExact(existingTableItem.DatabaseName)
            DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedIndex = indexDatabase
            If indexDatabase >= 0 Then
              Dim indexTable As Integer
              indexTable = DatabaseTableFieldGroup1.tblDBGroup.cmbTable.FindStringExact(existingTableItem.SubstitutionValue)
              DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedIndex = indexTable
              If indexTable < 0 Then
                itemIsPresent = False
              End If
            Else
              itemIsPresent = False
            End If
          Else
            itemIsPresent = False
          End If

        ElseIf Not IsNothing(existingTableItem) AndAlso existingTableItem.SubstitutionType = "FieldName" Then
          ' Only the field combo is reselected here; it relies on the table context already shown
          ' in the disabled table group.
          Dim fieldIndex As Integer = DatabaseTableFieldGroup1.cmbField.FindStringExact(existingTableItem.SubstitutionValue)
          If fieldIndex >= 0 Then
            DatabaseTableFieldGroup1.cmbField.SelectedIndex = fieldIndex
          Else
            itemIsPresent = False
          End If
        ElseIf (Me.lbxSubstitutionValues.Visible) Then
          ' Setting SelectedIndex fires lbxSubstitutionValues_SelectedIndexChanged, which rewrites
          ' the same binding and the cache. FindItemWithValue returns -1 when the value is gone,
          ' and that clears the selection.
          Me.lbxSubstitutionValues.SelectedIndex = FindItemWithValue(Me.lbxSubstitutionValues, CType(SubstitutionBindings.Item(key), String))

        End If
        ' Only the working binding is dropped; the MainForm cache entry is kept.
        If Not itemIsPresent Then
          RemoveFromSubstitution(key)
          'if the message key has changed (since the previous time), then existing message
          'is no longer available in the dropbox, hence remove the binding.
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Every selection binds at once, including programmatic selections made while restoring or
  ''' preselecting.
  ''' </summary>
  Private Sub lbxSubstitutionValues_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbxSubstitutionValues.SelectedIndexChanged
    UpdateSubsitutionBindings(lbxSubstitutionValues, GetCurrentSubstitution())
  End Sub

  ''' <summary>
  ''' Typing free text clears the resource selection, so only one of the two value sources is
  ''' active.
  ''' </summary>
  Private Sub txtNewvalue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If (Not txtNewvalue.Text = "") Then
      ShowResourceKey("")
    End If
  End Sub

  ''' <summary>
  ''' Added at construction, alongside the declared cmbResourceList_SelectedIndexChanged handler;
  ''' picking a resource clears the free text, the counterpart of txtNewvalue_TextChanged.
  ''' </summary>
  Private Sub MonitorResourceChanged()
    AddHandler cmbResourceList.SelectedIndexChanged, AddressOf cmbResourceList_Changed
  End Sub

  Private Sub cmbResourceList_Changed(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If (Not cmbResourceList.Text = "") Then
      txtNewvalue.Text = ""
    End If
  End Sub

  ''' <summary>
  ''' Binds the text on every change, so the binding always matches what is in the box.
  ''' </summary>
  Private Sub txtValue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtValue.TextChanged
    UpdateSubsitutionBindings(txtValue, GetCurrentSubstitution())
  End Sub

  ''' <summary>
  ''' Builds the key from the selected item's Text and the substitution type the customization
  ''' reports for that name. It equals the key made from TypeParam and NameParam in
  ''' lstSubstitutions_SelectedIndexChanged, because list items use NameParam for both Text and
  ''' Value.
  ''' </summary>
  Private Function GetCurrentKey() As Designer.Cdf.TypeNameHashkey
    Dim subsName As String = CType(Me.lstSubstitutions.SelectedItem, System.Web.UI.WebControls.ListItem).Text
    Dim subsType As String = _currentCustomConfig.GetSubstitutionType(subsName)
    Dim t As New Designer.Cdf.TypeNameHashkey(subsType, subsName)
    Return t

  End Function
  'while removing foreign key column , binding is removed from binding therefore throwing error

  Private Sub UpdateSubsitutionBindings(ByRef controlContainingValues As System.Windows.Forms.Control, ByVal currentSubstitution As Designer.CodeSubstitution)
    ' Stores the current variable's value from whichever editor raised the change. A ListBox binds
    ' the selected RichListItem or ListItem value, skipping INVALID_VALUE. A ComboBox binds either
    ' a SubstitutionVariableInformation (for database picker items) or a ListItem value. The
    ' browse Button binds the label Tag, and a TextBox binds its text. Each stored value is also
    ' written to MainForm's cache, and the Finish state is recomputed at the end.
    Dim isSelectionInvalid As Boolean = False
    Dim key As Designer.Cdf.TypeNameHashkey = GetCurrentKey()

    If TypeOf (controlContainingValues) Is System.Windows.Forms.ListBox Then
      Dim listBox As System.Windows.Forms.ListBox = CType(controlContainingValues, System.Windows.Forms.ListBox)
      If (Not listBox.SelectedItem Is Nothing) Then
        Dim itemSelectedValue As String = ""
        Dim richText As RichListItem = TryCast(listBox.SelectedItem, RichListItem)

        If (Not richText Is Nothing) Then
          itemSelectedValue = richText.Value
        Else
          Dim item As System.Web.UI.WebControls.ListItem = TryCast(listBox.SelectedItem, System.Web.UI.WebControls.ListItem)
          If (Not item Is Nothing) Then
            itemSelectedValue = item.Value
          End If
        End If
        If Not itemSelectedValue = INVALID_VALUE Then
          ' Only update if invalid values are not selected.
          SubstitutionBindings(key) = itemSelectedValue
          UpdateMainFormCache(key, itemSelectedValue)

        End If
      End If


    ElseIf TypeOf (controlContainingValues) Is System.Windows.Forms.ComboBox Then
      Dim comboBox As System.Windows.Forms.ComboBox = CType(controlContainingValues, System.Windows.Forms.ComboBox)
      If (Not comboBox.SelectedItem Is Nothing) Then
        If TypeOf (comboBox.SelectedItem) Is RichListItem Then
          ' for rich text labels.
          Dim item As RichListItem = CType(comboBox.SelectedItem, RichListItem)
          Dim substVariable As Designer.SubstitutionVariableInformation
          ' All three server/database/table combos must have a selected item here, because their
          ' Value is read unconditionally; the field item is read only for FieldName variables,
          ' thanks to AndAlso.
          If currentSubstitution.TypeParam = "TableName" OrElse currentSubstitution.TypeParam = "FieldName" Then
            Dim serverItem As RichListItem = CType(DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedItem, RichListItem)
            Dim dbItem As RichListItem = CType(DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedItem, RichListItem)
            Dim tableItem As RichListItem = CType(DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem, RichListItem)
            Dim fieldItem As RichListItem = CType(DatabaseTableFieldGroup1.cmbField.SelectedItem, RichListItem)

            ' Any placeholder left among server, database and table makes the pick invalid; the
            ' field placeholder matters only for FieldName. An invalid pick removes the binding
            ' instead of storing a half-filled one.
            If InvariantUCase(serverItem.Value).Equals(InvariantUCase("<Please select a server>")) OrElse _
            InvariantUCase(dbItem.Value).Equals(InvariantUCase("<Please select a database>")) OrElse _
            InvariantUCase(tableItem.Value).Equals(InvariantUCase("<Please select a table>")) Then
              isSelectionInvalid = True
            End If

            If (currentSubstitution.TypeParam = "FieldName") AndAlso (InvariantUCase(fieldItem.Value).Equals(InvariantUCase("<Please select a field>"))) Then
              isSelectionInvalid = True
            End If

            ' The value comes from the combo that fired (the table for TableName, the field for
            ' FieldName), with the server, database and table context alongside. ServerName keeps
            ' the server item's Value while ServerDisplayName keeps its Text, which the restore
            ' step later looks up with FindStringExact.
            substVariable = New Designer.SubstitutionVariableInformation(currentSubstitution.TypeParam, CType(comboBox.SelectedItem, RichListItem).Value)
            substVariable.DatabaseConnectionName = CType(dbItem.Info, BaseClasses.Configuration.DatabaseConnection).ConnectionName
            substVariable.TableName = tableItem.Value
            substVariable.ServerName = serverItem.Value
            substVariable.ServerDisplayName = serverItem.Text
            substVariable.DatabaseName = dbItem.Value
            substVariable.Connection = CType(dbItem.Info, BaseClasses.Configuration.DatabaseConnection)
            substVariable.SubstitutionValue = CType(comboBox.SelectedItem, RichListItem).Value
            substVariable.SubstitutionType = currentSubstitution.TypeParam
          End If
          If Not isSelectionInvalid Then
            SubstitutionBindings(key) = substVariable
            UpdateMainFormCache(key, substVariable)
          Else
            RemoveFromSubstitution(key)
          End If
        Else
          ' Other combos (the child control and resource lists) hold ListItem entries, and their
          ' Value is bound.
          SubstitutionBindings(key) = CType(comboBox.SelectedItem, System.Web.UI.WebControls.ListItem).Value
          UpdateMainFormCache(key, CType(comboBox.SelectedItem, System.Web.UI.WebControls.ListItem).Value)
        End If
      End If

    ElseIf TypeOf (controlContainingValues) Is System.Windows.Forms.Button Then ' buttons.

      Dim button As System.Windows.Forms.Button = CType(controlContainingValues, System.Windows.Forms.Button)

      ' Only the Browse button counts. The binding receives the label Tag (a DLL base name, or a
      ' relative or full path), while the cache receives the FileInfo itself, which
      ' EnableFileBrowsePanel expects when restoring an unbound file variable.
      If InvariantUCase(button.Text).Equals(InvariantUCase(btnBrowse.Text)) Then
        SubstitutionBindings(key) = lblSelectedFile.Tag
        UpdateMainFormCache(key, _currentCustomConfig.SelectedFiles2(GetCurrentSubstitution().NameParam))
      End If
    ElseIf TypeOf (controlContainingValues) Is System.Windows.Forms.TextBox Then
      Dim tbox As System.Windows.Forms.TextBox = CType(controlContainingValues, System.Windows.Forms.TextBox)
      If (tbox.Text IsNot Nothing) Then
        SubstitutionBindings(key) = tbox.Text
        UpdateMainFormCache(key, tbox.Text)
      End If
    ElseIf TypeOf (controlContainingValues) Is ResourcePickerDropDownList Then
      'should not come here
    End If

    ' In all cases, update the substitution map of the current customization
    _currentCustomConfig.UserBindings = SubstitutionBindings
    ' Compares with the dialog customization's NumUserSubs, which OnShowStep recounts each time
    ' the step is shown.
    If SubstitutionBindings.Count < CustomConfigWizardDialog.Instance.CustomConfig.NumUserSubs Then
      Me.EnableFinishStep(False)
    Else
      Me.EnableFinishStep(True)
    End If
  End Sub

  'Given a value for the listbox controls, Hilite the appreciate list item with the value.

  Private Function FindItemWithValue(ByVal lBox As ListBox, ByVal val As String) As Integer
    ' Returns the index of the first item whose Value equals val, ignoring case, or -1; callers
    ' assign the result to SelectedIndex, where -1 clears the selection. For example, items
    ' "OrdersTableControl" and "CustomersTableControl" with val "customerstablecontrol" give 1.
    ' The items must be ListItem objects.
    Dim item As System.Web.UI.WebControls.ListItem
    Dim ctr As Integer = 0
    For Each item In lBox.Items
      If InvariantLCase(item.Value) = InvariantLCase(val) Then
        Return ctr
      End If
      ctr += 1
    Next item
    Return -1
  End Function

#Region "SetVisibilityForSubstitutionValues"

  Private Sub ShowTableFieldSelector()
    ' Shows the table/field panel only if it is hidden, then selects the field named by the string
    ' binding looked up under the variable name; an empty or missing binding leaves the field
    ' combo as it is.
    If Not Me.pnlTableFieldSelector.Visible Then
      SetVisibilityForSubstitutionValues(CustomValuePanelTypes.TableFieldPanel)
    End If

    Dim key As String = CType(Me.lstSubstitutions.SelectedItem, System.Web.UI.WebControls.ListItem).Value

    'its for table, field substitution
    Dim sval As String = CType(SubstitutionBindings(key), String)
    If Not sval = "" Then
      BinderUtils.SetSelectedItemValue(DatabaseTableFieldGroup1.cmbField, sval, True)
    End If

  End Sub

  ''' <summary>
  ''' An empty parent name leaves the child combo untouched. Otherwise the combo is cleared, sorted
  ''' and given its placeholder, and the parent element is found by name alone. For TableControl
  ''' variables every non-Template/Group descendant with a compositor is listed. For others, a table
  ''' parent is first narrowed to its first ItemTemplate descendant and the children are filtered by
  ''' contType: All adds each one, Buttons only those whose compositor Type is "Button",
  ''' DropdownLists none. The dialog's ControlName, if set, is preselected last.
  ''' </summary>
  Private Sub PopulateChildControlList(ByVal selectedParentControl As String, ByVal contType As CustomControlType)
    ' Populate the child control list from the compositors.
    If Not selectedParentControl = "" Then
      Me.cmbChildControl.Items.Clear()
      Me.cmbChildControl.Sorted = True
      Me.cmbChildControl.Items.Add(New System.Web.UI.WebControls.ListItem(PLEASE_SELECT_STRING))
      Dim parentNode As XmlNode = Me.FindNode(Me.finalRootElement, "", selectedParentControl, NameSpaceMgr)
      If Not parentNode Is Nothing Then
        Dim customSubs As Designer.CodeSubstitution = Me.GetCurrentSubstitution()

        ' The current variable, not the contType argument, decides whether the whole parent
        ' subtree or only the item template is searched.
        If customSubs.TypeParam = "TableControl" Then
          Dim childrenNodeList As XmlNodeList = FindAllElements(parentNode, "", NameSpaceMgr)
          Dim idx As Integer = 0
          While idx <= (childrenNodeList.Count - 1)
            Dim childNode As XmlNode = childrenNodeList.Item(idx)
            If Me.IsValidRecordControlElement(childNode.LocalName) Then
              Dim childCtrlName As String = childNode.Attributes("GEN:NAME").Value
              Dim isDefinitionExisting As Boolean = CustomConfigWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(childCtrlName)
              If (isDefinitionExisting) Then
                Dim controlParent As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(childCtrlName, childCtrlName)
                Me.cmbChildControl.Items.Add(controlParent)
              End If
            End If
            idx = idx + 1
          End While
        Else
          If parentNode.LocalName.ToUpper.Equals("Table".ToUpper) Then
            parentNode = Me.FindNode(parentNode, "ItemTemplate", "", NameSpaceMgr)
          End If
          Dim childrenNodeList As XmlNodeList = FindAllElements(parentNode, "", NameSpaceMgr)
          Dim idx As Integer = 0
          While idx <= (childrenNodeList.Count - 1)
            Dim childNode As XmlNode = childrenNodeList.Item(idx)
            If Me.IsValidRecordControlElement(childNode.LocalName) Then
              Dim childCtrlName As String = childNode.Attributes("GEN:NAME").Value
              Dim isDefinitionExisting As Boolean = CustomConfigWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(childCtrlName)
              If (isDefinitionExisting) Then
                Select Case contType

                  Case CustomControlType.DropdownLists
                    ' Not needed, but just to be safe.

                  Case CustomControlType.All
                    Dim controlParent As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(childCtrlName, childCtrlName)
                    Me.cmbChildControl.Items.Add(controlParent)
                  Case CustomControlType.Buttons
                    'get the attribute group for this child ctrl name and check if the attr type is "Button" then add else not.
                    Dim compAttrGrp As Designer.Cdf.ComponentAttributeGroup = CustomConfigWizardDialog.Instance.ComponentDefinition.GetCompositor(childCtrlName, False)
                    If (compAttrGrp.GetAttribute("Type", Nothing) = "Button") Then
                      Dim controlParent As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem(childCtrlName, childCtrlName)
                      Me.cmbChildControl.Items.Add(controlParent)
                    End If
                  Case Else
                    'do nothing
                End Select
              End If
            End If
            idx = idx + 1
          End While
        End If
        If cmbChildControl.Items.Count > 0 Then
          If Not CustomConfigWizardDialog.Instance.ControlName = "" Then
            BinderUtils.SetSelectedItemValue(cmbChildControl, CustomConfigWizardDialog.Instance.ControlName, False)

          Else
            BinderUtils.SetSelectedItemValue(cmbChildControl, PLEASE_SELECT_STRING, False)
          End If

        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Shows exactly one of the six value editors and hides the other five; the shown one is brought
  ''' to the front so it is drawn above the others. An enum value outside these six throws with its
  ''' numeric value in the message.
  ''' </summary>
  Private Sub SetVisibilityForSubstitutionValues(ByVal visibilityType As CustomValuePanelTypes)
    Select Case visibilityType
      Case CustomValuePanelTypes.ControlsPanel
        Me.pnlControlsSelector.Visible = True
        Me.pnlControlsSelector.BringToFront()
        Me.pnlTableFieldSelector.Visible = False
        Me.lbxSubstitutionValues.Visible = False
        Me.pnlOpenFileDialog.Visible = False
        Me.pnlEnterValue.Visible = False
        Me.pnlEnterResource.Visible = False
      Case CustomValuePanelTypes.TableFieldPanel
        Me.pnlTableFieldSelector.Visible = True
        Me.pnlTableFieldSelector.BringToFront()
        Me.lbxSubstitutionValues.Visible = False
        Me.pnlControlsSelector.Visible = False
        Me.pnlOpenFileDialog.Visible = False
        Me.pnlEnterValue.Visible = False
        Me.pnlEnterResource.Visible = False
      Case CustomValuePanelTypes.SubstitutionValuesListBox
        Me.lbxSubstitutionValues.Visible = True
        Me.lbxSubstitutionValues.BringToFront()
        Me.pnlTableFieldSelector.Visible = False
        Me.pnlControlsSelector.Visible = False
        Me.pnlOpenFileDialog.Visible = False
        Me.pnlEnterValue.Visible = False
        Me.pnlEnterResource.Visible = False
      Case CustomValuePanelTypes.OpenFileDialog
        Me.pnlOpenFileDialog.Visible = True
        Me.pnlOpenFileDialog.BringToFront()
        Me.lbxSubstitutionValues.Visible = False
        Me.pnlTableFieldSelector.Visible = False
        Me.pnlControlsSelector.Visible = False
        Me.pnlEnterValue.Visible = False
        Me.pnlEnterResource.Visible = False
      Case CustomValuePanelTypes.EnterValue
        Me.pnlEnterValue.Visible = True
        Me.pnlEnterValue.BringToFront()
        Me.lbxSubstitutionValues.Visible = False
        Me.pnlTableFieldSelector.Visible = False
        Me.pnlControlsSelector.Visible = False
        Me.pnlOpenFileDialog.Visible = False
        Me.pnlEnterResource.Visible = False
      Case CustomValuePanelTypes.EnterResource
        Me.lbxSubstitutionValues.Visible = False
        Me.pnlTableFieldSelector.Visible = False
        Me.pnlControlsSelector.Visible = False
        Me.pnlOpenFileDialog.Visible = False
        Me.pnlEnterValue.Visible = False
        Me.pnlEnterResource.Visible = True
        Me.pnlEnterResource.BringToFront()
      Case Else ' Enter or some panel
        Throw New Exception("Unknown Substitution Panel type: " & CInt(visibilityType))
    End Select
  End Sub

#End Region

  ''' <summary>
  ''' Ignored while the parent combo is being filled. Choosing the placeholder empties and disables
  ''' the child list; any other parent repopulates it with every child type (All), whatever filter
  ''' was used when the panel was first built.
  ''' </summary>
  Private Sub cmbParentControl_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbParentControl.SelectedValueChanged
    If Not Me._supressChildControlListRefresh Then
      If CType(Me.cmbParentControl.SelectedItem, System.Web.UI.WebControls.ListItem).Value = PLEASE_SELECT_STRING Then
        Me.cmbChildControl.Items.Clear()
        Me.cmbChildControl.Enabled = False
        Me.lblChildControlLabel.Enabled = False
      Else
        Me.lblChildControlLabel.Enabled = True
        Me.cmbChildControl.Enabled = True
        PopulateChildControlList(CType(Me.cmbParentControl.SelectedItem, System.Web.UI.WebControls.ListItem).Value, CustomControlType.All)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Picks the source file the next step shows, based on CustomizationType. Table-based types infer
  ''' the table name from the bound variables and derive a file name for the code language; on
  ''' framework 2.0 or 3.5 website projects, record and data access classes are looked up under a
  ''' different folder label than in other project types. InstructionsOnly clears the path; Page,
  ''' RecordControl, the C# page/table/record control constructors and unknown types leave it as it
  ''' was, and RecordClass leaves it when no table can be inferred.
  ''' </summary>
  Private Sub SetSourceFilePathInDialog(ByVal cc As Designer.CodeCustomization)
    ' Gets called when moving on to the next screen.

    Dim appType As Designer.SharedUtils.ApplicationProjectType
    Dim typeString As String
    Dim codeFileExtension As String
    Dim selectedTableName As String
    Dim safeClassFilename As String

    ' The file extension follows the application's code language: BasePage gives
    ' "BaseApplicationPage.cs" for C# and "BaseApplicationPage.vb" otherwise.
    If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
      codeFileExtension = ".cs"
    Else
      codeFileExtension = ".vb"
    End If

    ' The project type comes from the ApplicationType option read for the Large device size.
    typeString = AppInfoSettings.Current.GetOptionString("ApplicationType", Nothing, "", Designer.Cdf.Constants.DeviceSizeEnum.Large)
    appType = Designer.SharedUtils.GetAppTypeNum(typeString)

    Select Case cc.CustomizationType
      Case "Page"
      Case "DataAccessClass"
        selectedTableName = CType(Me.Wizard, CustomConfigWizard).InferTableNameFromVariables()
        safeClassFilename = Designer.NamingPolicy.GetTableAccessClassFileName(selectedTableName, Designer.AppInfoSettings.Current.GetCodeLanguageFromString())
        If (Designer.ApplicationFunctions.IsFrameWork20() OrElse Designer.ApplicationFunctions.IsFrameWork35()) Then
          If appType = Designer.SharedUtils.ApplicationProjectType.WebSite Then
            CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Bussiness Layer", safeClassFilename)
          Else
            CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Data Access Layer", safeClassFilename)
          End If
        Else
          CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Data Access Layer", safeClassFilename)
        End If
      Case "SQLAccessClass"
        selectedTableName = CType(Me.Wizard, CustomConfigWizard).InferTableNameFromVariables()
        safeClassFilename = Designer.NamingPolicy.GetTableSqlAccessClassFileName(selectedTableName, Designer.AppInfoSettings.Current.GetCodeLanguageFromString())
        CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Data Access Layer", safeClassFilename)
      Case "InstructionsOnly"
        CustomConfigWizardDialog.Instance.SafeClassPath = ""
      Case "SignIn"
        CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Pages", "SignIn_Control.ascx" & codeFileExtension)
      Case "BasePage"
        CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Pages", "BaseApplicationPage" & codeFileExtension)
      Case "CSharpPageConstructor"
        Exit Select
      Case "CSharpTableControlConstructor"
        Exit Select
      Case "CSharpRecordControlConstructor"
        Exit Select
      Case "RecordClass"
        selectedTableName = CType(Me.Wizard, CustomConfigWizard).InferTableNameFromVariables()
        If Not selectedTableName Is Nothing Then
          safeClassFilename = Designer.NamingPolicy.GetRecordClassFileName(selectedTableName, Designer.AppInfoSettings.Current.GetCodeLanguageFromString())
          If (Designer.ApplicationFunctions.IsFrameWork20() OrElse Designer.ApplicationFunctions.IsFrameWork35()) Then
            If appType = Designer.SharedUtils.ApplicationProjectType.WebSite Then
              CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Bussiness Layer", safeClassFilename)
            Else
              CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Data Access Layer", safeClassFilename)
            End If
          Else
            CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Data Access Layer", safeClassFilename)
          End If
        End If
      Case "CSharpRecordClassConstructor"
        selectedTableName = CType(Me.Wizard, CustomConfigWizard).InferTableNameFromVariables()
        safeClassFilename = Designer.NamingPolicy.GetRecordClassFileName(selectedTableName, Designer.AppInfoSettings.Current.GetCodeLanguageFromString())
        CustomConfigWizardDialog.Instance.SafeClassPath = CustomConfigWizard.FindPagePropertiesSourcePageText("Data Access Layer", safeClassFilename)
      Case "RecordControl"
      Case Else
    End Select
  End Sub

#Region "ControlItemsChanged"

  ''' <summary>
  ''' Any entry other than the placeholder (compared by Text) binds the child control's value at
  ''' once.
  ''' </summary>
  Private Sub cmbChildControl_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbChildControl.SelectedValueChanged
    If Not CType(Me.cmbChildControl.SelectedItem, System.Web.UI.WebControls.ListItem).Text = PLEASE_SELECT_STRING Then

      UpdateSubsitutionBindings(cmbChildControl, GetCurrentSubstitution())
    End If
  End Sub

#End Region
  
  ''' <summary>
  ''' Lists the names of listed variables that have no binding, each key built as in GetCurrentKey,
  ''' separated by ", "; with variables A and B unbound the result is "A, B".
  ''' </summary>
  Private Function GetMissingSubstitutions() As String
    Dim substitution As System.Web.UI.WebControls.ListItem
    Dim returnString As String = ""
    For Each substitution In Me.lstSubstitutions.Items
      If SubstitutionBindings.Item(New Designer.Cdf.TypeNameHashkey(_currentCustomConfig.GetSubstitutionType(substitution.Value), substitution.Value)) Is Nothing Then
        returnString += CStr(IIf(returnString = "", substitution.Value, ", " & substitution.Value))
      End If
    Next
    Return returnString
  End Function

  ''' <summary>
  ''' Moving on is cancelled, with the missing names shown, while fewer bindings than listed
  ''' variables exist; otherwise the source file path for the next step is set.
  ''' </summary>
  Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
    If Me.lstSubstitutions.Items.Count > SubstitutionBindings.Count Then
      MessageBox.Show("Please select substitutions for " & GetMissingSubstitutions(), "Missing Substitution Values", MessageBoxButtons.OK)
      e.Cancel = True
    Else
      SetSourceFilePathInDialog(CustomConfigWizardDialog.Instance.CustomConfig)
    End If
  End Sub

  ''' <summary>
  ''' Does nothing for a file that does not exist. Otherwise it records the FileInfo in
  ''' SelectedFiles2 under the variable name and puts the value to bind in the label Tag. For a DLL
  ''' that is the name without its last four characters ("Foo.dll" gives "Foo"), and the bin copy
  ''' target is shown. Any other file gets a path relative to the application path when it lies
  ''' inside it, else its full path. The binding is then stored through the Browse button branch of
  ''' UpdateSubsitutionBindings.
  ''' </summary>
  Private Sub UpdateBindingsForThisFileInfo(ByVal fi As FileInfo, ByVal cs As Designer.CodeSubstitution)
    Dim applicationPath As String = SharedUtils.GetApplicationPath("", "", "")
    If fi.Exists() Then
      Dim fileFullPath As String = fi.FullName
      If fileFullPath.StartsWith(applicationPath) Then
        fileFullPath = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(applicationPath, fileFullPath)
      End If


      Me.Label2.Visible = True
      Me.lblSelectedFile.Visible = True
      Me.lblSelectedFile.Text = fi.FullName
      _currentCustomConfig.SelectedFiles2(cs.NameParam) = fi
      Dim extension As String = InvariantUCase(fi.Extension.TrimStart("."c))
      If extension = "DLL" Then
        ' Cutting four characters is exact here because the extension has just been matched as
        ' DLL, so the name ends in a dot plus three letters.
        Me.lblSelectedFile.Tag = fi.Name.Substring(0, fi.Name.Length() - 4)
      Else
        Dim configWizard As CustomConfigWizard = CType(Me.Wizard, CustomConfigWizard)

        If fi.FullName.StartsWith(applicationPath) Then
          Me.lblSelectedFile.Tag = BaseClasses.Utils.FileUtils.GetRelativePathFromFullPath(SharedUtils.GetApplicationPath(applicationPath, "", "") & "\", fi.FullName)
        Else
          Me.lblSelectedFile.Tag = fi.FullName
        End If
        '"\" is prefixed to eliminate the possibility of relative path being converted to full path.

      End If

      If InvariantUCase(fi.Extension.TrimStart("."c)) = "DLL" Then
        Dim appDirectoryBinnedPath As String = applicationPath & "\bin\" & fi.Name
        Me.Label3.Visible = True
        Me.lblDestinationFile.Visible = True
        Me.lblDestinationFile.Text = appDirectoryBinnedPath
      End If
      UpdateSubsitutionBindings(btnBrowse, GetCurrentSubstitution())
    End If

  End Sub

  ''' <summary>
  ''' The dialog opens in the folder of the last chosen file when that file still exists, otherwise
  ''' in the application path, and always with an empty file name. A FileExtension on the
  ''' substitution is lower-cased and given a leading dot ("DLL" becomes ".dll", filter
  ''' ".dll|*.dll"); a chosen file with a different extension is rejected with a message and nothing
  ''' is bound.
  ''' </summary>
  Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
    Dim currentSubstitution As Designer.CodeSubstitution

    currentSubstitution = GetCurrentSubstitution()
    If Me.OpenFileDialog.FileName <> "" AndAlso File.Exists(OpenFileDialog.FileName) Then
      Dim initDirectory As String = System.IO.Path.GetDirectoryName(OpenFileDialog.FileName)
      OpenFileDialog.InitialDirectory = initDirectory
    Else
      OpenFileDialog.InitialDirectory = SharedUtils.GetApplicationPath("", "", "")
    End If

    ' Always start with no name in the FileDialog
    OpenFileDialog.FileName = ""

    If currentSubstitution.NameParam <> "" Then
      OpenFileDialog.Title = "Select the " & currentSubstitution.NameParam
    Else
      OpenFileDialog.Title = "Select the file"
    End If
    Dim allowedExt As String = ""
    ' The file dialog filter should come from the file extension that is in the substitution tag..
    If Not IsNothing(currentSubstitution) AndAlso Not IsNothing(currentSubstitution.FileExtension) AndAlso Not currentSubstitution.FileExtension = "" Then
      allowedExt = BaseClasses.Utils.StringUtils.InvariantLCase(currentSubstitution.FileExtension)
      If Not allowedExt.Substring(0, 1) = "." Then
        allowedExt = "." & allowedExt
      End If
      OpenFileDialog.Filter = allowedExt & "|" & "*" & allowedExt
    Else
      OpenFileDialog.Filter = "All Files|*.*"
    End If

    OpenFileDialog.FilterIndex = 0

    If OpenFileDialog.ShowDialog = DialogResult.OK Then
      Dim fi As FileInfo = New FileInfo(OpenFileDialog.FileName)

      If Not allowedExt = "" And Not BaseClasses.Utils.StringUtils.InvariantLCase(fi.Extension) = allowedExt Then
        MsgBox(fi.Name & " is not a " & allowedExt & " file.")
      Else
        UpdateBindingsForThisFileInfo(fi, currentSubstitution)
      End If

    End If
  End Sub

  ''' <summary>
  ''' Inserts or replaces the value in MainForm's cache, which outlives this step and is read by
  ''' EnableFileBrowsePanel and lstSubstitutions_SelectedIndexChanged to offer earlier choices
  ''' again.
  ''' </summary>
  Private Sub UpdateMainFormCache(ByVal key As Object, ByVal val As Object)
    If Not MainForm.Instance.ConfigWizardPreviouslySelectedValues.ContainsKey(key) Then
      MainForm.Instance.ConfigWizardPreviouslySelectedValues.Add(key, val)
    Else
      MainForm.Instance.ConfigWizardPreviouslySelectedValues(key) = val
    End If
  End Sub

  ''' <summary>
  ''' Keeps the description label 16 pixels to the right of the splitter while keeping its vertical
  ''' position.
  ''' </summary>
  Private Sub splitVertical_SplitterMoved(ByVal sender As Object, ByVal e As System.Windows.Forms.SplitterEventArgs) Handles splitVertical.SplitterMoved
    Me.lblDescription.Location = New System.Drawing.Point(Me.splitVertical.Location.X + 16, Me.lblDescription.Location.Y)
  End Sub

#Region "ResourceControl"

  ''' <summary>
  ''' Set by InitializeResourceList to &lt;code path&gt;\Bin\&lt;application
  ''' name&gt;.&lt;culture&gt;.resx, for example MyApp.en-US.resx for culture en-US, and cleared by
  ''' ResetControl.
  ''' </summary>
  Private _currentResourceFileName As String
  ''' <summary>
  ''' Resource key to resource value map behind the picker; HasValues, GetValues, ShowResourceKey
  ''' and the "Displays as" label all read it.
  ''' </summary>
  Private _valueList As SortedList
  Private Const DISPLAYS_AS As String = "Displays as: "

  ''' <summary>
  ''' Key of the selected resource, or "" when nothing is selected.
  ''' </summary>
  Friend ReadOnly Property CurrentValue() As String
    Get
      If Not cmbResourceList.SelectedItem Is Nothing Then
        Return CType(cmbResourceList.SelectedItem, System.Web.UI.WebControls.ListItem).Value
      End If
      Return ""
    End Get
  End Property

  ''' <summary>
  ''' False when the list was never loaded or came out empty, so EnableEnterResourcePanel loads it
  ''' again on the next visit.
  ''' </summary>
  Friend Function HasValues() As Boolean
    If IsNothing(_valueList) Then
      Return False
    End If
    If _valueList.Count < 1 Then
      Return False
    End If
    Return True
  End Function

  ''' <summary>
  ''' Forgets the file name and values and empties the combo, so the next InitializeResourcePicker
  ''' starts from scratch; the label is refreshed to match the empty combo.
  ''' </summary>
  Friend Sub ResetControl()
    _currentResourceFileName = ""
    _valueList = Nothing
    cmbResourceList.Items.Clear()
    UpdateShowAsLabel()
  End Sub

  Friend Function GetValues() As SortedList
    Return _valueList
  End Function

  ''' <summary>
  ''' Skips loading while the control is sited in design mode, where the designer session and
  ''' resources are not available.
  ''' </summary>
  Friend Sub InitializeResourcePicker(ByVal currentValue As Designer.Cdf.PassthroughValue)
    If (Not Me.Site Is Nothing) AndAlso Me.Site.DesignMode Then
      Return
    End If
    InitializeResourceList(currentValue)
  End Sub

  ''' <summary>
  ''' Selects the key when it exists in the loaded list; otherwise it clears both the selection and
  ''' the typed text. The list must have been loaded first, since Contains is called on it.
  ''' </summary>
  Friend Sub ShowResourceKey(ByVal key As String)
    If _valueList.Contains(key) Then
      BinderUtils.SetSelectedItemValue(cmbResourceList, key, False)
    Else
      Me.cmbResourceList.SelectedItem = Nothing
      Me.cmbResourceList.Text = ""
    End If
    UpdateShowAsLabel()
  End Sub

  ''' <summary>
  ''' Adds each resource key to the combo (text only, so Value equals the key) and to _valueList,
  ''' then sorts the combo. A given current value is put into the combo text, for a LITERAL value
  ''' after switching the combo to the editable DropDown style, and then selected by value. Any
  ''' failure is wrapped with the application name and logged.
  ''' </summary>
  Private Sub InitializeResourceList(ByVal currentValue As Designer.Cdf.PassthroughValue)
    Try
      _valueList = New SortedList
      Dim culture As String = CType(Designer.SessionState.Item("DesignerUICulture"), String)
      If culture Is Nothing Then
        Throw New ArgumentNullException("SessionState.Item:DesignerUICulture", "Cannot determine current culture: Designer internal error")
      End If
      Dim res As ResXResourceSet = DirectCast(Designer.CacheUtils.GetResxResourceManagerForCurrentApp.GetResourceSet(New System.Globalization.CultureInfo(culture), False, False), ResXResourceSet)
      Dim dict As System.Collections.IDictionaryEnumerator = res.GetEnumerator()

      Dim resourceFileInfo As New System.IO.FileInfo(Designer.SharedUtils.GetCodePath & "\Bin\" & _
      Designer.ApplicationFunctions.GetApplicationName() & "." & culture & ".resx")
      _currentResourceFileName = resourceFileInfo.FullName

      While dict.MoveNext()
        cmbResourceList.Items.Add(New System.Web.UI.WebControls.ListItem(CStr(dict.Key)))
        _valueList.Add(dict.Key, dict.Value)
      End While

      cmbResourceList.Sorted = True

      If Not currentValue Is Nothing AndAlso Not currentValue.Value = "" Then
        ' The passthrough type is stored as a numeric string and parsed before being compared with
        ' the LITERAL enum value.
        If (Int32.Parse(currentValue.Type)) <> Designer.Cdf.Generated.PassThroughValueType.LITERAL Then
          cmbResourceList.Text = currentValue.Value
        Else
          cmbResourceList.DropDownStyle = ComboBoxStyle.DropDown ' this is used to hilite the proper item.
          cmbResourceList.Text = currentValue.Value
        End If
        BinderUtils.SetSelectedItemValue(cmbResourceList, currentValue.Value, False)
        UpdateShowAsLabel()
      Else
        lblShowAs.Visible = False
      End If

    Catch ex As Exception
      ex = New Exception("Error initializing resource list for application " & ApplicationFunctions.GetApplicationName, ex)
      Designer.CommonUtils.LogException(ex, "", "ResourcePickerDropDownList.InitializeResourceList()")
    End Try
  End Sub

  ''' <summary>
  ''' Acts only when the binding control has a component definition containing its current
  ''' compositor. A selected resource is saved as a Resource passthrough holding the key; otherwise
  ''' the typed combo text is saved as a LITERAL.
  ''' </summary>
  Friend Sub SavePassthrough(ByRef currentBindingControl As TagBinderBase, _
                           ByVal attrName As String)

    If Not currentBindingControl Is Nothing _
    AndAlso Not currentBindingControl.ComponentDef Is Nothing _
    AndAlso currentBindingControl.ComponentDef.IsCompositorExisting(currentBindingControl.CurrentCompositorName) Then
      If Not cmbResourceList.SelectedItem Is Nothing Then
        currentBindingControl.SetTypedPassthrough(attrName, New Designer.Cdf.PassthroughValue(BinderUtils.GetSelectedItemValue(cmbResourceList), Designer.Cdf.Generated.PassThroughValueType.Resource))
      Else
        ' Not saved yet, just save whatever was entered, if it exists
        currentBindingControl.SetTypedPassthrough(attrName, New Designer.Cdf.PassthroughValue(cmbResourceList.Text, Designer.Cdf.Generated.PassThroughValueType.LITERAL))
      End If
    End If

  End Sub


  ''' <summary>
  ''' The label follows both list selections and typed text, so it always matches what the combo
  ''' shows.
  ''' </summary>
  Private Sub cmbResourceList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbResourceList.SelectedIndexChanged
    UpdateShowAsLabel()
  End Sub

  Private Sub cmbResourceList_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbResourceList.TextChanged
    UpdateShowAsLabel()
  End Sub

  ''' <summary>
  ''' With no selection (or an empty value), the label shows the typed text, or hides when there is
  ''' none. With a selection, it shows the resource's value looked up by key: key "SaveText" mapped
  ''' to "Save" shows Displays as: "Save".
  ''' </summary>
  Private Sub UpdateShowAsLabel()

    If cmbResourceList.SelectedItem Is Nothing OrElse CType(cmbResourceList.SelectedItem, System.Web.UI.WebControls.ListItem).Value = "" Then
      If cmbResourceList.Text = "" Then
        lblShowAs.Visible = False
      Else
        lblShowAs.Visible = True
        lblShowAs.Text = "Displays as: """ & cmbResourceList.Text & """"
      End If
    Else
      lblShowAs.Visible = True
      lblShowAs.Text = "Displays as: """ & CType(_valueList.Item(CType(cmbResourceList.SelectedItem, System.Web.UI.WebControls.ListItem).Value), String) & """"
    End If
  End Sub

  ''' <summary>
  ''' The resource editor binds only when focus leaves its panel. In resource mode the combo binds
  ''' through the ComboBox branch, which needs a selected item, so typed text that matches no key
  ''' binds nothing. In free-text mode non-empty text is bound; empty text gets the placeholder
  ''' prompt back, and that prompt is not bound.
  ''' </summary>
  Private Sub pnlEnterResource_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlEnterResource.Leave
    If Me.RadioButton1.Checked Then
      If Not Me.cmbResourceList.Text = "" Then
        UpdateSubsitutionBindings(cmbResourceList, GetCurrentSubstitution())
      End If
    Else
      If Not Me.txtNewvalue.Text = "" Then
        UpdateSubsitutionBindings(txtNewvalue, GetCurrentSubstitution())
      Else
        Me.txtNewvalue.Text = "{enter the text here}"
      End If
    End If
  End Sub

  ''' <summary>
  ''' Resource mode: enables and focuses the key combo and disables the free-text box.
  ''' </summary>
  Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
    Me.cmbResourceList.Enabled = True
    cmbResourceList.Focus()
    Me.txtNewvalue.Enabled = False

  End Sub

  ''' <summary>
  ''' Free-text mode: enables and focuses the text box, fills an empty one with the prompt text, and
  ''' disables the key combo.
  ''' </summary>
  Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
    ' enable the txtnewvalue text change.
    Me.txtNewvalue.Enabled = True
    Me.txtNewvalue.Focus()
    If txtNewvalue.Text = "" Then
      Me.txtNewvalue.Text = "{enter the text here}"
    End If
    Me.cmbResourceList.Enabled = False
  End Sub

#End Region
End Class
End Namespace
