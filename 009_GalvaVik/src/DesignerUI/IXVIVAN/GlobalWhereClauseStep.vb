' Loads the global WHERE clauses from the web config settings into a per-step cache and shows each
' one as a checkable list entry whose check mark follows the clause's Apply flag. Add and Edit
' open an editor dialog on the same cache, and Delete and check changes act on the cache directly;
' after each action the list is rebuilt from the cache. SaveData writes the cache back to the
' settings only when the cache's IsUpdated flag is set. A second class rewrites a component's
' redirect so that it opens in a new window with TabVisible=False in the URL.
#Region "Imports statements"
Imports GalvaVik.Designer
Imports System.Web.UI.WebControls

#End Region

Namespace DesignerUI.IXVIVAN
<Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Public Class GlobalWhereClauseStep
    Inherits IXVIVANBaseSelectStep


#Region "Private Member Variables"

    Dim _GlobalWhereClauseCache As New GlobalWhereClauseCache           ' Global WHERE Clause cache used to store values

#End Region

#Region "Constructors"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' clear the cache before starting
        GlobalWhereClauseCache.Clear()

        ' Add stuff to the cache
        Dim wcList As WebConfigDataAccessLayerWhereClauseSection.WhereClause() = WebConfigSettings.GetWebConfigGlobalSettingsSection().WhereClauses
        For Each wc As WebConfigDataAccessLayerWhereClauseSection.WhereClause In wcList

            If wc IsNot Nothing Then
                ' convert the string to operators to be used by the code
                wc.Operand = GlobalWhereClauseStep.ConvertStringToOperator(wc.Operand)

                GlobalWhereClauseCache.Add(wc)
            End If

        Next

        initWhereClauses()

    End Sub

#End Region

#Region "Handle Events"

    ''' <summary>
    ''' Maps a phrase to its operator token, for example "is greater than or equal to" gives
    ''' "&gt;=". Text that matches no case is returned as is, so the function can be applied to
    ''' already converted values.
    ''' </summary>
    Public Shared Function ConvertStringToOperator(ByVal op As String) As String

        Select Case op
            Case "is equal to"
                Return "="
            Case "is not equal to"
                Return "!="
            Case "is less than"
                Return "<"
            Case "is greater than"
                Return ">"
            Case "is less than or equal to"
                Return "<="
            Case "is greater than or equal to"
                Return ">="
            Case "is NULL"
                Return "IS NULL"
            Case "is not NULL"
                Return "IS NOT NULL"
            Case "is like"
                Return "LIKE"
            Case "is not like"
                Return "NOT LIKE"
            Case "starts with"
                Return "LIKE START_WITH"
            Case "ends with"
                Return "LIKE END_WITH"
            Case "contains"
                Return "contains"
            Case "does not contain"
                Return "does not contain"
            Case Else
                Return op
        End Select

    End Function

    Protected Overrides Sub OnInitializeStep(ByVal e As System.EventArgs)


    End Sub

    ''' <summary>
    ''' Rebuilds the checked list from the cache. Each entry's text is LHS, operator and RHS joined
    ''' by spaces, for example "Price &gt; 10".
    ''' </summary>
    Friend Sub initWhereClauses()

        cbxStrings.Items.Clear()

        Dim l As New List(Of ListItem)

        For Each wc As WebConfigDataAccessLayerWhereClauseSection.WhereClause In GlobalWhereClauseCache.Values()
            If wc IsNot Nothing Then

                Dim s As String = wc.LHS + " " + GlobalWhereClauseStep.ConvertStringToOperator(wc.Operand) + " " + wc.RHS
                ' Apply is Boolean, so CStr gives "True" or "False". This is why the comparison
                ' below ignores case.
                l.Add(New ListItem(s, CStr(wc.Apply)))
            End If
        Next

        For Each li As ListItem In l
            cbxStrings.Items.Add(li.Text, String.Equals(li.Value, "true", StringComparison.OrdinalIgnoreCase))
        Next

    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        ' The editor gets this step's cache instance, and the list is refreshed after the dialog
        ' closes so that its changes appear. The third argument is False here and True for an
        ' edit.
        Dim gwhereclauseeditor As New GlobalWhereClauseEditor("WHERE", GlobalWhereClauseCache, False, Nothing)
        gwhereclauseeditor.Text = "Add Global WHERE Clause"

        gwhereclauseeditor.ShowDialog()
        gwhereclauseeditor.Dispose()

        initWhereClauses()

    End Sub

    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click

        If cbxStrings IsNot Nothing Then
            If cbxStrings.SelectedItem IsNot Nothing Then
                Dim gwhereclauseeditor As New GlobalWhereClauseEditor("WHERE", GlobalWhereClauseCache, True, cbxStrings.SelectedItem)
                gwhereclauseeditor.Text = "Edit Global WHERE Clause"
                gwhereclauseeditor.ShowDialog()
                gwhereclauseeditor.Dispose()
                initWhereClauses()
            End If
        Else
            Return
        End If

    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        If cbxStrings IsNot Nothing Then
            If cbxStrings.SelectedItem IsNot Nothing Then
                ' The entry's display text is used as the cache key. This assumes the text built
                ' in initWhereClauses matches the key the cache stores.
                GlobalWhereClauseCache.Remove(cbxStrings.SelectedItem.ToString())
                GlobalWhereClauseCache.IsUpdated = True

                ' Layout is suspended so the list clear and refill are laid out once.
                Me.SuspendLayout()
                initWhereClauses()
                Me.ResumeLayout(False)
            End If
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' ItemCheck is raised before the check state changes, so e.NewValue gives the coming state.
    ''' IsUpdated is set only when this differs from Apply; for example, unchecking a clause whose
    ''' Apply is True marks the cache as changed. The clause is then written back to the cache.
    ''' </summary>
    Private Sub cbxStrings_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles cbxStrings.ItemCheck
        Dim str As String = cbxStrings.Items(e.Index).ToString()
        Dim tempWhere As WebConfigDataAccessLayerWhereClauseSection.WhereClause = GlobalWhereClauseCache(str)
        Dim tempstr As Boolean = False

        If e.NewValue = CheckState.Checked Then
            tempstr = True
        Else
            tempstr = False
        End If
        If tempWhere.Apply <> tempstr Then GlobalWhereClauseCache.IsUpdated = True

        If e.NewValue = CheckState.Checked Then
            tempWhere.Apply = True
        Else
            tempWhere.Apply = False
        End If

        GlobalWhereClauseCache.Add(tempWhere)


    End Sub


