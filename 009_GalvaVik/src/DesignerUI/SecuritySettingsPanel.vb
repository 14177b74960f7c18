' Security settings panel that resolves the roles-support and security-mode settings lazily,
' records role selections from a tree, and provides helpers for access levels, name patterns and
' role tag parsing. SupportsRoles and SecurityMode each cache a string: from the security defaults
' when DesignerSettings.UseDefaultSecurity is set, otherwise from the application settings store,
' writing a default back when the key is missing. Mouse activity in the roles tree marks the panel
' modified unless it is loading, and node clicks update selectedRoles only while roles are
' editable.
Namespace DesignerUI
Partial Class SecuritySettingsPanel
    Inherits ConfigurationPanelBase

    ''' <summary>
    ''' A zero height means unset and reads back as 269; any other value, including a negative one,
    ''' is returned as stored. PanelWidth works the same way with 328.
    ''' </summary>
    Friend Property PanelHeight() As Integer
        Get
            If Me.heightValue = 0 Then Return 269
            Return Me.heightValue
        End Get
        Set(ByVal Value As Integer)
            heightValue = Value
        End Set
    End Property
    Friend Property PanelWidth() As Integer
        Get
            If Me.widthValue = 0 Then Return 328
            Return Me.widthValue
        End Get
        Set(ByVal Value As Integer)
            widthValue = Value
        End Set
    End Property
    Friend Overrides ReadOnly Property RolesEditable() As Boolean
        Get
            Return Me.rolesEditableValue
        End Get
    End Property

    Friend Overrides Property IsModified() As Boolean
        Get
            Return modifiedValue
        End Get
        Set(ByVal Value As Boolean)
            modifiedValue = Value
        End Set
    End Property

    Friend Property Title() As String
        Get
            Return titleValue
        End Get
        Set(ByVal Value As String)
            titleValue = Value
        End Set
    End Property

    Friend Property Description() As String
        Get
            Return descriptionValue
        End Get
        Set(ByVal Value As String)
            descriptionValue = Value
        End Set
    End Property

    Friend Overrides Property DesignerItem() As GalvaVik.Designer.DesignerItemGroup.DesignerItem
        Get
            Return designerItemValue
        End Get
        Set(ByVal Value As GalvaVik.Designer.DesignerItemGroup.DesignerItem)
            designerItemValue = Value
        End Set
    End Property

    Friend Overrides Property ProjectItem() As GalvaVik.Designer.ProjectItem
        Get
            Return projectItemValue
        End Get
        Set(ByVal Value As GalvaVik.Designer.ProjectItem)
            projectItemValue = Value
        End Set
    End Property

    Friend Overrides Property DatabaseConnection() As BaseClasses.Configuration.DatabaseConnection
        Get
            Return connectionValue
        End Get
        Set(ByVal Value As BaseClasses.Configuration.DatabaseConnection)
            connectionValue = Value
        End Set
    End Property

    Private ReadOnly Property SupportsRoles() As Boolean
        Get
            ' An empty string means not yet resolved, so the lookup and any write-back run on each
            ' read until a non-empty value is cached; a stored setting whose value is empty is
            ' therefore looked up again every time.
            If supportRolesValue = "" Then
                If DesignerSettings.UseDefaultSecurity Then
                    Me.supportRolesValue = SecurityDefaults.RolesSetting
                Else
                    Dim appSettings As New GalvaVik.Designer.AppSettingsStore()
                    Dim RolesSetting As GalvaVik.Designer.AppSettingsItem = _
                        appSettings.GetSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SupportRoles)

                    If RolesSetting Is Nothing Then
                        'SmartESP GetSetting() handles AppSettingsItemNotFoundException, but ApplicationSetttings.GetSetting()
                        'does not.  The alternative is to bubble up AISNFE to the main code in all code related to the 
                        ' MSDE-based API, so we avoid all this and just handle it here.
                        Me.supportRolesValue = "ProprietoryRoles"
                        ' Saving the default is best effort: a failure is swallowed and the
                        ' default stays cached on this instance only, so a new panel instance
                        ' finds the key still missing and tries again.
                        Try
                            appSettings.SetSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.SupportRoles, "ProprietoryRoles")
                            appSettings.Save(False)
                        Catch ex As Exception
                            ' do nothing
                        End Try
                    Else
                        Me.supportRolesValue = RolesSetting.Value
                    End If

                End If
            End If
            ' Only the exact value "None" turns roles off; any other value, including the
            ' "ProprietoryRoles" default written above, counts as support.
            If Me.supportRolesValue = "None" Then
                Return False
            End If
            Return True
        End Get
    End Property

    Private ReadOnly Property SecurityMode() As String
        Get
            ' Same lazy caching as SupportsRoles, but the setting string itself is returned
            ' instead of a Boolean.
            If securityModeValue = "" Then
                If DesignerSettings.UseDefaultSecurity Then
                    Me.securityModeValue = SecurityDefaults.SecuritySetting
                Else
                    Dim appSettings As New GalvaVik.Designer.AppSettingsStore()
                    Dim SecuritySetting As GalvaVik.Designer.AppSettingsItem = _
                        appSettings.GetSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.Security)
                    If SecuritySetting Is Nothing Then
                        'SmartESP GetSetting() handles AppSettingsItemNotFoundException, but ApplicationSetttings.GetSetting()
                        'does not.  The alternative is to bubble up AISNFE to the main code in all code related to the 
                        ' MSDE-based API, so we avoid all this and just handle it here.
                        Me.securityModeValue = "ProprietorySecurity"
                        Try
                            appSettings.SetSetting(BaseClasses.Configuration.ApplicationSettings.ConfigurationKey.Security, "ProprietorySecurity")
                            appSettings.Save(False)
                        Catch ex As Exception
                            ' do nothing
                        End Try
                    Else
                        Me.securityModeValue = SecuritySetting.Value
                    End If
                End If
            End If
            Return Me.securityModeValue
        End Get
    End Property

    '
    'Clean up any resources being used.
    '
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    
    '
    'Required by the Windows Form Designer
    '
    Friend WithEvents OptionRadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionRadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionRadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents OptionRadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents SecurityRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents RolesTreeView As GalvaVik.CSharpUtilities.CustomControls.TreeViewMultiSelectVer2
    Private Function GetAccessLevels() As Object()
        Dim security As Object()
        ' New Object(2) creates three slots, indices 0 to 2, one for each access level, in the
        ' order not signed in, signed in, no one.
        security = New Object(2) {}
        security(0) = New GalvaVik.Designer.RoleOption( _
            "ANONYMOUS", _
            "Not signed-in users")

        security(1) = New GalvaVik.Designer.RoleOption( _
            "NOT_ANONYMOUS", _
            "Signed-in users")

        security(2) = New GalvaVik.Designer.RoleOption( _
            "NO_ACCESS", _
            "No one")

        Return security
    End Function

    Private Sub RolesTreeView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles RolesTreeView.MouseDown
        ' Clicks during loading do not count as edits; any other mouse-down on the tree marks the
        ' panel modified, even if nothing ends up changing.
        If Me.isLoading Then Exit Sub
        modifiedValue = True
    End Sub


    Private Sub ShowRolesTableUnreachableMessage()
        MessageBox.Show( _
            "It is not possible to edit your security settings " + _
            "because your Roles table is currently unreachable.  " + _
            Me.rolesTableError, "Unreachable Roles Table", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Case-insensitive test of a control name against a single pattern in which only a leading or
    ''' trailing star is a wildcard. A blank pattern matches anything, and a blank name matches no
    ''' other pattern. For the name "OrderGrid": "*" and "**" match; "*der*" matches by containment;
    ''' "*grid" matches by suffix; "order*" matches by prefix; "ordergrid" matches exactly. A star
    ''' in the middle is literal, so "or*id" fails.
    ''' </summary>
    Private Function MatchesNamePattern(ByVal securityControlName As String, _
        ByVal listOfNames As String) As Boolean

        If listOfNames Is Nothing OrElse listOfNames.Trim = "" Then
            Return True
        End If
        listOfNames = listOfNames.Trim.ToLower(System.Globalization.CultureInfo.InvariantCulture)


        If securityControlName Is Nothing OrElse _
            securityControlName.Trim = "" Then
            Return False
        End If
        securityControlName = securityControlName.Trim.ToLower(System.Globalization.CultureInfo.InvariantCulture)

        If listOfNames.StartsWith("*", StringComparison.InvariantCulture) Then
            If listOfNames.Length = 1 Then
                Return True
            End If
            If listOfNames.EndsWith("*", StringComparison.InvariantCulture) Then
                'security control name should contain the middle string *contains*
                If listOfNames.Length = 2 Then
                    Return True
                End If
                If securityControlName.Contains(listOfNames.Substring(1, listOfNames.Length() - 2)) Then
                    Return True
                End If
            Else
                'security control name  ends with string  *ends with
                If securityControlName.EndsWith(listOfNames.Substring(1), StringComparison.InvariantCultureIgnoreCase) Then
                    Return True
                End If
            End If
        Else
            If listOfNames.EndsWith("*", StringComparison.InvariantCulture) Then
                'security control name contains string starts with*
                If securityControlName.StartsWith(listOfNames.Substring(0, listOfNames.Length() - 1), StringComparison.InvariantCultureIgnoreCase) Then
                    Return True
                End If
            Else
                'exactly matching
                If securityControlName.Equals(listOfNames.Trim(), StringComparison.InvariantCultureIgnoreCase) Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    'Based on a tagged string of roles (or an untagged string of roles), return an untagged string of roles
    Friend Overrides Function ExtractTaggedRoles(ByVal taggedRoles As String) As String

        If taggedRoles.IndexOf("<PRoles>") = -1 Then
            'Roles are not tagged, so return the roles as-is, except that if there is no Proprietory Roles tag than
            'we assume that nothing is correct and we blank it out
            If taggedRoles.IndexOf("</") = -1 Then
                Return taggedRoles
            Else
                Return ""
            End If
        End If

        ' rolesStartPos skips past the opening tag, so for "<PRoles>A;B</PRoles>" it is 8,
        ' rolesEndPos is 11 and the three characters returned are "A;B". The closing tag must come
        ' after the opening one for the length to be non-negative.
        Dim rolesStartPos As Integer = taggedRoles.IndexOf("<PRoles>") + "<PRoles>".Length
        Dim rolesEndPos As Integer = taggedRoles.IndexOf("</PRoles>")
        Return taggedRoles.Substring(rolesStartPos, rolesEndPos - rolesStartPos)
    End Function


    Private Sub RolesTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles RolesTreeView.NodeMouseClick
        ' Checking a node adds its Name, not its text, to selectedRoles, and unchecking removes
        ' it; when roles are not editable, clicks leave selectedRoles unchanged.
        If Me.rolesEditableValue Then
            Dim selectedRole As String = e.Node.Name
            If e.Node.Checked Then
                Me.selectedRoles.Add(selectedRole)
            Else
                Me.selectedRoles.Remove(selectedRole)
            End If
        End If
    End Sub

End Class
End Namespace
