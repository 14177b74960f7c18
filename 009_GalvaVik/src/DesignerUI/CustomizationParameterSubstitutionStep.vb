' Lets the user bind a concrete value to each substitution parameter of the selected code
' customization, and previews the customization's code with those values filled in. OnShowStep
' lists the substitutions that match the current framework option, selects the first one, and
' loads the unsubstituted code fragments into the syntax editor. Selecting a parameter dispatches
' on its TypeParam to one of the ShowAvailable... helpers, or to the embedded
' server/database/table/field group. A chosen value flows through UpdateSubsitutionBindings into
' the SubstitutionBindings hashtable, keyed by parameter name, and the preview is regenerated from
' all bindings. OnValidateStep refuses to leave the step while any listed parameter is unbound,
' and otherwise records the target source path on the CustomizationWizardDialog.Instance
' singleton, which all these methods share.
Imports Microsoft.Practices.EnterpriseLibrary.Caching
Imports WebControls = System.Web.UI.WebControls
Imports System.IO
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUtility
Imports System.Xml
Imports BaseClasses
Imports BaseClasses.Utils
Imports System.Windows.Forms

Namespace DesignerUI

    Partial Friend Class CustomizationParameterSubstitutionStep
        Inherits CustomizationWizardBaseStep

        ''' <summary>
        ''' Placeholder that heads cmbDatabase, cmbTable and cmbField; the change handlers compare
        ''' against it to tell "nothing chosen yet" apart from a real choice.
        ''' </summary>
        Private Const PLEASE_SELECT_STRING As String = "<Please Select>"

        ''' <summary>
        ''' Middle line of the three-part text put in lblBrowsedFileInfo after a DLL is browsed,
        ''' between the source path and the destination path.
        ''' </summary>
        Private Const lblBrowseFileText As String = "will be copied to"

        ''' <summary>
        ''' Value given to the single "There are no ... on this page" entry;
        ''' UpdateSubsitutionBindings ignores a list box selection with this value, so the message
        ''' can never become a binding.
        ''' </summary>
        Private Const INVALID_VALUE As String = "Invalid"
        ''' <summary>
        ''' While True, cmbTable_SelectedValueChanged skips rebuilding the field list;
        ''' ShowTableFieldSelector sets it around its reset of the database selection and clears it
        ''' again afterwards.
        ''' </summary>
        Private _supressFieldListRefresh As Boolean
        ''' <summary>
        ''' While True, cmbParentControl_SelectedValueChanged leaves the child control list as it
        ''' is.
        ''' </summary>
        Private _supressChildControlListRefresh As Boolean

        ''' <summary>
        ''' Set when ShowAvailableButtons or ShowAvailableRecordTableControlClasses preselects a
        ''' value; together with _customizationName it tells OnShowStep to keep the editor's current
        ''' text rather than reload the raw fragments for the same customization file.
        ''' </summary>
        Private _codeUpdated As Boolean = False

        ''' <summary>
        ''' File path of the customization whose fragments OnShowStep last loaded into the editor;
        ''' empty until the first load, which forces that first load.
        ''' </summary>
        Private _customizationName As String = ""
        ''' <summary>
        ''' Connection objects loaded by ShowAvailableTables and searched by
        ''' GetDatabaseConnectionObject; stays Nothing until ShowAvailableTables has run its loading
        ''' branch.
        ''' </summary>
        Private _connectionsList As ArrayList

        ''' <summary>
        ''' Customization that the current bindings belong to; OnShowStep compares its FilePath with
        ''' the dialog's customization and throws the bindings away when they differ.
        ''' </summary>
        Private _currentCustomization As CodeCustomization

        ''' <summary>
        ''' Backing store for SubstitutionBindings; see the property for its keys and values.
        ''' </summary>
        Private _substitutionBindings As Hashtable

        ''' <summary>
        ''' Prefix of the generator namespace; FindNode and FindAllElements write the same "GEN"
        ''' prefix into their XPath, so the namespace manager passed to them has to map it.
        ''' </summary>
        Friend Const ImlNameSpace As String = "GEN"

        ''' <summary>
        ''' Maps a parameter name (the Value of a lstSubstitutions item, equal to the substitution's
        ''' NameParam) to its SubstitutionVariableInformation. The Hashtable indexer returns Nothing
        ''' for an absent key, and every method here treats that as "unbound"; OnValidateStep relies
        ''' on Count matching the number of listed parameters.
        ''' </summary>
        Friend Property SubstitutionBindings() As Hashtable
            Get
                Return _substitutionBindings
            End Get
            Set(ByVal Value As Hashtable)
                _substitutionBindings = Value
            End Set
        End Property
        ''' <summary>
        ''' Compositor of the dialog's RecordControlName, written by SetRecordTableCompositor; it
        ''' keeps its earlier value when no compositor is found for the name.
        ''' </summary>
        Private _recordTableControlClassName As Cdf.ComponentAttributeGroup

        ''' <summary>
        ''' GetRecordTableControlClass reads this compositor's "Type" attribute to decide which
        ''' class name to preselect in the record/table class lists.
        ''' </summary>
        Friend Property RecordTableControl() As Cdf.ComponentAttributeGroup
            Get
                Return _recordTableControlClassName
            End Get
            Set(ByVal Value As Cdf.ComponentAttributeGroup)
                _recordTableControlClassName = Value
            End Set
        End Property

        ''' <summary>
        ''' Wires the four combo boxes of the embedded database/table/field group to this step's
        ''' handlers; the constructor calls it once, after PreInitializeCertainComponents has
        ''' created DatabaseTableFieldGroup1, so each handler is attached exactly once.
        ''' </summary>
        Private Sub CustomizeDBTableGrp()
            AddHandler DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedIndexChanged, AddressOf On_CmbSvr_SelectedIndexChanged
            AddHandler DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedIndexChanged, AddressOf On_CmbDB_SelectedIndexChanged
            AddHandler DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedIndexChanged, AddressOf On_CmbTable_SelectedIndexChanged
            AddHandler DatabaseTableFieldGroup1.cmbField.SelectedIndexChanged, AddressOf On_CmbField_SelectedIndexChanged
        End Sub

        ''' <summary>
        ''' When the database combo goes back to its placeholder or loses its selection, the current
        ''' parameter's binding is dropped so OnValidateStep reports it as missing; picking a real
        ''' database does not write a binding, that only happens through the table or field
        ''' handlers.
        ''' </summary>
        Private Sub On_CmbDB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim selectedText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedItem
            If Not IsNothing(selectedText) Then
                ' Comparison is case-insensitive, because both sides are upper-cased with the
                ' invariant culture.
                If StringUtils.InvariantUCase(selectedText.Value).Equals(StringUtils.InvariantUCase("<Please select a database>")) Then
                    RemoveFromSubstitution(GetCurrentKey())
                End If
            Else
                RemoveFromSubstitution(GetCurrentKey())
            End If
        End Sub

        ''' <summary>
        ''' Same rule as the database handler, applied to the server combo: a placeholder or an
        ''' empty selection unbinds the current parameter, and any other choice leaves the binding
        ''' untouched.
        ''' </summary>
        Private Sub On_CmbSvr_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim selectedText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedItem
            If Not IsNothing(selectedText) Then
                If StringUtils.InvariantUCase(selectedText.Value).Equals(StringUtils.InvariantUCase("<Please select a server>")) Then
                    RemoveFromSubstitution(GetCurrentKey())
                End If
            Else
                RemoveFromSubstitution(GetCurrentKey())
            End If
        End Sub

        ''' <summary>
        ''' For a TableName parameter any non-empty table selection is handed to
        ''' UpdateSubsitutionBindings, which itself refuses the placeholders; for every other
        ''' parameter type a placeholder or empty table selection only removes the existing binding.
        ''' </summary>
        Private Sub On_CmbTable_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim currentSubst As CodeSubstitution = GetCurrentSubstitution()
            If currentSubst.TypeParam = "TableName" Then
                Dim selectedItem As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem
                If Not IsNothing(selectedItem) Then
                    UpdateSubsitutionBindings(DatabaseTableFieldGroup1.tblDBGroup.cmbTable, GetCurrentSubstitution)
                End If
            Else
                Dim selectedText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem
                If Not IsNothing(selectedText) Then
                    If StringUtils.InvariantUCase(selectedText.Value).Equals(StringUtils.InvariantUCase("<Please select a table>")) Then
                        RemoveFromSubstitution(GetCurrentKey())
                    End If
                Else
                    RemoveFromSubstitution(GetCurrentKey())
                End If
            End If

        End Sub

        ''' <summary>
        ''' Acts only for FieldName parameters: a real field is bound at once, while the placeholder
        ''' or an empty selection disables Finish and leaves any earlier binding in place.
        ''' </summary>
        Private Sub On_CmbField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            Dim currentSubst As CodeSubstitution = GetCurrentSubstitution()
            If currentSubst.TypeParam = "FieldName" Then
                Dim selectedItem As RichListItem = DatabaseTableFieldGroup1.cmbField.SelectedItem
                If Not IsNothing(selectedItem) AndAlso Not StringUtils.InvariantUCase(selectedItem.Value).Equals(StringUtils.InvariantUCase("<Please select a field>")) Then
                    Me.UpdateSubsitutionBindings(DatabaseTableFieldGroup1.cmbField, GetCurrentSubstitution())
                Else
                    EnableFinishStep(False)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Removes a binding only when the key is present; an empty key from GetCurrentKey never
        ''' matches a stored binding, so nothing happens without a selected parameter.
        ''' </summary>
        Private Sub RemoveFromSubstitution(ByVal key As String)
            If SubstitutionBindings.ContainsKey(key) Then
                SubstitutionBindings.Remove(key)
            End If

        End Sub

        ''' <summary>
        ''' Returns the selected parameter's Value, which is the binding key, or "" when nothing is
        ''' selected in lstSubstitutions.
        ''' </summary>
        Private Function GetCurrentKey() As String
            Dim key As String = ""

            Dim SelectedItem As WebControls.ListItem = lstSubstitutions.SelectedItem
            If (Not IsNothing(SelectedItem)) Then
                key = SelectedItem.Value
            End If
            Return key
        End Function

        ''' <summary>
        ''' Runs when a TableName parameter is selected. If the parameter has no binding, or one
        ''' without a connection, the table already showing in the combo is bound at once unless it
        ''' is the placeholder. The field row is then hidden, the table info tip shows the parameter
        ''' description, and all three combos are enabled.
        ''' </summary>
        Private Sub TableNameSelected(ByVal tableInfo As String)

            Dim selectedItem As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem
            ' A missing key yields Nothing from the Hashtable; the OrElse makes sure the
            ' DirectCast below only runs on an existing binding.
            Dim bool As Boolean = IsNothing(SubstitutionBindings(GetCurrentKey()))
            If bool OrElse IsNothing(DirectCast(SubstitutionBindings(GetCurrentKey()), SubstitutionVariableInformation).Connection) Then
                If Not IsNothing(selectedItem) AndAlso Not StringUtils.InvariantUCase(selectedItem.Value).Equals(StringUtils.InvariantUCase("<Please select a table>")) Then
                    Me.UpdateSubsitutionBindings(DatabaseTableFieldGroup1.tblDBGroup.cmbTable, GetCurrentSubstitution)
                End If
            End If

            DatabaseTableFieldGroup1.lblField.Visible = False
            DatabaseTableFieldGroup1.InfoTipField.Visible = False
            DatabaseTableFieldGroup1.tblDBGroup.InfoTipTable.InfoText = tableInfo
            DatabaseTableFieldGroup1.cmbField.Visible = False

            DatabaseTableFieldGroup1.tblDBGroup.cmbServers.Enabled = True
            DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.Enabled = True
            DatabaseTableFieldGroup1.tblDBGroup.cmbTable.Enabled = True

        End Sub

        ''' <summary>
        ''' Two items are taken to be the placeholder plus a single field, so index 1 selects that
        ''' one field without asking; with any other count the placeholder is reselected and the
        ''' user has to choose.
        ''' </summary>
        Private Sub ResetFieldDropDown()
            If DatabaseTableFieldGroup1.cmbField.Items.Count = 2 Then
                ' only set one field to select if there is only one field in that table
                DatabaseTableFieldGroup1.cmbField.SelectedIndex = 1
            Else
                DatabaseTableFieldGroup1.SelectField("<Please select a field>")
            End If
        End Sub

        ''' <summary>
        ''' Runs when a FieldName parameter is selected. The field combo is reset only when no
        ''' binding exists, so an existing choice is not overwritten before
        ''' lstSubstitutions_SelectedIndexChanged restores the saved server, database, table and
        ''' field right after this call. The field row is then shown with the parameter description
        ''' as its info tip.
        ''' </summary>
        Private Sub FieldNameSelected(ByVal fieldInfo As String)

            If IsNothing(SubstitutionBindings(GetCurrentKey())) Then
                ResetFieldDropDown()
            End If

            DatabaseTableFieldGroup1.lblField.Visible = True
            DatabaseTableFieldGroup1.InfoTipField.Visible = True
            DatabaseTableFieldGroup1.InfoTipField.InfoText = fieldInfo
            DatabaseTableFieldGroup1.cmbField.Visible = True

            DatabaseTableFieldGroup1.tblDBGroup.cmbServers.Enabled = True
            DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.Enabled = True
            DatabaseTableFieldGroup1.tblDBGroup.cmbTable.Enabled = True

        End Sub

        Private _XmlSerializer As ImlParser.LanrodexXmlSerializer
        Private Property XmlSerializer() As ImlParser.LanrodexXmlSerializer
            Get
                Return _XmlSerializer
            End Get
            Set(ByVal Value As ImlParser.LanrodexXmlSerializer)
                _XmlSerializer = Value
            End Set
        End Property

        Private _NameSpaceMgr As XmlNamespaceManager
        Private Property NameSpaceMgr() As XmlNamespaceManager
            Get
                Return _NameSpaceMgr
            End Get
            Set(ByVal Value As XmlNamespaceManager)
                _NameSpaceMgr = Value
            End Set
        End Property

        ''' <summary>
        ''' Looks up the compositor for the dialog's RecordControlName and stores it in
        ''' RecordTableControl; OnShowStep calls it before building any lists, so the class
        ''' preselection uses the page the wizard was opened from. An empty name or an unknown
        ''' compositor leaves the previous value.
        ''' </summary>
        Private Sub SetRecordTableCompositor()

            If CustomizationWizardDialog.Instance.RecordControlName <> "" Then

                Dim ifExists As Boolean = CustomizationWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(CustomizationWizardDialog.Instance.RecordControlName)
                If ifExists Then
                    Dim attGroup As Cdf.ComponentAttributeGroup = CustomizationWizardDialog.Instance.ComponentDefinition.GetCompositor(CustomizationWizardDialog.Instance.RecordControlName, False)
                    RecordTableControl = attGroup
                End If
            End If

        End Sub

        ''' <summary>
        ''' Picks the class name to preselect: a "Record" compositor always gives its control class
        ''' name; any other type gives the item template record control id when a record class is
        ''' wanted, else the control class name. With no compositor it returns "", which
        ''' FindItemWithValue turns into -1, meaning no selection.
        ''' </summary>
        Private Function GetRecordTableControlClass(ByVal isRecordControl As Boolean) As String
            If Not RecordTableControl Is Nothing Then
                If RecordTableControl.GetAttribute("Type", Nothing) = "Record" Then
                    Return NamingPolicy.GetControlClassName(CustomizationWizardDialog.Instance.RecordControlName)
                ElseIf isRecordControl Then
                    Return NamingPolicy.GetItemTemplateRecordControlId(CustomizationWizardDialog.Instance.RecordControlName)
                Else
                    Return NamingPolicy.GetControlClassName(CustomizationWizardDialog.Instance.RecordControlName)
                End If
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Construction order: PreInitializeCertainComponents creates the database group and starts
        ''' loading connections before InitializeComponent builds the designer controls,
        ''' PostInitializeCertainComponents then places the group into its panel, the syntax file
        ''' for the configured code language is loaded, and finally the group's events are hooked.
        ''' </summary>
        Friend Sub New()
            MyBase.New()
            PreInitializeCertainComponents()

            InitializeComponent()

            PostInitializeCertainComponents()

            ' Directory holding the syntax definitions, combined from the "LanguageSyntax" folder
            ' name.
            Dim languageSyntaxPath As String = SharedUtils.GetCombinedPath("LanguageSyntax", "", "")
            ActiproSoftware.SyntaxEditor.SyntaxEditorUtils.LoadSyntaxFile(custParamStepSyntaxEditor, AppInfoSettings.Current.GetCodeLanguageFromString(), languageSyntaxPath, CommonUtils.GetCodeCustomizationsPath("", ""), Nothing)

            ' Add any initialization after the InitComponents() call.

            CustomizeDBTableGrp()
        End Sub

        ''' <summary>
        ''' Creates the database/table/field group and starts filling it from every connection found
        ''' in the application directory, using the shared schema manager; the ArrayList is
        ''' converted to a typed DatabaseConnection array because that is what the group takes.
        ''' </summary>
        Private Sub PreInitializeCertainComponents()
            DatabaseTableFieldGroup1 = New DatabaseTableFieldGroup
            Dim connectionList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
            Dim connList As BaseClasses.Configuration.DatabaseConnection() = _
                CType(connectionList.GetArrayList().ToArray(GetType(BaseClasses.Configuration.DatabaseConnection)), BaseClasses.Configuration.DatabaseConnection())
            DatabaseTableFieldGroup1.StartPopulatingDBTblFldGrp(SchemaManagement.Common.SchemaMgr, connList, Nothing)
        End Sub

        ''' <summary>
        ''' Docks the group at the top-left of pnlDatabaseTableFieldGrp with a fixed 448 by 104
        ''' size; SuspendLayout and ResumeLayout(False) batch these changes without forcing an
        ''' immediate layout pass.
        ''' </summary>
        Private Sub PostInitializeCertainComponents()
            pnlDatabaseTableFieldGrp.SuspendLayout()

            OpenFileDialog.Title = "Select the file"
            pnlDatabaseTableFieldGrp.Controls.Add(Me.DatabaseTableFieldGroup1)
            Me.DatabaseTableFieldGroup1.Location = New System.Drawing.Point(0, 0)
            Me.DatabaseTableFieldGroup1.Name = "DatabaseTableFieldGroup1"
            Me.DatabaseTableFieldGroup1.Size = New System.Drawing.Size(448, 104)
            Me.DatabaseTableFieldGroup1.TabIndex = 0
            pnlDatabaseTableFieldGrp.ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' At page load restore the Substitution Bindings data structures
        ''' and Syntax Editor text
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)

            ' A fresh, empty table on every load, so no binding carries over from an earlier
            ' instance of the step.
            SubstitutionBindings = New Hashtable

            ' bind the Syntax control to the Syntax Editor, because the actual designer won't work if bound
            ' to the property
            SetUpSyntaxBox()

            ' Baseline for the file-path comparison that OnShowStep uses to decide whether the
            ' bindings still apply.
            _currentCustomization = CustomizationWizardDialog.Instance.Customization
        End Sub

        ''' <summary>
        ''' Hands this step's editor to the base class as CustBaseSyntaxEditor before turning on
        ''' find, so find works on the preview editor.
        ''' </summary>
        Private Sub SetUpSyntaxBox()
            CustBaseSyntaxEditor = custParamStepSyntaxEditor
            EnableSyntaxBoxFind()
        End Sub

        ''' <summary>
        ''' Empties the parameter list, the value list box, the description and the combo boxes
        ''' before OnShowStep refills them; any exception makes it return False instead of True.
        ''' </summary>
        Private Function InitializeControls() As Boolean
            Try
                lstSubstitutions.Items.Clear()
                lbxSubstitutionValues.Items.Clear()
                lblDescription.Text = ""
                cmbChildControl.Items.Clear()
                cmbParentControl.Items.Clear()
                cmbField.Items.Clear()
                cmbTable.Items.Clear()
                lbxSubstitutionValues.Items.Clear()
                Return True
            Catch ex As Exception

                Return False

            End Try
        End Function

        ''' <summary>
        ''' Prepares the step each time it is shown: it resolves the record/table compositor,
        ''' rebuilds the parameter list for the current framework, either hides the panels when
        ''' there is nothing to bind or selects the first parameter, and loads the code preview.
        ''' </summary>
        Public Overrides Sub OnShowStep(ByVal e As TSWizards.ShowStepEventArgs)

            ' Here we get a chance to setup the control when the step is being 
            ' activated.

            Dim custWizard As CustomizationWizard = CType(Wizard, CustomizationWizard)
            ' Set on the CustomizationWizard type itself, not on the custWizard instance.
            CustomizationWizard.SkipFirstStep = True

            'We need to know what file we will be placing our code in.
            SetRecordTableCompositor()

            InitializeControls()

            If Not CustomizationWizardDialog.Instance.Customization Is Nothing Then
                'We will set the substitution bindings to empty if we get a new customization or the user
                'changes the customization while keeping the wizard dialog open.
                If _currentCustomization.FilePath <> CustomizationWizardDialog.Instance.Customization.FilePath Then
                    _currentCustomization = CustomizationWizardDialog.Instance.Customization
                    SubstitutionBindings = New Hashtable
                End If

                ' The framework option is upper-cased once; a substitution with no Framework is
                ' always listed, otherwise it is listed only when its Framework matches
                ' case-insensitively, for example "net20" against an option value of "NET20".
                Dim CurrentFramework As String = StringUtils.InvariantUCase(CStr(AppInfoSettings.Current.GetOptionValue("FrameworkVersion", Nothing, Cdf.Constants.DeviceSizeEnum.Large)))
                For Each aSubst As CodeSubstitution In CustomizationWizardDialog.Instance.Customization.Substitutions
                    If IsNothing(aSubst.Framework) OrElse StringUtils.InvariantUCase(aSubst.Framework).Equals(CurrentFramework) Then
                        ' Text and value both start as NameParam; UpdateSubsitutionBindings later
                        ' rewrites only the text to "name = value", so Value remains the binding
                        ' key.
                        lstSubstitutions.Items.Add(New WebControls.ListItem(aSubst.NameParam, aSubst.NameParam))
                    End If
                Next
            Else
                SubstitutionBindings = New Hashtable
            End If

            ' With no parameters to bind, the panels are hidden and Next and Finish are enabled
            ' straight away.
            If lstSubstitutions.Items.Count = 0 Then
                pnlMain.Visible = False
                lblSubstitutionsLabel.Visible = False
                pnlCode.Visible = False
                StepDescription = "There are no variable substitutions required. Press Next to continue."
                Wizard.NextEnabled = True
                EnableFinishStep(True)
            Else
                If lstSubstitutions.Items.Count > 0 Then
                    ' Selecting index 0 raises lstSubstitutions_SelectedIndexChanged, which fills
                    ' the value panel for the first parameter; that may also bind a preselected
                    ' value.
                    lstSubstitutions.SelectedIndex = 0
                End If
                pnlMain.Visible = True
                lblSubstitutionsLabel.Visible = True
                pnlCode.Visible = True
                'restore step description
                StepDescription = "Select parameter substitutions for this customization"
            End If

            ' Raw fragments, without substitution, are loaded unless the code was already updated
            ' for this same file. On the first showing _customizationName is empty, so this text
            ' always replaces any substituted preview produced by the selection above.
            If Not CustomizationWizardDialog.Instance.Customization Is Nothing AndAlso Not (_codeUpdated AndAlso _customizationName <> "" AndAlso CustomizationWizardDialog.Instance.Customization.FilePath = _customizationName) Then
                Dim content As String = CustomizationWizardDialog.CollectCodeFragments(CustomizationWizardDialog.Instance.Customization, False)
                custParamStepSyntaxEditor.Document.Text = content
                _customizationName = CustomizationWizardDialog.Instance.Customization.FilePath
            End If

            EnableFinishStep(True)

        End Sub

        ''' <summary>
        ''' Finds the substitution whose NameParam matches the selected parameter's Value, ignoring
        ''' case, and takes the first match. It searches every substitution of the customization,
        ''' including ones filtered out by framework, and returns Nothing when none matches; a
        ''' selected item must exist because its Value is read directly.
        ''' </summary>
        Private Function GetCurrentSubstitution() As CodeSubstitution
            Dim SelectedItem As WebControls.ListItem = lstSubstitutions.SelectedItem

            For Each aSub As CodeSubstitution In CustomizationWizardDialog.Instance.Customization.Substitutions
                If StringUtils.InvariantLCase(aSub.NameParam) = StringUtils.InvariantLCase(SelectedItem.Value) Then
                    Return aSub
                End If
            Next

            Return Nothing
        End Function

        Friend Function FindNode(ByVal parent As XmlNode, ByVal type As String, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlNode
            Dim xpathString As String
            xpathString = ".//GEN:*"
            If Not type.Equals("") Then
                xpathString = ".//GEN:" + StringUtils.InvariantUCase(type.ToUpper())
            End If
            If Not name Is Nothing AndAlso name.Trim() <> "" Then
                xpathString = xpathString + "[@GEN:NAME='" + name + "']"
            End If
            Return parent.SelectSingleNode(xpathString, nameSpaceMgr)
        End Function

        ''' <summary>
        ''' Same XPath scheme as FindNode but with no element type and SelectNodes, so it returns
        ''' every descendant GEN element, optionally only those whose GEN:NAME equals name.
        ''' </summary>
        Friend Function FindAllElements(ByVal parent As XmlNode, ByVal name As String, ByVal nameSpaceMgr As XmlNamespaceManager) As XmlNodeList
            Dim xpathString As String
            xpathString = ".//GEN:*"
            If Not name Is Nothing AndAlso name.Trim() <> "" Then
                xpathString = xpathString + "[@GEN:NAME='" + name + "']"
            End If
            Return parent.SelectNodes(xpathString, nameSpaceMgr)
        End Function

        ''' <summary>
        ''' Only the upper-case names "TEMPLATE" and "GROUP" are rejected; every other local name
        ''' counts as a usable child element for PopulateChildControlList.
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
        ''' Lists every FieldValue attribute group that has both Table and Field attributes. The
        ''' text shows "Name (Table.Field)", for example "CustomerID (Orders.CustomerID)", while the
        ''' value, which becomes the binding, is just the Name.
        ''' </summary>
        Private Sub ShowAvailableFieldValues()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            'Here we want to show all FieldValueDisplayers on the page
            'that have a table and field property.
            For Each attGroup As Cdf.ComponentAttributeGroup In CustomizationWizardDialog.Instance.ComponentDefinition.GetAttributeGroups.Values
                If attGroup.GetAttribute("Type", Nothing) = "FieldValue" Then
                    If attGroup.IsAttributePresent("Table") AndAlso attGroup.IsAttributePresent("Field") Then
                        Dim tableField As String = " (" & attGroup.GetAttribute("Table", Nothing) & "." & attGroup.GetAttribute("Field", Nothing) & ")"
                        Dim item As New WebControls.ListItem(attGroup.GetAttribute("Name", Nothing) & tableField, attGroup.GetAttribute("Name", Nothing))
                        lbxSubstitutionValues.Items.Add(item)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Switches to the file panel and shows the current parameter's bound value, if any, in
        ''' lblBrowsedFileInfo; additionalDesc fills lblAdditionalDesc, and Nothing blanks it.
        ''' </summary>
        Private Sub EnableFileBrowsePanel(ByVal additionalDesc As String)

            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.OpenFileDialog)
            lblBrowsedFileInfo.Text = ""
            Dim substInfo As SubstitutionVariableInformation = DirectCast(SubstitutionBindings(lstSubstitutions.SelectedItem.value), SubstitutionVariableInformation)
            If Not (substInfo Is Nothing) Then
                Dim substFileName As String = substInfo.SubstitutionValue
                lblBrowsedFileInfo.Text = substFileName
            End If

            If Not IsNothing(additionalDesc) Then
                lblAdditionalDesc.Text = additionalDesc
            Else
                lblAdditionalDesc.Text = ""
            End If


        End Sub

        ''' <summary>
        ''' Lists every attribute group of type Table, shown as "Name (Table)" with the bare Name as
        ''' its value.
        ''' </summary>
        Private Sub ShowAvailableTableComponents()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            For Each attGroup As Cdf.ComponentAttributeGroup In CustomizationWizardDialog.Instance.ComponentDefinition.GetAttributeGroups.Values
                If attGroup.GetAttribute("Type", Nothing) = "Table" Then
                    Dim tableField As String = " (" & attGroup.GetAttribute("Table", Nothing) & ")"
                    Dim item As New WebControls.ListItem(attGroup.GetAttribute("Name", Nothing) & tableField, attGroup.GetAttribute("Name", Nothing))
                    lbxSubstitutionValues.Items.Add(item)
                End If
            Next

        End Sub


        ''' <summary>
        ''' Lists FieldSort and Literal groups. When both Table and Field properties exist, their
        ''' resolved values are appended as " (Table.Field)"; otherwise only the name is shown. The
        ''' value is always the bare Name.
        ''' </summary>
        Private Sub ShowAvailableFieldLabels()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            For Each attGroup As Cdf.ComponentAttributeGroup In CustomizationWizardDialog.Instance.ComponentDefinition.GetAttributeGroups.Values
                If attGroup.GetAttribute("Type", Nothing) = "FieldSort" OrElse attGroup.GetAttribute("Type", Nothing) = "Literal" Then
                    Dim strTableField As String
                    If attGroup.IsPropertyExists("Table", False) AndAlso attGroup.IsPropertyExists("Field", False) Then
                        Dim tableProp As String = CommonUtils.GetResolvedValue(attGroup.GetProperty("Table", True), True)
                        Dim fieldProp As String = CommonUtils.GetResolvedValue(attGroup.GetProperty("Field", True), True)
                        strTableField = " (" & tableProp & "." & fieldProp & ")"
                    Else
                        strTableField = ""
                    End If
                    Dim item As New WebControls.ListItem(attGroup.GetAttribute("Name", Nothing) & strTableField, attGroup.GetAttribute("Name", Nothing))
                    lbxSubstitutionValues.Items.Add(item)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Lists every Button group by name; the type and name locals are read on each pass but the
        ''' filter reads the attribute again.
        ''' </summary>
        Private Sub ShowAvailableButtons()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            Dim type As String
            Dim name As String
            For Each attGroup As Cdf.ComponentAttributeGroup In CustomizationWizardDialog.Instance.ComponentDefinition.GetAttributeGroups.Values
                type = attGroup.GetAttribute("Type", Nothing)
                name = attGroup.GetAttribute("Name", Nothing)
                If attGroup.GetAttribute("Type", Nothing) = "Button" Then
                    Dim item As New WebControls.ListItem(attGroup.GetAttribute("Name", Nothing), attGroup.GetAttribute("Name", Nothing))
                    lbxSubstitutionValues.Items.Add(item)
                End If
            Next

            ' Preselects the button the wizard was opened from. FindItemWithValue returns -1 when
            ' that name is not listed, which clears the selection; _codeUpdated is set either way.
            If CustomizationWizardDialog.Instance.ControlName <> "" Then
                lbxSubstitutionValues.SelectedIndex = FindItemWithValue(lbxSubstitutionValues, CustomizationWizardDialog.Instance.ControlName)
                _codeUpdated = True
            End If
        End Sub


        ''' <summary>
        ''' Used for Control, TableControl and RecordControl parameters: every attribute group that
        ''' has both a Name and a Type is offered, with the name as both text and value.
        ''' </summary>
        Private Sub ShowAvailableControls()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            For Each attGroup As Cdf.ComponentAttributeGroup In CustomizationWizardDialog.Instance.ComponentDefinition.GetAttributeGroups.Values
                If attGroup.IsAttributePresent("Name") AndAlso attGroup.IsAttributePresent("Type") Then
                    Dim item As New WebControls.ListItem(attGroup.GetAttribute("Name", Nothing), attGroup.GetAttribute("Name", Nothing))
                    lbxSubstitutionValues.Items.Add(item)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Lists class names taken from the current design page's tags. For a record class it first
        ''' adds the control class name of each GEN:Record tag that has a compositor; then each
        ''' GEN:Table tag with a compositor adds its control class name, or its item template record
        ''' control id when a record class is wanted. Tags without a compositor are skipped.
        ''' </summary>
        Private Sub ShowAvailableRecordTableControlClasses(ByVal isRecordControl As Boolean)
            Dim page As DesignAndPreviewPage = Main.MainForm.Instance.CurrentDesignAndPreviewPage

            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()
            Dim type As String = "table"
            If isRecordControl Then
                type = "record"
                Dim records As Parser.Tag() = page.GetSubNodeParserTag(Nothing, False, False, "GEN:Record")
                Dim i As Integer
                For i = 0 To records.Length - 1
                    Dim record As Parser.Tag = records(i)
                    Dim idName As String = record.GetAttribute("Name")
                    Dim ifExists As Boolean = CustomizationWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(idName)
                    If ifExists Then
                        Dim RecordClassName As String = NamingPolicy.GetControlClassName(idName)
                        Dim foundItem As New WebControls.ListItem(RecordClassName, RecordClassName)
                        lbxSubstitutionValues.Items.Add(foundItem)
                    End If
                Next
            End If

            Dim tables As Parser.Tag() = page.GetSubNodeParserTag(Nothing, False, False, "GEN:Table")
            Dim j As Integer
            For j = 0 To tables.Length - 1
                Dim table As Parser.Tag = tables(j)
                Dim idName As String = table.GetAttribute("Name")
                Dim ifExists As Boolean = CustomizationWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(idName)
                If ifExists Then
                    Dim TableControlClassName As String = NamingPolicy.GetControlClassName(idName)

                    If isRecordControl Then
                        Dim RecordControlClassName As String = NamingPolicy.GetItemTemplateRecordControlId(idName)
                        TableControlClassName = RecordControlClassName
                    End If
                    Dim foundItem2 As New WebControls.ListItem(TableControlClassName, TableControlClassName)
                    lbxSubstitutionValues.Items.Add(foundItem2)
                End If
            Next

            ' Preselects the class from GetRecordTableControlClass; if nothing matches, the
            ' selection is cleared.
            If lbxSubstitutionValues.Items.Count > 0 Then
                lbxSubstitutionValues.SelectedIndex = FindItemWithValue(lbxSubstitutionValues, GetRecordTableControlClass(isRecordControl))
                _codeUpdated = True
            End If

            ' An empty result gets one explanatory entry, for example "There are no records on
            ' this page", whose INVALID_VALUE makes UpdateSubsitutionBindings ignore it.
            If lbxSubstitutionValues.Items.Count = 0 Then
                lbxSubstitutionValues.Items.Add(New WebControls.ListItem("There are no " & type & "s" & " on this page", INVALID_VALUE))
            End If

        End Sub


        ''' <summary>
        ''' Lists FieldFilter and DateFilter groups, but only those whose name resolves to a tree
        ''' node with a parser tag on the current design page; the others are left out.
        ''' </summary>
        Private Sub ShowAvailableFilters()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            For Each attGroup As Cdf.ComponentAttributeGroup In CustomizationWizardDialog.Instance.ComponentDefinition.GetAttributeGroups.Values
                If attGroup.IsAttributePresent("Name") AndAlso attGroup.IsAttributePresent("Type") Then
                    If attGroup.GetAttribute("Type", Nothing) = "FieldFilter" OrElse attGroup.GetAttribute("Type", Nothing) = "DateFilter" Then
                        Dim node As TreeNode = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetTreeNode(attGroup.GetAttribute("Name", Nothing))
                        Dim tag As Parser.Tag = DesignAndPreviewPage.GetParserTagFromNode(node)
                        If Not tag Is Nothing Then
                            Dim item As New WebControls.ListItem(attGroup.GetAttribute("Name", Nothing), attGroup.GetAttribute("Name", Nothing))
                            lbxSubstitutionValues.Items.Add(item)
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Set to True by lstSubstitutions_SelectedIndexChanged whenever a TableName or FieldName
        ''' parameter is selected.
        ''' </summary>
        Private _checkIfTableIsLinked As Boolean = False

        Friend Property CheckIfTableIsLinked() As Boolean
            Get
                Return _checkIfTableIsLinked
            End Get
            Set(ByVal Value As Boolean)
                _checkIfTableIsLinked = Value
            End Set
        End Property

        ''' <summary>
        ''' Lists the tables currently linked in the schema manager with the first character
        ''' upper-cased, for example "orders" becomes "Orders"; an empty name stays empty. Each
        ''' item's text doubles as its value.
        ''' </summary>
        Private Sub ShowAvailableLinkedTables()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            For Each linkedTable As SchemaManagement.XmlTableDefinition In SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinitions(False)
                Dim tableText As String = ""
                For i As Integer = 0 To linkedTable.TableName.Length - 1
                    If i = 0 Then
                        tableText += StringUtils.InvariantUCase(linkedTable.TableName.Substring(i, 1))
                    Else
                        tableText += linkedTable.TableName.Substring(i, 1)
                    End If
                Next i

                Dim item As New WebControls.ListItem(tableText)
                lbxSubstitutionValues.Items.Add(item)
            Next
        End Sub

        ''' <summary>
        ''' Field names are chosen through the table/field selector, which also restores an existing
        ''' binding.
        ''' </summary>
        Private Sub ShowAvailableFieldNames()
            ShowTableFieldSelector()
        End Sub

        ''' <summary>
        ''' Offers the names of BaseColumn.ColumnTypes for a fixed list of integer values, in the
        ''' order written; each item's text is also its value, so the enum name itself becomes the
        ''' binding.
        ''' </summary>
        Private Sub ShowAvailableColumnTypes()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(20, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(17, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(7, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(11, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(2, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(6, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(10, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(18, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(21, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(1, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(19, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(3, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(9, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(22, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(15, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(14, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(13, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(8, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
            lbxSubstitutionValues.Items.Add(New WebControls.ListItem(CType(12, BaseClasses.Data.BaseColumn.ColumnTypes).ToString))
        End Sub

        ''' <summary>
        ''' Lists only FieldValue groups whose FieldDisplayStyle is DropDownList, shown as "Name
        ''' (Table.Field)" with the Name as value.
        ''' </summary>
        Private Sub ShowAvailableDropDownListControls()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            'only show DropDownLists
            For Each attGroup As Cdf.ComponentAttributeGroup In CustomizationWizardDialog.Instance.ComponentDefinition.GetAttributeGroups.Values
                If attGroup.GetAttribute("Type", Nothing) = "FieldValue" Then

                    If attGroup.GetAttribute("FieldDisplayStyle", Nothing) = "DropDownList" Then
                        Dim tableField As String = " (" & attGroup.GetAttribute("Table", Nothing) & "." & attGroup.GetAttribute("Field", Nothing) & ")"
                        Dim item As New WebControls.ListItem(attGroup.GetAttribute("Name", Nothing) & tableField, attGroup.GetAttribute("Name", Nothing))
                        lbxSubstitutionValues.Items.Add(item)
                    End If
                End If
            Next

        End Sub

        ''' <summary>
        ''' Offers the substitution's own SpecifiedItems, each as both text and value; the list
        ''' stays empty when the selected name has no substitution.
        ''' </summary>
        Private Sub ShowSpecifiedItems()

            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            Dim selectedSubst As CodeSubstitution = CustomizationWizardDialog.Instance.Customization.GetCodeSubstitution(CStr(lstSubstitutions.SelectedItem.value))

            If Not (selectedSubst Is Nothing) Then

                Dim fname As String

                For Each fname In selectedSubst.SpecifiedItems
                    Dim item As New WebControls.ListItem(fname)
                    lbxSubstitutionValues.Items.Add(item)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Lists the .rpt files that GetFilesOfPattern finds under the application directory. The
        ''' text is the part after the last backslash, so "Reports\Sales.rpt" shows as "Sales.rpt",
        ''' while the full path is the value that gets bound.
        ''' </summary>
        Private Sub ShowCrystalReportFilesInProject()
            SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.SubstitutionValuesListBox)
            lbxSubstitutionValues.Items.Clear()

            Dim selectedSubst As CodeSubstitution = CustomizationWizardDialog.Instance.Customization.GetCodeSubstitution(CStr(lstSubstitutions.SelectedItem.value))

            If Not (selectedSubst Is Nothing) Then
                Dim extensionStr As String = ".rpt"
                Dim reportFileList As ArrayList = ApplicationFunctions.GetFilesOfPattern(SharedUtils.GetApplicationDirectory(), "*.rpt", True)
                Dim fullReportFileName As String
                Dim reportFilename As String

                For i As Integer = 0 To reportFileList.Count - 1
                    fullReportFileName = CStr(reportFileList.Item(i))
                    reportFilename = fullReportFileName.Substring(fullReportFileName.LastIndexOf("\") + 1)
                    lbxSubstitutionValues.Items.Add(New WebControls.ListItem(reportFilename, fullReportFileName))
                Next
            End If

        End Sub

        ''' <summary>
        ''' Exactly one of the two panels is visible: the database group for TableName and FieldName
        ''' parameters, the regular value panel for all others.
        ''' </summary>
        Private Sub ShowAppropriatePanel(ByVal isDBTableGrpVisible As Boolean)
            pnlDatabaseTableFieldGrp.Visible = isDBTableGrpVisible
            pnlRegularSubstitutions.Visible = Not isDBTableGrpVisible
        End Sub

        ''' <summary>
        ''' Fills the value panel for the newly selected parameter according to its TypeParam, then
        ''' puts back any existing binding. A TypeParam not listed here only updates the
        ''' description.
        ''' </summary>
        Private Sub lstSubstitutions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSubstitutions.SelectedIndexChanged

            Dim SelectedSubst As CodeSubstitution = GetCurrentSubstitution()

            If Not SelectedSubst Is Nothing Then
                lblDescription.Text = SelectedSubst.DescriptionParam
                Select Case SelectedSubst.TypeParam
                    Case "Button"
                        ShowAvailableButtons()
                        ShowAppropriatePanel(False)
                    Case "ColumnType"
                        ShowAvailableColumnTypes()
                        ShowAppropriatePanel(False)
                    Case "Control", "TableControl", "RecordControl"
                        ShowAvailableControls()
                        ShowAppropriatePanel(False)
                    Case "FieldLabel"
                        ShowAvailableFieldLabels()
                        ShowAppropriatePanel(False)
                    Case "FieldName"
                        ShowAppropriatePanel(True)
                        FieldNameSelected(SelectedSubst.DescriptionParam)
                        CheckIfTableIsLinked = True
                    Case "FieldValue"
                        ShowAvailableFieldValues()
                        ShowAppropriatePanel(False)
                    Case "Filter"
                        ShowAvailableFilters()
                        ShowAppropriatePanel(False)
                    Case "DropDownList"
                        ShowAvailableDropDownListControls()
                        ShowAppropriatePanel(False)
                    Case "Table"
                        ShowAvailableTableComponents()
                        ShowAppropriatePanel(False)
                    Case "TableName"
                        ShowAppropriatePanel(True)
                        TableNameSelected(SelectedSubst.DescriptionParam)
                        CheckIfTableIsLinked = True
                    Case "ListItem"
                        ShowSpecifiedItems()
                        ShowAppropriatePanel(False)
                    Case "CrystalReportsClass"
                        ShowCrystalReportFilesInProject()
                        ShowAppropriatePanel(False)
                    Case "RecordControlClass"
                        ShowAvailableRecordTableControlClasses(True)
                        ShowAppropriatePanel(False)
                    Case "TableControlClass"
                        ShowAvailableRecordTableControlClasses(False)
                        ShowAppropriatePanel(False)
                    Case "File"
                        EnableFileBrowsePanel(SelectedSubst.AdditionalDescription)
                        ShowAppropriatePanel(False)
                End Select

                ' Restoring a binding: list-based types reselect the stored value, or clear the
                ' selection if it is no longer listed. FieldName sets server, database, table and
                ' field from the stored details, and TableName sets server and database and uses
                ' SubstitutionValue as the table; the combos are set from the outermost to the
                ' innermost.
                If SubstitutionBindings(DirectCast(lstSubstitutions.SelectedItem, WebControls.ListItem).Value) IsNot Nothing Then
                    Dim selectedsubstInfo As SubstitutionVariableInformation = DirectCast(SubstitutionBindings(DirectCast(lstSubstitutions.SelectedItem, WebControls.ListItem).Value), SubstitutionVariableInformation)
                    ' This new instance serves only as a provider of FindItemByValue for the combo
                    ' lookups below.
                    Dim baseTable As New tableDatabaseGroup
                    If selectedsubstInfo.SubstitutionType <> "TableName" AndAlso selectedsubstInfo.SubstitutionType <> "FieldName" Then
                        lbxSubstitutionValues.SelectedIndex = FindItemWithValue(lbxSubstitutionValues, selectedsubstInfo.SubstitutionValue)
                    ElseIf selectedsubstInfo.SubstitutionType = "FieldName" Then
                        DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedIndex = baseTable.FindItemByValue(selectedsubstInfo.ServerDisplayName, DatabaseTableFieldGroup1.tblDBGroup.cmbServers)
                        DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedIndex = baseTable.FindItemByValue(selectedsubstInfo.DatabaseName, DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase)
                        DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedIndex = baseTable.FindItemByValue(selectedsubstInfo.TableName, DatabaseTableFieldGroup1.tblDBGroup.cmbTable)
                        DatabaseTableFieldGroup1.cmbField.SelectedIndex = baseTable.FindItemByValue(selectedsubstInfo.SubstitutionValue, DatabaseTableFieldGroup1.cmbField)
                    Else
                        DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedIndex = baseTable.FindItemByValue(selectedsubstInfo.ServerDisplayName, DatabaseTableFieldGroup1.tblDBGroup.cmbServers)
                        DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedIndex = baseTable.FindItemByValue(selectedsubstInfo.DatabaseName, DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase)
                        DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedIndex = baseTable.FindItemByValue(selectedsubstInfo.SubstitutionValue, DatabaseTableFieldGroup1.tblDBGroup.cmbTable)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Every change of the value list, including a cleared selection, goes through
        ''' UpdateSubsitutionBindings; with nothing selected no value is produced and the existing
        ''' binding stays.
        ''' </summary>
        Private Sub lbxSubstitutionValues_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbxSubstitutionValues.SelectedIndexChanged
            UpdateSubsitutionBindings(lbxSubstitutionValues, GetCurrentSubstitution)
        End Sub

        ''' <summary>
        ''' Reads the chosen value from whichever control raised the change and stores it for the
        ''' selected parameter. A list box gives its selected value unless it is INVALID_VALUE. A
        ''' combo holding RichListItem values gives the item value but is flagged invalid when the
        ''' server, database or table combo shows its placeholder, or a FieldName field does. Any
        ''' other combo gives the selected value, and the browse button gives the label text.
        ''' </summary>
        Private Sub UpdateSubsitutionBindings(ByRef controlContainingValues As Control, ByVal currentSubstitution As CodeSubstitution)

            Dim substValue As String
            Dim invalidSelection As Boolean = False
            'Get value out of control and create
            'substitution key for subst along with values
            Dim selectedItem As WebControls.ListItem = lstSubstitutions.SelectedItem
            If TypeOf controlContainingValues Is ListBox Then
                Dim listBoxControl As ListBox = DirectCast(controlContainingValues, ListBox)
                If Not listBoxControl.SelectedItem Is Nothing Then
                    If Not (listBoxControl.SelectedItem.value = INVALID_VALUE) Then
                        substValue = listBoxControl.SelectedItem.value
                    End If
                End If
            ElseIf TypeOf controlContainingValues Is ComboBox Then
                Dim comboBoxControl As ComboBox = DirectCast(controlContainingValues, ComboBox)
                If Not comboBoxControl.SelectedItem Is Nothing Then
                    If TypeOf comboBoxControl.SelectedItem Is RichListItem Then
                        substValue = CType(comboBoxControl.SelectedItem, RichListItem).Value
                        Dim ServerText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedItem
                        Dim DatabaseText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedItem
                        Dim TableText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem

                        If StringUtils.InvariantUCase(ServerText.Value).Equals(StringUtils.InvariantUCase("<Please select a server>")) OrElse _
                          StringUtils.InvariantUCase(DatabaseText.Value).Equals(StringUtils.InvariantUCase("<Please select a database>")) OrElse _
                          StringUtils.InvariantUCase(TableText.Value).Equals(StringUtils.InvariantUCase("<Please select a table>")) Then
                            invalidSelection = True
                        End If
                        If currentSubstitution.TypeParam = "FieldName" AndAlso StringUtils.InvariantUCase(substValue).Equals(StringUtils.InvariantUCase("<Please select a field>")) Then
                            invalidSelection = True
                        End If
                    Else
                        substValue = comboBoxControl.SelectedItem.value
                    End If
                End If
            ElseIf TypeOf controlContainingValues Is Button Then
                Dim buttonControl As Button = DirectCast(controlContainingValues, Button)
                If StringUtils.InvariantUCase(buttonControl.Text).Equals(StringUtils.InvariantUCase(btnBrowse.Text)) Then
                    substValue = lblBrowsedFileInfo.Text
                End If
            End If

            ' substValue stays Nothing when no usable selection was found, and that case is
            ' treated further down as "nothing to store".
            Dim SubstInfo As New SubstitutionVariableInformation(currentSubstitution.TypeParam, substValue)
            ' Table and field bindings also carry the server, database, table and connection, so
            ' they can be restored in lstSubstitutions_SelectedIndexChanged; the database combo's
            ' Info has to hold a DatabaseConnection.
            If currentSubstitution.TypeParam = "TableName" OrElse currentSubstitution.TypeParam = "FieldName" Then
                Dim ServerText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbServers.SelectedItem
                Dim DatabaseText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbDatabase.SelectedItem
                Dim TableText As RichListItem = DatabaseTableFieldGroup1.tblDBGroup.cmbTable.SelectedItem
                SubstInfo.DatabaseConnectionName = CType(DatabaseText.Info, BaseClasses.Configuration.DatabaseConnection).ConnectionName
                SubstInfo.TableName = TableText.Value
                SubstInfo.ServerName = ServerText.Value
                SubstInfo.ServerDisplayName = ServerText.Text
                SubstInfo.DatabaseName = DatabaseText.Value
                SubstInfo.Connection = CType(DatabaseText.Info, BaseClasses.Configuration.DatabaseConnection)
            End If

            ' A valid value replaces the binding; an invalid selection removes it; a Nothing value
            ' from a valid selection leaves the previous binding untouched.
            If Not IsNothing(SubstInfo.SubstitutionValue) AndAlso Not invalidSelection Then
                SubstitutionBindings(selectedItem.Value) = SubstInfo

                Dim bindingInfo As SubstitutionVariableInformation = SubstitutionBindings(selectedItem.Value)
                ' The list entry shows the binding, for example a parameter "ButtonName" bound to
                ' "SaveButton" reads "ButtonName = SaveButton"; its Value remains the key.
                selectedItem.Text = selectedItem.Value & " = " & bindingInfo.SubstitutionValue

                'Set Code preview
                CustomizationWizard.PerformVariableSubstitutions(SubstitutionBindings, Nothing)
                ' The preview is rebuilt from all current bindings at once, so the editor always
                ' shows every bound parameter, not only the one just changed.
                custParamStepSyntaxEditor.Document.Text = CustomizationWizardDialog.CollectCodeFragments(CustomizationWizardDialog.Instance.Customization, True)
            ElseIf invalidSelection Then
                RemoveFromSubstitution(selectedItem.Value)
            End If
            ' Next and Finish are enabled after every update; missing bindings are caught later by
            ' OnValidateStep.
            Wizard.NextEnabled = True

            EnableFinishStep(True)
            EnableFinishStep(True)
        End Sub


        ''' <summary>
        ''' Returns the index of the first item whose value equals val ignoring case, or -1;
        ''' assigning -1 to SelectedIndex clears the selection.
        ''' </summary>
        Private Function FindItemWithValue(ByVal lBox As ListBox, ByVal val As String) As Integer
            Dim foundIndex As Integer = 0

            For Each foundItem As WebControls.ListItem In lBox.Items
                If StringUtils.InvariantLCase(foundItem.Value) = StringUtils.InvariantLCase(val) Then
                    Return foundIndex
                End If
                foundIndex += 1
            Next

            Return -1
        End Function

        Private Sub splitVertical_Move(ByVal sender As Object, ByVal e As System.EventArgs)
        End Sub


        ''' <summary>
        ''' Linear search of _connectionsList by ConnectionName; returns Nothing when the name is
        ''' not there, and needs ShowAvailableTables to have loaded the list first.
        ''' </summary>
        Private Function GetDatabaseConnectionObject(ByVal connectionName As String) As BaseClasses.Configuration.DatabaseConnection

            For Each foundConn As BaseClasses.Configuration.DatabaseConnection In _connectionsList
                If foundConn.ConnectionName = connectionName Then
                    Return foundConn
                End If
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Loads the connection list into cmbDatabase only while the table/field panel is hidden
        ''' and the combo is still empty, with the placeholder first and each connection shown by
        ''' DatabaseName and keyed by ConnectionName. The field row is then always hidden, and the
        ''' table combo is set either to the bound table or to the placeholder.
        ''' </summary>
        Private Sub ShowAvailableTables()
            If Not pnlTableFieldSelector.Visible Then
                If cmbDatabase.Items.Count < 1 Then
                    Dim SchemaMgr As SchemaManagement.SchemaManager = SchemaManagement.Common.SchemaMgr
                    Dim connectionList As New DatabaseConnectionList(SharedUtils.GetApplicationDirectory(), DatabaseConnectionList.RetrievalType.ByDirectory)
                    Dim connList As ArrayList = connectionList.GetArrayList
                    _connectionsList = connList
                    Dim know As IEnumerator = connList.GetEnumerator()
                    cmbDatabase.Items.Clear()
                    cmbDatabase.Items.Add(New WebControls.ListItem(PLEASE_SELECT_STRING))

                    While know.MoveNext()
                        Dim foundConn As BaseClasses.Configuration.DatabaseConnection = DirectCast(know.Current, BaseClasses.Configuration.DatabaseConnection)
                        cmbDatabase.Items.Add(New WebControls.ListItem(foundConn.DatabaseName, foundConn.ConnectionName))

                    End While

                    cmbDatabase.SelectedIndex = 0

                    ' Fills the table list for the item at index 0, which has just been selected.
                    PopulateTableList(CStr(cmbDatabase.SelectedValue))

                    cmbTable.Enabled = False
                    lblTableLabel.Enabled = False
                    _supressFieldListRefresh = False

                End If
                SetVisibilityForSubstitutionValues(SubstitutionValuePanelTypes.TableFieldPanel)
            End If

            cmbField.Enabled = False
            lblFieldLabel.Enabled = False
            cmbField.Visible = False
            lblFieldLabel.Visible = False

            Dim currentSubstValue As SubstitutionVariableInformation = SubstitutionBindings(lstSubstitutions.SelectedItem.value)
            If currentSubstValue Is Nothing Then
                BinderUtils.SetSelectedItemValue(cmbTable, PLEASE_SELECT_STRING, False)
            Else
                Dim substTableName As String = currentSubstValue.SubstitutionValue

                BinderUtils.SetSelectedItemValue(cmbDatabase, currentSubstValue.DatabaseConnectionName, False)
                BinderUtils.SetSelectedItemValue(cmbTable, substTableName, False)

            End If
        End Sub

        ''' <summary>
        ''' Shows the table selector and then the field row. On the first reveal it resets the
        ''' database to the first entry and empties the field list under _supressFieldListRefresh,
        ''' so that reset does not trigger a field reload. It then restores database, table and
        ''' field from the binding, or selects the placeholder field.
        ''' </summary>
        Private Sub ShowTableFieldSelector()
            ShowAvailableTables()
            If Not cmbField.Visible Then
                _supressFieldListRefresh = True
                cmbField.Visible = True
                lblFieldLabel.Visible = True
                If cmbDatabase.Items.Count > 0 Then
                    cmbDatabase.SelectedIndex = 0
                End If

                cmbField.Items.Clear()
                cmbField.Enabled = False
                lblFieldLabel.Enabled = False
                _supressFieldListRefresh = False
            End If

            Dim currentSubstValue As SubstitutionVariableInformation = SubstitutionBindings(lstSubstitutions.SelectedItem.value)
            If currentSubstValue Is Nothing Then
                BinderUtils.SetSelectedItemValue(cmbField, PLEASE_SELECT_STRING, False)
            Else
                Dim substFieldName As String = currentSubstValue.SubstitutionValue

                BinderUtils.SetSelectedItemValue(cmbDatabase, currentSubstValue.DatabaseConnectionName, False)
                BinderUtils.SetSelectedItemValue(cmbTable, currentSubstValue.TableName, False)
                BinderUtils.SetSelectedItemValue(cmbField, substFieldName, False)

            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the table list for a connection: placeholder plus every non-deleted row's
        ''' TABLE_NAME from SchemaLookup, with sorting on, then selects the first entry. An empty
        ''' connection name leaves the combo unchanged.
        ''' </summary>
        Private Sub PopulateTableList(ByVal selectedDatabase As String)

            If (selectedDatabase <> "") Then
                cmbTable.Items.Clear()
                cmbTable.Sorted = True
                cmbTable.Items.Add(New WebControls.ListItem(PLEASE_SELECT_STRING))

                Dim dt As DataTable = Nothing
                dt = SchemaLookup.GetTables(selectedDatabase)

                For Each dr As DataRow In dt.Rows
                    If (dr.RowState <> DataRowState.Deleted) Then
                        Dim tableName As String = CType(dr.Item("TABLE_NAME"), String)

                        cmbTable.Items.Add(New WebControls.ListItem(tableName))
                    End If
                Next

                If cmbTable.Items.Count > 0 Then
                    cmbTable.SelectedIndex = 0
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rebuilds the field list for a table of the selected connection. If the table is
        ''' currently linked in the schema manager, columns come from the wizard's table definition,
        ''' shown by name and valued by their column identifier; otherwise the schema columns are
        ''' offered with their display name as both text and value. An empty table name leaves the
        ''' combo unchanged.
        ''' </summary>
        Private Sub PopulateFieldList(ByVal selectedTable As String)

            If (selectedTable <> "") Then
                cmbField.Items.Clear()
                cmbField.Sorted = True
                cmbField.Items.Add(New WebControls.ListItem(PLEASE_SELECT_STRING))
                Dim isFieldName As Boolean = False
                Dim ov As Object = cmbDatabase.SelectedItem
                Dim databaseName As String = cmbDatabase.SelectedItem.Value
                Dim schemaTableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.SchemaManager.GetTableSchema(selectedTable, databaseName, GetDatabaseConnectionObject(databaseName), False)

                If (Not schemaTableDef Is Nothing AndAlso Not SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(schemaTableDef.TableName) Is Nothing) Then
                    isFieldName = True
                End If

                If Not isFieldName AndAlso Not schemaTableDef Is Nothing Then
                    For Each schemaCol As SchemaManagement.ColumnDefinition In schemaTableDef.GetColumns
                        Dim item As New WebControls.ListItem(schemaCol.DisplayName, schemaCol.DisplayName)
                        cmbField.Items.Add(item)
                    Next
                Else
                    If Not schemaTableDef Is Nothing Then
                        Dim currentTableDef As BaseClasses.Data.TableDefinition = CustomizationWizard.GetTableDefinition(schemaTableDef.TableName)

                        For Each currentCol As BaseClasses.Data.BaseColumn In currentTableDef.Columns
                            Dim columnIdentifier As String = NamingPolicy.GetColumnIdentifier(currentCol)
                            Dim item As New WebControls.ListItem(currentCol.Name, columnIdentifier)
                            cmbField.Items.Add(item)
                        Next
                    End If
                End If

                If cmbField.Items.Count > 0 Then
                    cmbField.SelectedIndex = 0
                End If

            End If
        End Sub

        ''' <summary>
        ''' Fills cmbChildControl with the elements beneath a parent control on the current design
        ''' page that have a compositor. TableControl parameters take every valid element. For other
        ''' types, a parent of type Table is searched with the third flag set, and contType decides
        ''' what is added: All adds everything, Buttons only Button compositors, and DropdownLists
        ''' or any other value adds nothing.
        ''' </summary>
        Private Sub PopulateChildControlList(ByVal selectedParentControl As String, ByVal contType As ControlType)
            Dim page As DesignAndPreviewPage = Main.MainForm.Instance.CurrentDesignAndPreviewPage

            If (selectedParentControl <> "") Then

                cmbChildControl.Items.Clear()
                cmbChildControl.Sorted = True
                cmbChildControl.Items.Add(New WebControls.ListItem(PLEASE_SELECT_STRING))

                Dim items() As Parser.Tag
                Dim i As Integer
                Dim node As TreeNode = page.GetTreeNode(selectedParentControl)
                'Find child nodes within new parent
                Dim p As Parser.Tag = DesignAndPreviewPage.GetParserTagFromNode(node)
                If Not p Is Nothing Then
                    Dim currentSubst As CodeSubstitution = GetCurrentSubstitution()
                    If currentSubst.TypeParam = "TableControl" Then
                        items = page.GetSubNodeParserTag(node, False, False, "")
                        For i = 0 To items.Length - 1
                            Dim pt As Parser.Tag = items(i)
                            If IsValidRecordControlElement(pt.LocalName) Then
                                Dim idName As String = pt.GetAttribute("Name")
                                Dim ifExists As Boolean = CustomizationWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(idName)
                                If ifExists Then
                                    Dim foundItem As New WebControls.ListItem(idName, idName)
                                    cmbChildControl.Items.Add(foundItem)
                                End If
                            End If
                        Next
                    Else
                        Dim localName As String = p.LocalName
                        If localName.ToUpper.Equals("Table".ToUpper) Then
                            items = page.GetSubNodeParserTag(node, False, True, "")
                        Else
                            items = page.GetSubNodeParserTag(node, False, False, "")
                        End If

                        For i = 0 To items.Length - 1
                            Dim pt As Parser.Tag = items(i)
                            If IsValidRecordControlElement(pt.LocalName) Then
                                Dim idName As String = pt.GetAttribute("Name")

                                Dim ifExists As Boolean = CustomizationWizardDialog.Instance.ComponentDefinition.IsCompositorExisting(idName)
                                If ifExists Then
                                    Select Case contType
                                        Case ControlType.DropdownLists
                                            Continue For
                                        Case ControlType.All
                                            Dim foundItem As New WebControls.ListItem(idName, idName)
                                            cmbChildControl.Items.Add(foundItem)
                                        Case ControlType.Buttons
                                            Dim compositorNode As Cdf.ComponentAttributeGroup = CustomizationWizardDialog.Instance.ComponentDefinition.GetCompositor(idName, False)
                                            If compositorNode.GetAttribute("Type", Nothing) = "Button" Then
                                                Dim foundItem As New WebControls.ListItem(idName, idName)
                                                cmbChildControl.Items.Add(foundItem)
                                            End If
                                        Case Else
                                            Continue For
                                    End Select

                                End If
                            End If
                        Next
                    End If

                    ' The dialog's ControlName is preselected when set, otherwise the placeholder.
                    If cmbChildControl.Items.Count > 0 Then
                        If CustomizationWizardDialog.Instance.ControlName <> "" Then
                            BinderUtils.SetSelectedItemValue(cmbChildControl, CustomizationWizardDialog.Instance.ControlName, False)
                        Else
                            BinderUtils.SetSelectedItemValue(cmbChildControl, PLEASE_SELECT_STRING, False)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Brings one of the four value panels to the front and hides the other three. The switch
        ''' only happens when the target is not already visible; otherwise nothing changes.
        ''' </summary>
        Private Sub SetVisibilityForSubstitutionValues(ByVal visibilityType As SubstitutionValuePanelTypes)
            Select Case visibilityType
                Case SubstitutionValuePanelTypes.ControlsPanel
                    If Not pnlControlsSelector.Visible Then
                        pnlControlsSelector.Visible = True
                        pnlControlsSelector.BringToFront()
                        pnlTableFieldSelector.Visible = False
                        lbxSubstitutionValues.Visible = False
                        pnlOpenFileDialog.Visible = False
                    End If
                Case SubstitutionValuePanelTypes.TableFieldPanel
                    If Not pnlTableFieldSelector.Visible Then
                        pnlTableFieldSelector.Visible = True
                        pnlTableFieldSelector.BringToFront()
                        lbxSubstitutionValues.Visible = False
                        pnlControlsSelector.Visible = False
                        pnlOpenFileDialog.Visible = False
                    End If
                Case SubstitutionValuePanelTypes.SubstitutionValuesListBox
                    If Not lbxSubstitutionValues.Visible Then
                        lbxSubstitutionValues.Visible = True
                        lbxSubstitutionValues.BringToFront()
                        pnlTableFieldSelector.Visible = False
                        pnlControlsSelector.Visible = False
                        pnlOpenFileDialog.Visible = False
                    End If
                Case SubstitutionValuePanelTypes.OpenFileDialog
                    If Not pnlOpenFileDialog.Visible Then
                        pnlOpenFileDialog.Visible = True
                        pnlOpenFileDialog.BringToFront()
                        lbxSubstitutionValues.Visible = False
                        pnlTableFieldSelector.Visible = False
                        pnlControlsSelector.Visible = False
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' For TableName parameters a real table is bound at once. For other types it refills or
        ''' empties the field list depending on whether the placeholder is chosen, unless
        ''' _supressFieldListRefresh is set.
        ''' </summary>
        Private Sub cmbTable_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim currentSubst As CodeSubstitution = GetCurrentSubstitution()
            If currentSubst.TypeParam = "TableName" Then
                If cmbTable.SelectedItem.text <> PLEASE_SELECT_STRING Then
                    Me.UpdateSubsitutionBindings(cmbTable, GetCurrentSubstitution())
                End If
            Else
                If _supressFieldListRefresh = False Then

                    If cmbTable.SelectedItem.value = PLEASE_SELECT_STRING Then

                        cmbField.Items.Clear()
                        cmbField.Enabled = False
                        lblFieldLabel.Enabled = False
                    Else
                        lblFieldLabel.Enabled = True
                        cmbField.Enabled = True
                        PopulateFieldList(cmbTable.SelectedItem.value)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Empties and disables the child control list on the placeholder, otherwise enables it and
        ''' fills it with all valid children of the chosen parent; skipped entirely while
        ''' _supressChildControlListRefresh is set.
        ''' </summary>
        Private Sub cmbParentControl_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)

            If _supressChildControlListRefresh = False Then

                If cmbParentControl.SelectedItem.value = PLEASE_SELECT_STRING Then

                    cmbChildControl.Items.Clear()
                    cmbChildControl.Enabled = False
                    lblChildControlLabel.Enabled = False
                Else
                    lblChildControlLabel.Enabled = True
                    cmbChildControl.Enabled = True
                    PopulateChildControlList(cmbParentControl.SelectedItem.value, ControlType.All)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Records on the dialog the source file the customization's code will go into, chosen by
        ''' CustomizationType; types with an empty case, or not listed, leave SafeClassPath as it
        ''' was. The extension follows the configured language, so SignIn in C# gives
        ''' "SignIn.aspx.cs". Table-based types infer the table from the bindings, and framework 2.0
        ''' or 3.5 uses the "Business Layer" folder instead of "Data Access Layer".
        ''' </summary>
        Private Sub SetSourceFilePathInDialog(ByVal cc As CodeCustomization)

            Dim fExt As String
            Dim fileName As String
            If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
                fExt = ".cs"
            Else
                fExt = ".vb"
            End If

            Select Case cc.CustomizationType
                Case "Page"
                Case "DataAccessClass"
                    Dim tableName As String = CType(Wizard, CustomizationWizard).InferTableNameFromVariables(Nothing)
                    Dim xmlTableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

                    If Not xmlTableDef Is Nothing Then
                        fileName = NamingPolicy.GetTableAccessClassFileName(tableName, AppInfoSettings.Current.GetCodeLanguageFromString())
                        If ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() Then
                            CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Business Layer", fileName)
                        Else
                            CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Data Access Layer", fileName)
                        End If
                    Else
                        fileName = tableName & " will be linked and code will be insterted in it."
                        ' A table that is not linked yet is marked with this fixed path, and its
                        ' name is passed on through TableName.
                        CustomizationWizardDialog.Instance.SafeClassPath = "_Not_Yet_Linked_Table"
                        CustomizationWizardDialog.Instance.TableName = tableName
                    End If

                Case "SQLAccessClass"
                    Dim tableName As String = CType(Wizard, CustomizationWizard).InferTableNameFromVariables(Nothing)
                    Dim xmlTableDef As SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)

                    If Not xmlTableDef Is Nothing Then
                        fileName = NamingPolicy.GetTableSqlAccessClassFileName(tableName, AppInfoSettings.Current.GetCodeLanguageFromString())
                        CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Data Access Layer", fileName)
                    Else
                        fileName = tableName & " will be linked and code will be insterted in it."
                        CustomizationWizardDialog.Instance.SafeClassPath = "_Not_Yet_Linked_Table"
                        CustomizationWizardDialog.Instance.TableName = tableName
                    End If

                Case "InstructionsOnly"
                    CustomizationWizardDialog.Instance.SafeClassPath = ""

                Case "SignIn"
                    fileName = "SignIn.aspx" & fExt
                    CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Pages", fileName)

                Case "BasePage"
                    fileName = "BaseApplicationPage" & fExt
                    CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Pages", fileName)

                Case "CSharpPageConstructor"

                Case "CSharpTableControlConstructor"

                Case "CSharpRecordControlConstructor"

                Case "RecordClass"

                    Dim tableName As String = CType(Wizard, CustomizationWizard).InferTableNameFromVariables(Nothing)
                    If (Not tableName Is Nothing) Then
                        fileName = NamingPolicy.GetRecordClassFileName(tableName, AppInfoSettings.Current.GetCodeLanguageFromString())
                        If ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() Then
                            CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Business Layer", fileName)
                        Else
                            CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Data Access Layer", fileName)
                        End If
                    End If

                Case "CSharpRecordClassConstructor"

                    Dim tableName As String = CType(Wizard, CustomizationWizard).InferTableNameFromVariables(Nothing)
                    fileName = NamingPolicy.GetRecordClassFileName(tableName, AppInfoSettings.Current.GetCodeLanguageFromString())
                    If ApplicationFunctions.IsFrameWork20() OrElse ApplicationFunctions.IsFrameWork35() Then
                        CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Business Layer", fileName)
                    Else
                        CustomizationWizardDialog.Instance.SafeClassPath = CustomizationWizard.FindPagePropertiesSourcePageText("Data Access Layer", fileName)
                    End If

                Case "RecordControl"

            End Select
        End Sub

        ''' <summary>
        ''' Any real field choice is bound; the placeholder is ignored.
        ''' </summary>
        Private Sub cmbField_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            If cmbField.SelectedItem.text <> PLEASE_SELECT_STRING Then
                Me.UpdateSubsitutionBindings(cmbField, GetCurrentSubstitution)
            End If
        End Sub

        ''' <summary>
        ''' Any real child control choice is bound; the placeholder is ignored.
        ''' </summary>
        Private Sub cmbChildControl_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            If cmbChildControl.SelectedItem.text <> PLEASE_SELECT_STRING Then
                Me.UpdateSubsitutionBindings(cmbChildControl, GetCurrentSubstitution)
            End If
        End Sub

        ''' <summary>
        ''' Comma-joins the names of the listed parameters that have no binding; with A bound and B
        ''' and C unbound it returns "B, C".
        ''' </summary>
        Private Function GetMissingSubstitutions() As String
            Dim missingSubst As String = ""
            For Each selectedListItem As WebControls.ListItem In lstSubstitutions.Items
                If SubstitutionBindings(selectedListItem.Value) Is Nothing Then
                    missingSubst = missingSubst & IIf(missingSubst = "", selectedListItem.Value, ", " & selectedListItem.Value)
                End If
            Next
            Return missingSubst
        End Function

        ''' <summary>
        ''' Cancels leaving the step when fewer bindings than listed parameters exist, and names the
        ''' missing ones in the message; for example, three parameters with two bindings triggers
        ''' it. Otherwise it works out the target source path before the wizard moves on.
        ''' </summary>
        Public Overrides Sub OnValidateStep(ByVal e As System.ComponentModel.CancelEventArgs)
            If Not IsNothing(Me) AndAlso _
              Not IsNothing(lstSubstitutions) AndAlso _
              Not IsNothing(lstSubstitutions.Items) AndAlso _
              Not IsNothing(lstSubstitutions.Items.Count) AndAlso _
              Not IsNothing(SubstitutionBindings) AndAlso _
              Not IsNothing(SubstitutionBindings.Count) AndAlso _
              lstSubstitutions.Items.Count > SubstitutionBindings.Count Then
                MessageBox.Show("Please select substitutions for " & GetMissingSubstitutions, "Missing Substitution Values", MessageBoxButtons.OK)
                e.Cancel = True
            Else
                SetSourceFilePathInDialog(CustomizationWizardDialog.Instance.Customization)
            End If
        End Sub

        ''' <summary>
        ''' Lets the user pick a file for a File parameter and registers it on the customization.
        ''' The filter comes from the substitution's FileExtension, so "dll" gives "dll|*.dll", and
        ''' no extension gives all files. The destination is the customization's bin directory with
        ''' the bare file name appended directly. The path is added to SelectedFiles only once, and
        ''' its type in SelectedFileTypes is replaced on a repeat pick.
        ''' </summary>
        Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click

            Dim SelectedSubst As CodeSubstitution = GetCurrentSubstitution()
            OpenFileDialog.InitialDirectory = "c:\"
            Dim fileExt As String = ""
            If Not IsNothing(SelectedSubst) AndAlso Not IsNothing(SelectedSubst.FileExtension) AndAlso SelectedSubst.FileExtension <> "" Then
                fileExt = SelectedSubst.FileExtension
                OpenFileDialog.Filter = fileExt & "|*." & fileExt
            Else
                OpenFileDialog.Filter = "All Files|*.*"
            End If
            OpenFileDialog.FilterIndex = 0
            If OpenFileDialog.ShowDialog() = DialogResult.OK Then
                Dim browsedFileName As String = OpenFileDialog.FileName
                Dim fileType As String = fileExt
                Dim destDirectory As String = _currentCustomization.GetBinDirectory
                Dim strDestFileName As String
                Dim onlyFileName As String

                onlyFileName = _currentCustomization.GetFileName(browsedFileName)

                strDestFileName = destDirectory + onlyFileName
                If Not _currentCustomization.SelectedFiles.Contains(browsedFileName) Then
                    _currentCustomization.SelectedFiles.Add(browsedFileName)
                End If

                If Not _currentCustomization.SelectedFileTypes.Contains(browsedFileName) Then
                    _currentCustomization.SelectedFileTypes.Add(browsedFileName, fileType)
                Else
                    _currentCustomization.SelectedFileTypes.Remove(browsedFileName)
                    _currentCustomization.SelectedFileTypes.Add(browsedFileName, fileType)
                End If
                ' For DLLs the label shows the source path, lblBrowseFileText and the destination
                ' on separate lines; the Button branch of UpdateSubsitutionBindings then binds the
                ' label's text.
                If (StringUtils.InvariantUCase(fileExt).Equals(StringUtils.InvariantUCase("DLL"))) Then
                    Dim newline As String = vbNewLine & vbNewLine
                    lblBrowsedFileInfo.Text = browsedFileName & newline & lblBrowseFileText & newline & strDestFileName
                End If

                UpdateSubsitutionBindings(btnBrowse, GetCurrentSubstitution)
            End If

        End Sub

        ''' <summary>
        ''' Empties and disables the table list on the placeholder, otherwise enables it and reloads
        ''' the tables for the chosen connection.
        ''' </summary>
        Private Sub cmbDatabase_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            If cmbDatabase.SelectedItem.value = PLEASE_SELECT_STRING Then

                cmbTable.Items.Clear()
                cmbTable.Enabled = False
                lblTableLabel.Enabled = False
            Else
                lblTableLabel.Enabled = True
                cmbTable.Enabled = True
                PopulateTableList(cmbDatabase.SelectedItem.value)
            End If
        End Sub

        ''' <summary>
        ''' Splits pnlSubstitution's height 60/40 between the parameter panel and the code preview,
        ''' for example 500 pixels become 300 and 200; the widths are kept.
        ''' </summary>
        Private Sub CustomizationParameterSubstitutionStep_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
            pnlMain.Size = New System.Drawing.Size(pnlMain.Size.Width, CInt(pnlSubstitution.Size.Height * 0.6))
            pnlCode.Size = New System.Drawing.Size(pnlCode.Size.Width, CInt(pnlSubstitution.Size.Height * 0.4))
        End Sub

    End Class


End Namespace
