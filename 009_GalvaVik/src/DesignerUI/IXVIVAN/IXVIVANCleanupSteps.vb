' Two wizard steps switch redirect buttons between plain redirects and popups, and a third edits
' the global validation formulas. ConvertToRedirect scans a component definition's compositors and
' passes each through name, command, type, URL and style filters. Each match becomes a grid row
' whose payload lets PocessUpdateForSelectedItem find the control again and rewrite its URL and
' RedirectStyle. ConvertToPopup reuses that search with a different target style and applies the
' reverse rewrite. ValidateFormulaStep keeps "Validate when" formulas in a cache, shows them in a
' checked list, edits them through a dialog, and merges them back into the global settings section
' in SaveData.
Imports GalvaVik.Designer

Namespace DesignerUI.IXVIVAN
<Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Partial Friend Class ConvertToRedirect
    Inherits GenericSelectStep


    ''' <summary>
    ''' SearchFile skips any compositor whose RedirectStyle equals this value. A missing style reads
    ''' as "", so with this empty default only controls that have some non-empty RedirectStyle are
    ''' listed.
    ''' </summary>
    Protected _RedirectStyleToSearch As String = ""
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim ControlNameColumn = New DataGridViewTextBoxColumn
        Dim ControlTypeColumn = New DataGridViewTextBoxColumn
        Dim URLColumn = New DataGridViewTextBoxColumn

        ControlNameColumn.HeaderText = "Control Name"
        ControlNameColumn.Name = "ControlName"
        ControlNameColumn.ReadOnly = True
        ControlNameColumn.Width = 150

        ControlTypeColumn.HeaderText = "Control Type"
        ControlTypeColumn.Name = "ControlType"
        ControlTypeColumn.ReadOnly = True

        URLColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        URLColumn.HeaderText = "URL"
        URLColumn.Name = "URL"
        URLColumn.ReadOnly = True

        dgvResult.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {ControlNameColumn, ControlTypeColumn, URLColumn})

        ' Each item pairs display text with a value. The value is matched against the type
        ' SearchFile computes, where PushButton has already become "Button".
        ControlTypeFilter.AddItem("Button", "Button")
        ControlTypeFilter.AddItem("Link Button", "LinkButton")
        ControlTypeFilter.AddItem("Image Button", "ImageButton")
    End Sub

    Friend NotOverridable Overrides Sub SearchFile(ByVal cbf As Cdf.ComponentDefinition)
        ' When the page names a master layout, its path is switched to backslashes and the device
        ' size is looked up. A result of 0 skips the whole page.
        If cbf.IsSelfAttributeExisting("MasterLayout") Then
            Dim deviceSize As String = CStr(PageBuilder.PageUtils.GetMasterPageDeviceSize(cbf.GetSelfAttribute("MasterLayout", Nothing).Replace("/", "\"), False))
            If deviceSize = 0 Then
                Return
            End If
        End If

        ' Each compositor must pass the checks in order, and the first one that fails moves on to
        ' the next compositor.
        Dim uiCompositors() As Cdf.ComponentAttributeGroup = cbf.GetCompositors("")
        For Each compositor As Cdf.ComponentAttributeGroup In uiCompositors
            If Not Match(ControlNameFilter, compositor.Name) Then
                Continue For
            End If

            ' Compositors of type "Button" store their settings under "Button-" names, for example
            ' "Button-CommandName". Other types use the bare names.
            Dim propertyPrefix As String = ""
            If compositor.Type = "Button" Then
                propertyPrefix = "Button-"
            End If

            Dim buttonFunction As String = compositor.GetPropertyString(propertyPrefix & "CommandName", True, "")
            Dim url As String
            Dim controlType As String

            If buttonFunction <> "Redirect" Then
                Continue For
            End If

            ' A FieldValue control takes its effective type from FieldDisplayStyle. PushButton is
            ' folded into "Button" so the type filter can match it.
            controlType = compositor.Type
            If controlType = "FieldValue" Then
                controlType = compositor.GetAttribute("FieldDisplayStyle", "")
            End If
            If controlType = "PushButton" Then
                controlType = "Button"
            End If

            If Not Match(ControlTypeFilter, controlType) Then
                Continue For
            End If
            url = compositor.GetPropertyString(propertyPrefix & "RedirectURL", True, "")
            ' Empty URLs and the "Back" value have no target page to rewrite, so they are skipped.
            If url = "" Then
                Continue For
            End If

            If url = "Back" Then
                Continue For
            End If

            ' With an EndsWith search, a failed match is retried without the query string. For
            ' example, "Edit.aspx?Id=5" fails against "Edit.aspx" at first, then matches as
            ' "Edit.aspx". Every other search style skips the control on the first failure.
            If Not Match(URLFilter, url) Then
                If URLFilter.SearchStyle = TextboxFilterControl.IXVIVANSearchStyle.EndsWith AndAlso url.Contains("?") Then
                    url = url.Substring(0, url.IndexOf("?"))
                    If Not Match(URLFilter, url) Then
                        Continue For
                    End If
                Else
                    Continue For
                End If
            End If

            ' A control already in the target style needs no conversion.
            If compositor.GetPropertyString("RedirectStyle", True, "") = _RedirectStyleToSearch Then
                Continue For
            End If

            Dim elementName As String

            Dim payload As New BMWpayload(cbf.GetCdfPath, compositor.Name)
            ' Any type other than ImageButton or LinkButton, including FieldValue display styles,
            ' is shown as "Button".
            elementName = "Button"
            If controlType = "ImageButton" Then
                elementName = "Image Button"
            ElseIf controlType = "LinkButton" Then
                elementName = "Link Button"
            End If

            ' The grid shows the RedirectURL read again from the property, not the local url that
            ' may have lost its query string. The payload holds the page path and control name
            ' used later to find the compositor.
            AddRow(cbf, payload, compositor.Name, elementName, _
                    compositor.GetPropertyString(propertyPrefix & "RedirectURL", False, Nothing))

        Next
    End Sub

    ''' <summary>
    ''' Looks the control up again by the payload's name and does nothing if it is gone.
    ''' </summary>
    Friend Overrides Sub PocessUpdateForSelectedItem(ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal payload As BMWpayload)
        Dim compositor As Cdf.ComponentAttributeGroup = cbf.GetCompositor(payload.ControlName, True)

        If compositor Is Nothing Then
            Return
        End If

        Dim propertyPrefix As String = ""
        If compositor.Type = "Button" Then
            propertyPrefix = "Button-"
        End If

        Dim redirectURL As String = compositor.GetPropertyString(propertyPrefix & "RedirectURL", True, "")
        Dim newURL As String

        ' A trailing "?" is trimmed first. Each flag is then removed together with one separator.
        ' For example, "P.aspx?TabVisible=False&SaveAndNewVisible=False&Id=5" becomes
        ' "P.aspx?SaveAndNewVisible=False&Id=5" and then "P.aspx?Id=5".
        newURL = redirectURL.TrimEnd(New Char() {"?"c})

        newURL = Replace(newURL, "?TabVisible=False&", "?")
        newURL = Replace(newURL, "&TabVisible=False&", "&")

        ' A flag at the very end is cut off with its leading separator, so
        ' "P.aspx?Id=5&TabVisible=False" becomes "P.aspx?Id=5". These end checks ignore case.
        If newURL.EndsWith("?TabVisible=False", StringComparison.InvariantCultureIgnoreCase) Then
            newURL = newURL.Substring(0, newURL.Length - "?TabVisible=False".Length)
        End If

        If newURL.EndsWith("&TabVisible=False", StringComparison.InvariantCultureIgnoreCase) Then
            newURL = newURL.Substring(0, newURL.Length - "&TabVisible=False".Length)
        End If

        newURL = Replace(newURL, "?SaveAndNewVisible=False&", "?")
        newURL = Replace(newURL, "&SaveAndNewVisible=False&", "&")

        If newURL.EndsWith("?SaveAndNewVisible=False", StringComparison.InvariantCultureIgnoreCase) Then
            newURL = newURL.Substring(0, newURL.Length - "?SaveAndNewVisible=False".Length)
        End If

        If newURL.EndsWith("&SaveAndNewVisible=False", StringComparison.InvariantCultureIgnoreCase) Then
            newURL = newURL.Substring(0, newURL.Length - "&SaveAndNewVisible=False".Length)
        End If

        ' Removing RedirectStyle makes the style read as "" again, so ConvertToRedirect's search
        ' no longer lists this control.
        compositor.CreateOrUpdatePassthroughAttribute(propertyPrefix & "RedirectURL", newURL)
        compositor.RemoveProperty("RedirectStyle", True)

    End Sub