#End Region


#Region "Public Properties"

    Friend ReadOnly Property GlobalWhereClauseCache() As GlobalWhereClauseCache
        Get
            Return _GlobalWhereClauseCache
        End Get

    End Property


#End Region

#Region "Operations"

    ''' <summary>
    ''' When nothing has changed, the settings are left untouched. Otherwise the section's
    ''' WhereClauses array is replaced with all cached clauses, and the rebuild flag is raised.
    ''' </summary>
    Friend Overrides Sub SaveData()


        'Now, the code was generated only for "Apply" formulas, so 
        'check value for isUpdated. If True, then Save the websetting
        'with new formulas and generate the formulas.


        If GlobalWhereClauseCache.IsUpdated Then
            Dim SettingsSection As WebConfigDataAccessLayerWhereClauseSection.DataAccessLayerWhereClause = WebConfigSettings.GetWebConfigGlobalSettingsSection()
            Dim whereClauses As New List(Of WebConfigDataAccessLayerWhereClauseSection.WhereClause)
            For Each wc As WebConfigDataAccessLayerWhereClauseSection.WhereClause In GlobalWhereClauseCache.Values
                whereClauses.Add(wc)
            Next
            SettingsSection.WhereClauses = whereClauses.ToArray()
            Dim setting As New WebConfigSettings(False)
            setting.UpdateGlobalWhereClauseSection(SettingsSection)

            _ShouldRebuildNow = True
        End If


    End Sub


#End Region

End Class

#Region "CONVERT TO NEW WINDOW"


''' <summary>
''' Sets the inherited redirect style to "NewWindow", and for the selected control makes its
''' redirect URL carry TabVisible=False.
''' </summary>
<Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class ConvertToNewWindow

    Inherits ConvertToRedirect
    Public Sub New()
        _RedirectStyleToSearch = "NewWindow"
    End Sub

    Friend Overrides Sub PocessUpdateForSelectedItem(ByVal cbf As Cdf.ComponentDefinition, ByVal payload As BMWpayload)

        Dim ca As Cdf.ComponentAttributeGroup

        ca = cbf.GetCompositor(payload.ControlName, True)

        ' A control with no compositor is left unchanged.
        If ca Is Nothing Then
            Return
        End If

        ' change the redirect stype to "NewWindow"
        '  and change the TabVisible=false in the redirect url


        Dim typeString As String = ""
        ' For buttons the property names carry a "Button-" prefix, for example
        ' "Button-RedirectURL".
        If ca.Type = "Button" Then typeString = "Button-"

        Dim origUrl As String = ca.GetPropertyString(typeString & "RedirectURL", True, "")
        Dim retUrl As String
        retUrl = origUrl.TrimEnd("?"c)

        ' Removes TabVisible=False in the middle or at the end of the query string. For example,
        ' "page.aspx?TabVisible=False&id=3" becomes "page.aspx?id=3".
        retUrl = Replace(retUrl, "?TabVisible=False&", "?")
        retUrl = Replace(retUrl, "&TabVisible=False&", "&")
        If retUrl.EndsWith("?TabVisible=False", StringComparison.InvariantCultureIgnoreCase) Then
            retUrl = retUrl.Substring(0, retUrl.Length - "?TabVisible=False".Length)
        End If
        If retUrl.EndsWith("&TabVisible=False", StringComparison.InvariantCultureIgnoreCase) Then
            retUrl = retUrl.Substring(0, retUrl.Length - "&TabVisible=False".Length)
        End If

        ' The parameter is appended only when no TabVisible parameter remains. For example,
        ' "page.aspx?id=3" becomes "page.aspx?id=3&TabVisible=False". A URL that still holds
        ' another TabVisible value keeps it.
        If (Not retUrl.ToLower.Contains("?tabvisible=") AndAlso Not retUrl.ToLower.Contains("&tabvisible=")) Then
            If retUrl.Contains("?") Then
                retUrl = retUrl & "&"
            Else
                retUrl = retUrl & "?"
            End If
            retUrl = retUrl & "TabVisible=False"
            ca.CreateOrUpdatePassthroughAttribute(typeString + "RedirectURL", retUrl)
        End If

        ca.CreateOrUpdatePassthroughAttribute("RedirectStyle", "NewWindow")
        ' The URL is written here whether or not the branch above ran, so a URL with the parameter
        ' removed but none appended is still saved.
        ca.CreateOrUpdatePassthroughAttribute(typeString & "RedirectURL", retUrl)
    End Sub

    Private Sub InitializeComponent()
        Me.pnlResult.SuspendLayout()
        Me.pnlStepDescription.SuspendLayout()
        Me.SuspendLayout()
        '
        'ConvertToNewWindow
        '
        Me.Name = "ConvertToNewWindow"
        Me.pnlResult.ResumeLayout(False)
        Me.pnlResult.PerformLayout()
        Me.pnlStepDescription.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class

#End Region

End Namespace
