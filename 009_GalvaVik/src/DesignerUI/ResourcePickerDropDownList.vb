' Lets the user bind a control attribute either to a resource key of the current application or to
' typed literal text, and previews the text that will be displayed. InitializeResourcePicker loads
' keys from the application's resource set for the designer UI culture into the combo box and into
' a key-to-value SortedList. It then sets the info tip, whose text includes the resource file path
' computed during loading. Selection and text changes refresh the preview label from that list,
' and SavePassthrough writes the chosen key or the typed text back to the binding control.
' ResetControl empties this state, and ShowResourceKey then needs the list to be loaded again.
Imports GalvaVik.Designer.BinderUtils
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI

Partial Friend Class ResourcePickerDropDownList

    Private _currentResourceFileName As String
    ''' <summary>
    ''' Maps each resource key to its culture-specific value. It is Nothing before loading and again
    ''' after ResetControl.
    ''' </summary>
    Private _valueList As SortedList
    Private Const DISPLAYS_AS As String = "Displays as: "

    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Friend ReadOnly Property CurrentValue() As String
        Get
            If cmbResourceList.SelectedItem IsNot Nothing Then
                Return CType(cmbResourceList.SelectedItem, System.Web.UI.WebControls.ListItem).Value
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Returns False both when nothing has been loaded and when loading failed after the empty list
    ''' was created.
    ''' </summary>
    Friend Function HasValues() As Boolean
        If IsNothing(_valueList) Then
            Return False
        End If
        If _valueList.Count < 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    Friend Sub ResetControl()
        _currentResourceFileName = ""
        _valueList = Nothing
        cmbResourceList.Items.Clear()
        UpdateShowAsLabel()
    End Sub

    Friend Function GetValues() As SortedList
        Return _valueList
    End Function

    Friend Sub InitializeResourcePicker(ByVal currentValue As PassthroughValue)
        ' When the control is hosted in the forms designer, loading is skipped entirely, which
        ' leaves the list and the info tip empty.
        If (Not IsNothing(Me.Site)) AndAlso Me.Site.DesignMode = True Then
            Return  'Designer does not work and initialization should not be performed when 
        End If      'in design mode; otherwise, app crashes

        InitializeResourceList(currentValue)
        InitializeInfoTip()
    End Sub

    Friend Sub ShowResourceKey(ByVal key As String)
        ' This needs _valueList to be loaded: after ResetControl it is Nothing, and Contains would
        ' throw. An unknown key clears both the selection and the typed text.
        If _valueList.Contains(key) Then
            SetSelectedItemValue(cmbResourceList, key, False)
        Else
            cmbResourceList.SelectedItem = Nothing
            cmbResourceList.Text = ""
        End If
        UpdateShowAsLabel()
    End Sub

    Private Sub InitializeResourceList(ByVal currentValue As PassthroughValue)
        Try
            Dim resourceSet As Resources.ResourceSet
            Dim culture As System.Globalization.CultureInfo
            Dim resourceManager As Resources.ResourceManager

            ' The list is created before any step that can fail, so a failed load leaves an empty
            ' list rather than Nothing, and HasValues returns False.
            _valueList = New SortedList

            resourceManager = CacheUtils.GetResxResourceManagerForCurrentApp()
            ' A missing culture throws here and is caught below, leaving the picker with no keys
            ' and one logged warning.
            Dim currentDesignerUICulture As String = CStr(SessionState.Item("DesignerUICulture"))
            If currentDesignerUICulture Is Nothing Then
                Throw New ArgumentNullException("SessionState.Item:DesignerUICulture", _
                                                "Cannot determine current culture: " & _
                                                "Designer internal error")
            End If
            culture = New System.Globalization.CultureInfo(currentDesignerUICulture)
            ' With both flags False, the manager returns only a set already loaded for exactly
            ' this culture, with no parent fallback. A Nothing result fails at GetEnumerator and
            ' is logged by the Catch.
            resourceSet = resourceManager.GetResourceSet(culture, False, False)

            ' Example: culture "fr-FR" and application "Sales" give "<resource
            ' folder>\Sales.fr-FR.resx". The info tip shows this path, so InitializeInfoTip has to
            ' run after this line.
            _currentResourceFileName = GalvaVik.Designer.Globalization.ResxManager.GetResourceFolder() & "\" & _
                              ApplicationFunctions.GetApplicationName() & "." & _
                              currentDesignerUICulture & ".resx"
            'Initialize keys into drop-down list and values into sorted list
            'Note that drop-down list displays resource keys only while sorted list maintains key-value mapping
            Dim enumerator As System.Collections.IDictionaryEnumerator = resourceSet.GetEnumerator()
            While enumerator.MoveNext()
                ' A ListItem built from text alone reports that text as its Value, which is how
                ' CurrentValue and UpdateShowAsLabel read the key back.
                cmbResourceList.Items.Add(New System.Web.UI.WebControls.ListItem(CStr(enumerator.Key)))
                _valueList.Add(enumerator.Key, enumerator.Value)
            End While
            cmbResourceList.Sorted = True

            'Show current resource key string (binding) for this control in drop down list
            'If current value is not a resource key (constant), show it as "Displays as: value"
            If Not IsNothing(currentValue) AndAlso currentValue.Value <> "" Then
                Dim txtCDFTypeAsStr As String = [Enum].GetName(GetType(GalvaVik.Designer.Cdf.Generated.PassThroughValueType), _
                                                       GalvaVik.Designer.Cdf.Generated.PassThroughValueType.String)
                ' A non-String value is put into the text as it is. A String value also switches
                ' the box to DropDown, so the literal can be edited.
                If currentValue.Type <> txtCDFTypeAsStr Then
                    cmbResourceList.Text = currentValue.Value
                Else
                    cmbResourceList.DropDownStyle = ComboBoxStyle.DropDown
                    cmbResourceList.Text = currentValue.Value
                End If
                ' SetSelectedItemValue receives the same value, so a matching key can become the
                ' selection before the label is refreshed.
                SetSelectedItemValue(cmbResourceList, currentValue.Value, False)
                UpdateShowAsLabel()
            Else
                lblShowAs.Visible = False
            End If
        Catch ex As System.Exception
            ' The error is wrapped with the application name and logged as a warning instead of
            ' rethrown, so the picker stays usable with whatever was loaded.
            ex = New Exception("Error initializing resource list for application " & ApplicationFunctions.GetApplicationName(), ex)
            CommonUtils.LogException(ex, "", "ResourcePickerDropDownList.InitializeResourceList()", EventLogEntryType.Warning)
        End Try
    End Sub

    Private Sub InitializeInfoTip()
        ttpInfoTip.InfoText = "Enter text or select a resource key from the list.<br>Resources are shown as <resource key> followed by the culture-specific value in parentheses, e.g., Btn:Save (""Save"").<br><br>If you enter text rather than selecting a resource key, the value you enter will be displayed regardless of the application's culture setting.<br><br>To add new resource keys or edit values for existing keys, edit this application's resource file:<br>" & _
                            _currentResourceFileName
    End Sub

    ''' <summary>
    ''' Writes nothing unless the binding control, its ComponentDef and its current compositor all
    ''' exist. A selected item stores its key; otherwise the typed text is stored. Both are tagged
    ''' String, so the saved value alone does not record whether it was a key.
    ''' </summary>
    Friend Sub SavePassthrough(ByRef currentBindingControl As TagBinderBase, ByVal attrName As String)
        If Not IsNothing(currentBindingControl) AndAlso Not IsNothing(currentBindingControl.ComponentDef) AndAlso _
                currentBindingControl.ComponentDef.IsCompositorExisting(currentBindingControl.CurrentCompositorName) = True Then
            If cmbResourceList.SelectedItem IsNot Nothing Then
                'Note also that when a translatable string is entered, it shows up in the cmbResourceList.Text field
                'but SelectedItem Is nothing.
                currentBindingControl.SetTypedPassthrough(attrName, _
                    New PassthroughValue(GetSelectedItemValue(cmbResourceList), _
                                      GalvaVik.Designer.Cdf.Generated.PassThroughValueType.String))
            Else
                currentBindingControl.SetTypedPassthrough(attrName, _
                    New PassthroughValue(cmbResourceList.Text, _
                                  GalvaVik.Designer.Cdf.Generated.PassThroughValueType.String))
            End If
        End If
    End Sub

    Private Sub cmbResourceList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbResourceList.SelectedIndexChanged
        UpdateShowAsLabel()
    End Sub

    Private Sub cmbResourceList_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbResourceList.TextChanged
        UpdateShowAsLabel()
    End Sub

    Private Sub UpdateShowAsLabel()
        ' DictionaryEntry is a structure, so IsNothing on it is False. The empty case below is
        ' therefore detected by its Value being Nothing.
        Dim dictionaryEntry As DictionaryEntry = Nothing

        If Not IsNothing(cmbResourceList.SelectedItem) Then
            If TypeOf cmbResourceList.SelectedItem Is System.Web.UI.WebControls.ListItem Then
                Dim selectedKey As String = CType(cmbResourceList.SelectedItem, System.Web.UI.WebControls.ListItem).Value
                dictionaryEntry = New DictionaryEntry(selectedKey, selectedKey)
            End If
        End If

        ' Example: with nothing selected and "Hello" typed, the label reads Displays as: "Hello".
        ' With key Btn:Save selected and mapped to "Save", it reads Displays as: "Save". When the
        ' text is empty, the label is hidden.
        If IsNothing(dictionaryEntry) OrElse _
                IsNothing(dictionaryEntry.Value) OrElse dictionaryEntry.Value.ToString() = "" Then
            If cmbResourceList.Text = "" Then
                lblShowAs.Visible = False
            Else
                lblShowAs.Visible = True
                lblShowAs.Text = DISPLAYS_AS & """" & cmbResourceList.Text & """"
            End If
        Else
            lblShowAs.Visible = True
            lblShowAs.Text = DISPLAYS_AS & """" & CStr(_valueList.Item(dictionaryEntry.Value.ToString())) & """"
        End If
    End Sub

End Class

End Namespace