End Class

<Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Partial Friend Class ConvertToPopup
    Inherits ConvertToRedirect

    Public Sub New()
        MyBase.New()

        ' With "Popup" as the target, the inherited search lists controls whose style is anything
        ' else, including controls with no style at all.
        _RedirectStyleToSearch = "Popup"
    End Sub

    Friend Overrides Sub PocessUpdateForSelectedItem(ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal payload As BMWpayload)
        Dim compositor As Cdf.ComponentAttributeGroup = cbf.GetCompositor(payload.ControlName, True)

        If compositor Is Nothing Then
            Return
        End If

        Dim propertyPrefix As String = ""
        If compositor.Type = "Button" Then
            propertyPrefix = "Button-"
        End If

        ' The style is set before the URL is touched, so it is applied even when the URL already
        ' carries both flags.
        compositor.CreateOrUpdatePassthroughAttribute("RedirectStyle", "Popup")

        Dim redirectURL As String = compositor.GetPropertyString(propertyPrefix & "RedirectURL", True, "")
        Dim newURL As String

        newURL = redirectURL.TrimEnd(New Char() {"?"c})
        ' Each flag is appended only when neither "?name=" nor "&name=" is already present,
        ' compared in lower case. The separator depends on whether a "?" exists yet. For example,
        ' "P.aspx" becomes "P.aspx?TabVisible=False" and then
        ' "P.aspx?TabVisible=False&SaveAndNewVisible=False". If neither flag is appended, the
        ' stored URL keeps any trailing "?".
        If Not newURL.ToLower.Contains("?tabvisible=") AndAlso Not newURL.ToLower.Contains("&tabvisible=") Then
            If newURL.Contains("?") Then
                newURL = newURL & "&"
            Else
                newURL = newURL & "?"
            End If
            newURL = newURL & "TabVisible=False"
            compositor.CreateOrUpdatePassthroughAttribute(propertyPrefix & "RedirectURL", newURL)
        End If

        ' This check sees the URL already extended by the first flag, so it picks "&" after that
        ' append.
        If Not newURL.ToLower.Contains("?saveandnewvisible=") AndAlso Not newURL.ToLower.Contains("&saveandnewvisible=") Then
            If newURL.Contains("?") Then
                newURL = newURL & "&"
            Else
                newURL = newURL & "?"
            End If
            newURL = newURL & "SaveAndNewVisible=False"
            compositor.CreateOrUpdatePassthroughAttribute(propertyPrefix & "RedirectURL", newURL)
        End If

    End Sub
End Class


Partial Public Class ValidateFormulaStep
    Inherits IXVIVANBaseSelectStep

    Public Sub New()
        MyBase.New()

        ' This call is required for the Windows form Designer
        InitializeComponent()

        ' Only formulas whose Event starts with "Validate when" are cached. Other formulas stay in
        ' the global section and are kept by SaveData.
        Dim formulas As WebConfigDataAccessLayerWhereClauseSection.Formula() = WebConfigSettings.GetWebConfigGlobalSettingsSection().Formulas
        If formulas IsNot Nothing Then
            For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In formulas
                If (formula IsNot Nothing) AndAlso (formula.Event IsNot Nothing) AndAlso formula.Event.StartsWith("Validate when") Then
                    ValidateFormulaCache.Add(formula)
                End If
            Next
        End If
        initAuditTrailValidationFormulas()
    End Sub

    ''' <summary>
    ''' The list is loaded in the constructor, so nothing runs here.
    ''' </summary>
    Protected Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)

    End Sub


    ''' <summary>
    ''' Rebuilds the checked list from the cache. Each item shows "Event ColumnName = Value" and is
    ''' checked when Apply reads "true" in any case. ItemCheck and btnDelete_Click look formulas up
    ''' in the cache by this display text.
    ''' </summary>
    Friend Sub initAuditTrailValidationFormulas()
        cbxStrings.Items.Clear()
        Dim listItems As New List(Of System.Web.UI.WebControls.ListItem)
        Dim itemText As String

        For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In ValidateFormulaCache.Values
            If (formula IsNot Nothing) AndAlso formula.Event.StartsWith("Validate when") Then
                itemText = formula.Event & " " & formula.ColumnName & " = " & formula.Value
                listItems.Add(New System.Web.UI.WebControls.ListItem(itemText, CStr(formula.Apply)))
            End If
        Next

        For Each item As System.Web.UI.WebControls.ListItem In listItems
            cbxStrings.Items.Add(item.Text, String.Equals(item.Value, "true", StringComparison.OrdinalIgnoreCase))
        Next
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' The dialog works on the shared cache itself. The list is rebuilt after it closes,
        ' whatever the dialog's outcome.
        Dim AddFormulasEditor As GlobalWhereClauseEditor = New GlobalWhereClauseEditor("Validate", ValidateFormulaCache, False, Nothing)
        AddFormulasEditor.Text = "Add Validation Formula"
        AddFormulasEditor.ShowDialog()
        AddFormulasEditor.Dispose()
        initAuditTrailValidationFormulas()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If cbxStrings IsNot Nothing Then
            If cbxStrings.SelectedItem IsNot Nothing Then
                ' The selected list item is handed to the editor so it knows which formula to
                ' change.
                Dim AddFormulasEditor As GlobalWhereClauseEditor = New GlobalWhereClauseEditor("Validate", ValidateFormulaCache, True, cbxStrings.SelectedItem)
                AddFormulasEditor.Text = "Edit Validation Formula"
                AddFormulasEditor.ShowDialog()
                AddFormulasEditor.Dispose()
                initAuditTrailValidationFormulas()
            End If
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If cbxStrings IsNot Nothing Then
            If cbxStrings.SelectedItem IsNot Nothing Then
                ' The formula is removed by its display text. IsUpdated must be set or SaveData
                ' writes nothing. Layout is suspended while the list is rebuilt.
                ValidateFormulaCache.Remove(cbxStrings.SelectedItem.ToString)
                ValidateFormulaCache.IsUpdated = True
                Me.SuspendLayout()
                initAuditTrailValidationFormulas()
                Me.ResumeLayout(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck fires before the check state changes, so e.NewValue is read instead of the item's
    ''' current state. IsUpdated is set only when Apply actually changes, and the formula is then
    ''' added back to the cache with its new Apply value.
    ''' </summary>
    Private Sub cbxStrings_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles cbxStrings.ItemCheck
        Dim itemText As String = cbxStrings.Items.Item(e.Index).ToString
        Dim checkedCurrent As WebConfigDataAccessLayerWhereClauseSection.Formula = ValidateFormulaCache(itemText)

        Dim Newcheck As Boolean = False
        If e.NewValue = CheckState.Checked Then
            Newcheck = True
        Else
            Newcheck = False
        End If

        If checkedCurrent.Apply <> Newcheck Then
            ValidateFormulaCache.IsUpdated = True
        End If

        If e.NewValue = CheckState.Checked Then
            checkedCurrent.Apply = True
        Else
            checkedCurrent.Apply = False
        End If

        ValidateFormulaCache.Add(checkedCurrent)
    End Sub

    Friend ReadOnly Property ValidateFormulaCache() As AuditTrailFormulaCache
        Get
            Return _ValidateFormulaCache
        End Get
    End Property
    ''' <summary>
    ''' The cache is shared by the list, the editor dialog and SaveData for the life of the step.
    ''' </summary>
    Private _ValidateFormulaCache As AuditTrailFormulaCache = New AuditTrailFormulaCache()


    ''' <summary>
    ''' Writes only when something changed. The formula array is rebuilt from the current global
    ''' section, dropping null entries and every "Validate when" formula while keeping formulas with
    ''' a null Event. All cached validation formulas are then appended, the section is written back,
    ''' and _ShouldRebuildNow is set.
    ''' </summary>
    Friend Overrides Sub SaveData()
        Dim validateFormulas As List(Of WebConfigDataAccessLayerWhereClauseSection.Formula)
        Dim globalValidationCache As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause
        If ValidateFormulaCache.IsUpdated Then
            globalValidationCache = WebConfigSettings.GetWebConfigGlobalSettingsSection()
            validateFormulas = New List(Of WebConfigDataAccessLayerWhereClauseSection.Formula)
            If globalValidationCache.Formulas IsNot Nothing Then
                For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In globalValidationCache.Formulas
                    If formula Is Nothing OrElse (formula.Event IsNot Nothing AndAlso formula.Event.StartsWith("Validate when")) Then
                        Continue For
                    End If
                    validateFormulas.Add(formula)
                Next
            End If
            For Each formula As WebConfigDataAccessLayerWhereClauseSection.Formula In ValidateFormulaCache.Values
                validateFormulas.Add(formula)
            Next

            globalValidationCache.Formulas = validateFormulas.ToArray
            Dim webConfig As WebConfigSettings = New WebConfigSettings(False)
            webConfig.UpdateGlobalWhereClauseSection(globalValidationCache)
            _ShouldRebuildNow = True
        End If
    End Sub
End Class
End Namespace
