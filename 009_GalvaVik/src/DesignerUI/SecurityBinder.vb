' Lets the designer view and edit the roles required to reach the selected page or component. It
' reads the role-management and authentication types from the web configuration, writing defaults
' back when they are missing. It then picks the matching role-selection control and restores the
' search pattern, maximum count and selected-only filter from DesignerSettings. Selection,
' visibility and binder-tree events call LoadBindings and SaveBindings. LoadBindings reads the
' roles string into _OriginalRoles and the control. SaveBindings merges the control's tagged roles
' section back into that string with CreateRequiredRoles and writes it to the page's LoginRequired
' attribute or the component's RequiredRoles attribute.
Option Strict On
Option Explicit On

Imports System.IO
Imports BaseClasses.Configuration
Imports BaseClasses.Utils
Imports GalvaVik.Windows.Utils
Imports System.Reflection
Imports BaseClasses.Resources
Imports GalvaVik.Designer

Namespace DesignerUI
Friend Class SecurityBinder

	''' <summary>
	''' SaveBindings and the BinderExiting handler both skip saving while this is False.
	''' </summary>
	Private _databaseReachable As Boolean = True
	Private _errorMessage As String = ""
	''' <summary>
	''' Raised while the constructor, the Load handler and LoadBindings set up controls, and lowered
	''' when they finish.
	''' </summary>
	Private _ignoreEvents As Boolean = False
	''' <summary>
	''' Combined with SecuritySettings1.Changed in SaveBindings to decide whether anything needs
	''' saving; LoadBindings and a completed save both clear it.
	''' </summary>
	Private _Changed As Boolean = False
	''' <summary>
	''' Roles string exactly as LoadBindings read it. It is the base that CreateRequiredRoles merges
	''' edits into, the value compared against to detect edits, and what the control is reset to
	''' when the role-based security feature is not enabled.
	''' </summary>
	Private _OriginalRoles As String = ""
	''' <summary>
	''' Filter state passed to InitializeRolesList. InitializeUserControls overwrites all three from
	''' DesignerSettings, and btnOK_Click and UpdateDesignerSettings later change them from the
	''' search controls.
	''' </summary>
	Private _searchString As String = "a*"
	Private _pageSize As Integer = 100
	Private _selectedOnly As Boolean = True

	''' <summary>
	''' Raises _ignoreEvents for the whole of control setup, so the setting changes made during
	''' construction run while the flag is up.
	''' </summary>
	Friend Sub New()
		_ignoreEvents = True

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		InitializeUserControls()

		_ignoreEvents = False
	End Sub

	''' <summary>
	''' The concrete type (SecuritySettings, ActiveDirectorySecuritySettings, SPSecuritySettings or
	''' AzManSecuritySettings) is chosen from roleMan in InitializeUserControls, and the control is
	''' then added to pnlContent.
	''' </summary>
	Friend WithEvents SecuritySettings1 As AbstractSecuritySettings

	''' <summary>
	''' Values of the RoleManagement and AuthenticationType configuration keys, or the defaults
	''' written when a key is absent; SetInfoHeaderText reads both.
	''' </summary>
	Private roleMan As String = ""
	Private secType As String = ""
	Private _programmaticChange As Boolean = False


	''' <summary>
	''' Configures the info tips, restores the saved filter settings, resolves the security and role
	''' types from the web configuration, and creates and places the role-selection control. The
	''' control must exist before the Load handler and LoadBindings run, since both use
	''' SecuritySettings1 directly.
	''' </summary>
	Private Sub InitializeUserControls()

		Dim userControlResources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GalvaVik.DesignerUI.SecurityBinder))

		' InfoTip info & properties 
		usrInfoHeaderInfoTip.AutomaticDelay = 500
		usrInfoHeaderInfoTip.AutoPopDelay = 5000
		usrInfoHeaderInfoTip.Image = CType(userControlResources.GetObject("usrInfoHeaderInfoTip.Image"), System.Drawing.Image)
		usrInfoHeaderInfoTip.InfoText = userControlResources.GetString("usrInfoHeaderInfoTip.InfoText")
		usrInfoHeaderInfoTip.InitialDelay = 500


		'Info Tip information and properties
		csInfoTipPagesSecurity.AutomaticDelay = 500
		csInfoTipPagesSecurity.AutoPopDelay = 5000
		csInfoTipPagesSecurity.Image = CType(userControlResources.GetObject("csInfoTipPagesSecurity.Image"), System.Drawing.Image)
		csInfoTipPagesSecurity.InfoText = ""
		csInfoTipPagesSecurity.InitialDelay = 500

		'InfoTip information and properties
		usrInactiveInfoTip.AutomaticDelay = 500
		usrInactiveInfoTip.AutoPopDelay = 5000
		usrInactiveInfoTip.Image = CType(userControlResources.GetObject("usrInactiveInfoTip.Image"), System.Drawing.Image)
		usrInactiveInfoTip.InfoText = userControlResources.GetString("usrInactiveInfoTip.InfoText")
		usrInactiveInfoTip.InitialDelay = 500


		'Info Tip information and properties
		usrInfoFooterInfoTip.AutomaticDelay = 500
		usrInfoFooterInfoTip.AutoPopDelay = 5000
		usrInfoFooterInfoTip.Image = CType(userControlResources.GetObject("usrInfoFooterInfoTip.Image"), System.Drawing.Image)
		usrInfoFooterInfoTip.InfoText = "Footer ITip."
		usrInfoFooterInfoTip.InitialDelay = 500

		'Info Tip
		' Updated Pages Security ITip
		csInfoTipPagesSecurity.InfoText = "Set Search  to" + Chr(13) + _
		Chr(10) + " - '*' to display all roles" + Chr(13) + Chr(10) + " - " + _
		"'abc*' to display all roles beginning with 'abc'" + Chr(13) + Chr(10) + _
		" - '*abc' to display all roles ending with 'abc'" + Chr(13) + Chr(10) + " - " + _
		"'*abc*' to display all roles containing 'abc'" + Chr(13) + Chr(10) + "Set Ma" + _
		"x to limit number of non-standard roles displayed"

		'Check boxes
		chkSelectedOnly.Checked = DesignerSettings.Current.SecuritySelectedRolesOnly
		' Keeps the field in step with the checkbox, because InitializeRolesList reads the field
		' rather than the control.
		_selectedOnly = DesignerSettings.Current.SecuritySelectedRolesOnly

		_programmaticChange = False

		Dim webConfigSettings As WebConfigSettings = New WebConfigSettings(False)

		' Determine security type/method

		Dim rolemanagementSetting As AppSettingsItem = webConfigSettings. _
			GetAppSetting(ApplicationSettings.ConfigurationKey.RoleManagement)
		' A missing RoleManagement key is treated as "ProprietoryRoles" for this session and also
		' written back. A failed save is swallowed, so the pane still works with the in-memory
		' default.
		If rolemanagementSetting Is Nothing Then
			roleMan = "ProprietoryRoles"
			Try
				webConfigSettings.SetAppSetting(ApplicationSettings.ConfigurationKey.RoleManagement, _
					"ProprietoryRoles")
				webConfigSettings.Save(False)
			Catch ex As Exception

			End Try
		Else
			roleMan = rolemanagementSetting.Value
		End If

		Dim securitySource As AppSettingsItem = webConfigSettings. _
			GetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType)

		' Same pattern as above for the AuthenticationType key, defaulting to
		' "ProprietorySecurity".
		If securitySource Is Nothing Then
			secType = "ProprietorySecurity"
			Try
				webConfigSettings.SetAppSetting(ApplicationSettings.ConfigurationKey.AuthenticationType, _
					"ProprietorySecurity")
				webConfigSettings.Save(False)
			Catch ex As Exception

			End Try

		Else
			secType = securitySource.Value
		End If

		' Every branch restores the search pattern, turning an empty saved pattern into "*". The
		' default maximum is 200 for ProprietoryRoles, None and unknown values, and 100 for
		' WindowsUsersGroups, SharePoint and AzMan. The branches differ in which control they
		' create; only the Case Else branch uses the parameterless constructor and leaves
		' SetCheckBoxes unset.
		Select Case (roleMan)


			Case "ProprietoryRoles"
				If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
					tbxPattern.Text = "*"
				Else
					tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
				End If

				If DesignerSettings.Current.SecurityRolesQty = "" Then
					' default to 200
					Me.tbxQty.Text = 200.ToString()
				Else
					Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
				End If

				SecuritySettings1 = New SecuritySettings(500, 296)
				SecuritySettings1.SetCheckBoxes = True

			Case "None"

				If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
					tbxPattern.Text = "*"
				Else
					tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
				End If

				If DesignerSettings.Current.SecurityRolesQty = "" Then
					' default to 200
					Me.tbxQty.Text = 200.ToString()
				Else
					Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
				End If

				SecuritySettings1 = New SecuritySettings(500, 296)
				SecuritySettings1.SetCheckBoxes = True

			Case "WindowsUsersGroups"

				If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
					tbxPattern.Text = "*"
				Else
					tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
				End If

				If DesignerSettings.Current.SecurityRolesQty = "" Then
					' default to 100
					Me.tbxQty.Text = 100.ToString()
				Else
					Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
				End If

				SecuritySettings1 = New ActiveDirectorySecuritySettings(500, 296)
				SecuritySettings1.SetCheckBoxes = True

			Case "SharePoint"

				If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
					tbxPattern.Text = "*"
				Else
					tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
				End If

				If DesignerSettings.Current.SecurityRolesQty = "" Then
					' default to 100
					Me.tbxQty.Text = 100.ToString()
				Else
					Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
				End If

				SecuritySettings1 = New SPSecuritySettings(500, 296)
				SecuritySettings1.SetCheckBoxes = True

			Case "AzMan"

				If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
					tbxPattern.Text = "*"
				Else
					tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
				End If

				If DesignerSettings.Current.SecurityRolesQty = "" Then
					' default to 100
					Me.tbxQty.Text = 100.ToString()
				Else
					Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
				End If

				SecuritySettings1 = New AzManSecuritySettings(500, 296)
				SecuritySettings1.SetCheckBoxes = True

			Case Else

				If DesignerSettings.Current.SecurityRolesSearchPattern = "" Then
					tbxPattern.Text = "*"
				Else
					tbxPattern.Text = DesignerSettings.Current.SecurityRolesSearchPattern
				End If

				If DesignerSettings.Current.SecurityRolesQty = "" Then
					' default to 200
					Me.tbxQty.Text = 200.ToString()
				Else
					Me.tbxQty.Text = DesignerSettings.Current.SecurityRolesQty
				End If


				SecuritySettings1 = New SecuritySettings()

		End Select


		' Reads back the quantity just placed in the text box. It is either a literal default or
		' the saved setting, which UpdateDesignerSettings writes with Integer.ToString.
		_pageSize = Integer.Parse(Me.tbxQty.Text)
		_searchString = tbxPattern.Text

		_programmaticChange = True


		' Position and size are fixed here. The anchors on all four sides let the control grow
		' with pnlContent, and MinimumSize stops it shrinking below 411 by 50.
		SecuritySettings1.Location = New System.Drawing.Point(9, 77)
		SecuritySettings1.Size = New System.Drawing.Size(500, 296)
		SecuritySettings1.MinimumSize = New System.Drawing.Size(411, 50)
		SecuritySettings1.TabIndex = 7
		SecuritySettings1.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or _
		AnchorStyles.Right Or AnchorStyles.Bottom

		pnlContent.Controls.Add(SecuritySettings1)

	End Sub


	''' <summary>
	''' In design mode it returns at once. Otherwise it sets the header or inactive message first,
	''' and only when a user table exists does it hand the control the table definitions and the
	''' role table's connection. The Finally block restores the cursor and lowers _ignoreEvents on
	''' every exit, the early return included.
	''' </summary>
	Private Sub SecurityBinder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Try
			_ignoreEvents = True

			BindingWizard.Instance.Cursor = Cursors.WaitCursor

			If Not IsNothing(Me.Site) AndAlso Me.Site.DesignMode Then
				BindingWizard.Instance.Cursor = Cursors.Default
				Return
			End If

			SetInfoHeaderText()

			If IsAppSecurityConfigured Then

				SecuritySettings1.SetTableDefn(SecurityBinder.GetUserRoleTableDefinition(), _
					SecurityBinder.GetRoleTableDefinition())
				' Compares the shared RoleBasedSecurityType.secType value, not this pane's secType
				' field. Under proprietary security the search controls are enabled only when a
				' role table definition was found.
				If RoleBasedSecurityType.secType = "ProprietorySecurity" Then
					If SecuritySettings1.RoleTableDefn Is Nothing Then
						EnableDisableSearchControls(False)
					Else
						EnableDisableSearchControls(True)
					End If
				Else
					EnableDisableSearchControls(True)
				End If
				SecuritySettings1.SetTableDefn(SecurityBinder.GetUserRoleTableDefinition(), _
					SecurityBinder.GetRoleTableDefinition())
				SecuritySettings1.RoleTableDBConnection = SecurityBinder.GetRoleTableDBConnection()

				BindingWizard.Instance.Cursor = Cursors.Default

				tbxPattern.Focus()

			End If
		Finally
			_ignoreEvents = False
			BindingWizard.Instance.Cursor = Cursors.Default
		End Try
	End Sub

	''' <summary>
	''' Decides whether the page at the root of the selected node's tree is one of the sign-in or
	''' signed-out pages, for both the Small and Large device sizes. Each configured page path is
	''' reduced to its layout-file root and compared case-insensitively with the root node's text
	''' reduced the same way. Any exception gives False.
	''' </summary>
	Private Function IfNodeIsSignInOutPage() As Boolean
		Dim signedInPageMobile As String
		Dim signedOutPageMobile As String

		Dim signedInPageWeb As String
		Dim signedOutPageWeb As String
		signedInPageMobile = GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Designer.Cdf.Constants.DeviceSizeEnum.Small)
		signedOutPageMobile = GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Designer.Cdf.Constants.DeviceSizeEnum.Small)

		signedInPageWeb = GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Designer.Cdf.Constants.DeviceSizeEnum.Large)
		signedOutPageWeb = GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Designer.Cdf.Constants.DeviceSizeEnum.Large)
		Try
			' If both mobile pages are unset, the answer is False without checking the web pages.
			' A single unset page becomes an empty string, so it can only match an empty root
			' name.
			If (signedInPageMobile Is Nothing AndAlso signedOutPageMobile Is Nothing) Then
				Return False
			End If

			If signedInPageMobile Is Nothing Then
				signedInPageMobile = ""
			End If
			If signedOutPageMobile Is Nothing Then
				signedOutPageMobile = ""
			End If

			signedInPageMobile = FileUtils.GetFileName(signedInPageMobile)
			signedOutPageMobile = FileUtils.GetFileName(signedOutPageMobile)

			signedInPageMobile = GalvaVik.Designer.FileManager.GetLayoutFileRoot(signedInPageMobile)
			signedOutPageMobile = GalvaVik.Designer.FileManager.GetLayoutFileRoot(signedOutPageMobile)

			' Same rule for the Large device size: both web pages unset gives False, even if a
			' mobile page would have matched.
			If (signedInPageWeb Is Nothing AndAlso signedOutPageWeb Is Nothing) Then
				Return False
			End If

			If signedInPageWeb Is Nothing Then
				signedInPageWeb = ""
			End If
			If signedOutPageWeb Is Nothing Then
				signedOutPageWeb = ""
			End If

			signedInPageWeb = FileUtils.GetFileName(signedInPageWeb)
			signedOutPageWeb = FileUtils.GetFileName(signedOutPageWeb)

			signedInPageWeb = GalvaVik.Designer.FileManager.GetLayoutFileRoot(signedInPageWeb)
			signedOutPageWeb = GalvaVik.Designer.FileManager.GetLayoutFileRoot(signedOutPageWeb)

			' Climbs Parent links to the top of the binder tree. A null SelectedComponentNode
			' throws here, and the Catch turns that into False.
			Dim rootnode As BinderTreeNode = SelectedComponentNode
			Do While rootnode.Parent IsNot Nothing
				rootnode = CType(rootnode.Parent, BinderTreeNode)
			Loop
			Dim rootnodeStr As String = ""
			If rootnode IsNot Nothing Then
				rootnodeStr = GalvaVik.Designer.FileManager.GetLayoutFileRoot(rootnode.Text)
			End If
			If (Not signedInPageMobile.Equals(rootnodeStr, StringComparison.InvariantCultureIgnoreCase)) AndAlso _
				(Not signedOutPageMobile.Equals(rootnodeStr, StringComparison.InvariantCultureIgnoreCase)) AndAlso _
				(Not signedInPageWeb.Equals(rootnodeStr, StringComparison.InvariantCultureIgnoreCase)) AndAlso _
				(Not signedOutPageWeb.Equals(rootnodeStr, StringComparison.InvariantCultureIgnoreCase)) Then
				Return False
			End If
			Return True
		Catch ex As Exception
		End Try
		Return False
	End Function

	''' <summary>
	''' Checks run in a fixed order: sign-in or out page, then Master page (Type self-attribute
	''' equal to "Master", any case), then a root node that is not a page. Each of these shows a
	''' message on the inactive panel, hides the role control and stops. Otherwise the control is
	''' shown, and the security and role types may add a permissions note or an inactive message.
	''' </summary>
	Private Sub SetInfoHeaderText()
		Dim informationText As String = "this page or component"
		Dim selectedComponent As String
		If SelectedComponentName Is Nothing Then
			selectedComponent = informationText
		Else
			If IfNodeIsSignInOutPage() Then
				selectedComponent = SelectedComponentNode.Text.Replace(".html", ".ascx")
				UpdateInactivePanel("Application security is not available for SignIn or SignOut pages.")
				Me.SecuritySettings1.Visible = False
				Exit Sub
			End If
			' Check for Master page 
			If Bindings.IsSelfAttributeExisting("Type") AndAlso _
					Bindings.GetSelfAttribute("Type", Nothing).Equals("Master", StringComparison.InvariantCultureIgnoreCase) Then
				UpdateInactivePanel("Application security is not available for Master pages.")
				SecuritySettings1.Visible = False
				Exit Sub
			End If
			If IsSelectedComponentTheRootNode Then
				If IsSelectedComponentAPage Then
					selectedComponent = SelectedComponentNode.Text.Replace(".html", ".aspx")
				Else
					selectedComponent = SelectedComponentNode.Text.Replace(".html", ".ascx")
					UpdateInactivePanel("Application security is not available for this Component Type.")
					SecuritySettings1.Visible = False
					Exit Sub
				End If
			Else
				' If the selected component is unbound, then there is no info.
				If IsSelectedComponentUnbound Then
					selectedComponent = informationText
				Else
					selectedComponent = SelectedComponentName
				End If
			End If
		End If
		SecuritySettings1.Visible = True


		' The only combinations handled are ProprietorySecurity with role management "None", which
		' explains how old roles are treated, and security type "None", which points to the
		' wizard. ProprietorySecurity with ProprietoryRoles leaves the label as it is.
		If secType = "ProprietorySecurity" Then
			If roleMan = "ProprietoryRoles" Then
			Else
				If roleMan = "None" Then
					lblPermissions.Text = "Role-based security type is set to 'None'." + System.Environment.NewLine + _
					"Any previously assigned roles are treated as 'Signed-in users'."
				End If
			End If
		Else
			If secType = "None" Then
				UpdateInactivePanel("Use the Application Security Wizard to enable security.")
			End If
		End If

		' Keeps the header info tip 5 pixels to the right of the permissions label, whose width
		' may have just changed with its text.
		usrInfoHeaderInfoTip.Location = New System.Drawing.Point(lblPermissions.Location.X + lblPermissions.Width + 5, usrInfoHeaderInfoTip.Location.Y)
	End Sub

	''' <summary>
	''' Saves the outgoing component's roles before the selection moves, while SelectedComponent
	''' still refers to it.
	''' </summary>
	Private Sub BaseBinderPane_SelectedComponentChanging(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedComponentChanging
		If Visible Then SaveBindings()
	End Sub

	''' <summary>
	''' Reloads for the new selection only when the pane is visible, but always refreshes the header
	''' so a hidden pane shows the right state when it is shown again.
	''' </summary>
	Private Sub BaseBinderPane_SelectedComponentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SelectedComponentChanged
		If Visible Then LoadBindings()
		SetInfoHeaderText()
	End Sub

	Private Sub BaseBinderPane_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
		SaveBindings()
	End Sub

	''' <summary>
	''' Hiding the pane saves pending edits and showing it reloads them; nothing happens in design
	''' mode.
	''' </summary>
	Private Sub BaseBinderPane_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
		If Not IsNothing(Me.Site) AndAlso Me.Site.DesignMode Then
			Return
		End If
		If Not Visible Then
			SaveBindings()
		Else
			LoadBindings()
		End If
		SetInfoHeaderText()
	End Sub

	''' <summary>
	''' Saves on exit only when the pane is visible, holds focus and the database is reachable.
	''' </summary>
	Private Sub formBinder_BinderExiting(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles formBinder.BinderExiting
		If Visible AndAlso ContainsFocus AndAlso _databaseReachable Then SaveBindings()
	End Sub

	''' <summary>
	''' These binder handlers ignore events this pane raised itself, such as the one from
	''' PostSaveDirtyFlagCheck, so a save does not trigger a reload of the same pane. They also
	''' ignore events for other nodes. Null arguments are treated as applying to the current node.
	''' </summary>
	Private Sub formBinder_ComponentPassthroughAttributesChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.ComponentPassthroughAttributesChanged
		If sender Is Me Then Return
		If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then Return
		If Visible Then LoadBindings()
	End Sub

	Private Sub formBinder_NodeBound(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.NodeBound
		If sender Is Me Then Return
		If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then Return
		If Visible Then LoadBindings()
		SetInfoHeaderText()
	End Sub

	Private Sub formBinder_NodeUnBound(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.NodeUnBound
		If sender Is Me Then Return
		If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then Return
		If Visible Then LoadBindings()
		SetInfoHeaderText()
	End Sub

	Private Sub formBinder_ComponentTypeChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.ComponentTypeChanged
		If sender Is Me Then Return
		If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then Return
		If Visible Then LoadBindings()
	End Sub

	Private Sub formBinder_ComponentDisplayStyleChanged(ByVal sender As Object, ByVal btna As BinderTreeNodeArgs) Handles formBinder.ComponentDisplayStyleChanged
		If sender Is Me Then Return
		If Not IsNothing(btna) AndAlso SelectedComponentNode IsNot btna.Node Then Return
		If Visible Then LoadBindings()
	End Sub

	''' <summary>
	''' Security counts as configured when the application has a user table.
	''' </summary>
	Private ReadOnly Property IsAppSecurityConfigured() As Boolean
		Get
			Return GalvaVik.Designer.ApplicationFunctions.IsUserTablePresent
		End Get
	End Property

	Private ReadOnly Property IsAppHasCustomRoles() As Boolean
		Get
			Return GalvaVik.Designer.ApplicationFunctions.IsUserRolesTablePresent(GalvaVik.Designer.ApplicationFunctions.GetApplicationName)
		End Get
	End Property

	''' <summary>
	''' Merges one tagged section from the control into the stored roles string. Sections are
	''' &lt;PRoles&gt;, &lt;WUG&gt;, &lt;SP&gt; and &lt;AM&gt;, and the first tag found in
	''' newString, checked in that order, picks the section to replace. An empty section in
	''' newString removes that section from the original; a section the original lacks is appended.
	''' If newString has none of these tags, the original is returned unchanged. Example: original
	''' "Admin;Sales" and new "&lt;WUG&gt;G1&lt;/WUG&gt;" give
	''' "&lt;PRoles&gt;Admin;Sales&lt;/PRoles&gt;&lt;WUG&gt;G1&lt;/WUG&gt;".
	''' </summary>
	Private Function CreateRequiredRoles(ByVal originalString As String, ByVal newString As String) As String
		If originalString Is Nothing Then originalString = ""
		If newString Is Nothing Then newString = ""


		' When the trimmed strings are equal, newString is returned untouched and no normalisation
		' happens.
		If originalString.Trim = newString.Trim Then
			Return newString
		ElseIf originalString.IndexOf("</") = -1 And originalString.Length > 0 Then
			originalString = "<PRoles>" + originalString + "</PRoles>"
		ElseIf originalString.Trim.IndexOf("<") > 0 Then
			If originalString.IndexOf("<PRoles>") = -1 Then
				originalString = "<PRoles>" + _
								 originalString.Substring(0, originalString.IndexOf("<")) + "</PRoles>" + _
								 originalString.Substring(originalString.IndexOf("<"))
			Else
				originalString = originalString.Substring(originalString.IndexOf("<"))
			End If
		End If
		If newString.IndexOf("<WUG>") >= 0 Then
			' An open tag followed at once by its close tag means the section was cleared.
			' Example: original "<PRoles>A</PRoles><SP>X</SP>" with new "<SP></SP>" returns
			' "<PRoles>A</PRoles>".
			If newString.IndexOf("<WUG>") + "<WUG>".Length = newString.IndexOf("</WUG>") Then
				newString = ""
			End If
			If originalString.IndexOf("<WUG>") >= 0 Then
				Dim leftWUG As String
				Dim indexOfWUG As Integer = originalString.IndexOf("<WUG>")
				leftWUG = originalString.Substring(0, indexOfWUG)
				Dim indexOfEndWUG As Integer = originalString.IndexOf("</WUG>") + "</WUG>".Length
				Dim rightWUG As String
				rightWUG = originalString.Substring(indexOfEndWUG, originalString.Length - indexOfEndWUG)
				Return leftWUG + newString + rightWUG
			Else
				Return originalString + newString
			End If
		ElseIf newString.IndexOf("<SP>") >= 0 Then
			If newString.IndexOf("<SP>") + "<SP>".Length = newString.IndexOf("</SP>") Then
				newString = ""
			End If
			If originalString.IndexOf("<SP>") >= 0 Then
				Dim leftSP As String
				Dim indexOfSP As Integer = originalString.IndexOf("<SP>")
				leftSP = originalString.Substring(0, indexOfSP)
				Dim indexOfEndSP As Integer = originalString.IndexOf("</SP>") + "</SP>".Length
				Dim rightSP As String
				rightSP = originalString.Substring(indexOfEndSP, originalString.Length - indexOfEndSP)
				Return leftSP + newString + rightSP
			Else
				Return originalString + newString
			End If
		ElseIf newString.IndexOf("<PRoles>") >= 0 Then
			If newString.IndexOf("<PRoles>") + "<PRoles>".Length = newString.IndexOf("</PRoles>") Then
				newString = ""
			End If
			If originalString.IndexOf("<PRoles>") >= 0 Then
				Dim leftPRoles As String
				Dim indexOfPRoles As Integer = originalString.IndexOf("<PRoles>")
				leftPRoles = originalString.Substring(0, indexOfPRoles)
				Dim indexOfEndPRoles As Integer = originalString.IndexOf("</PRoles>") + "</PRoles>".Length
				Dim rightPRoles As String
				rightPRoles = originalString.Substring(indexOfEndPRoles, originalString.Length - indexOfEndPRoles)
				Return leftPRoles + newString + rightPRoles
			Else
				Return originalString + newString
			End If
		ElseIf newString.IndexOf("<AM>") >= 0 Then
			If newString.IndexOf("<AM>") + "<AM>".Length = newString.IndexOf("</AM>") Then
				newString = ""
			End If
			If originalString.IndexOf("<AM>") >= 0 Then
				Dim leftAM As String
				Dim indexOfAM As Integer = originalString.IndexOf("<AM>")
				leftAM = originalString.Substring(0, indexOfAM)
				Dim indexOfEndAM As Integer = originalString.IndexOf("</AM>") + "</AM>".Length
				Dim rightAM As String
				rightAM = originalString.Substring(indexOfEndAM, originalString.Length - indexOfEndAM)
				Return leftAM + newString + rightAM
			Else
				Return originalString + newString
			End If
		Else
			Return originalString
		End If
	End Function

	''' <summary>
	''' Builds the merged string first. The local flag is True only when neither change flag is set
	''' and the merged string equals _OriginalRoles; only when it is False does saving go on. Saving
	''' still stops for an inactive panel, an unbound component, a non-root component that cannot be
	''' secured, or an unreachable database.
	''' </summary>
	Friend Overrides Sub SaveBindings()
		Dim newRequiredRoles As String = CreateRequiredRoles(_OriginalRoles, SecuritySettings1.GetRequiredRolesFromUI)

		Dim changed As Boolean = Not _Changed AndAlso Not SecuritySettings1.Changed AndAlso (_OriginalRoles = newRequiredRoles)

		If Not changed Then
			If pnlInactive.Visible = True Then
				Return
			End If
			If Not IsNothing(Bindings) Then
				If IsSelectedComponentUnbound Then
					Return
				End If
				If Not IsSelectedComponentTheRootNode AndAlso Not SelectedComponent.IsSecurable() Then
					Return
				End If
				'make sure database is reachable.
				If Not _databaseReachable Then
					Return
				End If

				' The pre and post dirty-flag checks bracket the write, so PostSaveDirtyFlagCheck
				' can see whether the write dirtied the component file.
				PreSaveDirtyFlagCheck()
				'make sure enterprise license features are enabled
				If Not Designer.LicenseFeatures.IsFeatureEnabled(Designer.LicenseFeatures.Features.RoleBasedSecurity) AndAlso _OriginalRoles <> newRequiredRoles Then
					' Required roles are being applied for first time in this session, therefore show the message.
					Tools.LicenseManager.ShowFeatureMessage(Designer.LicenseFeatures.Features.RoleBasedSecurity)
					' Without the role-based security feature, a real change to the roles is not
					' saved; the control is reset to the loaded roles after the feature message.
					' If the strings are equal and only a change flag is set, the else branch
					' still saves.
					SecuritySettings1.InitializeRequiredRoles(_OriginalRoles)
				Else
					Me.SaveRequiredRoles(newRequiredRoles)
				End If

				PostSaveDirtyFlagCheck()

				'unset the changed flag... whether in previous, present Or future loadbindings.
				_Changed = False
			End If
		End If
	End Sub


	''' <summary>
	''' After the base check, a dirty component file makes the pane raise
	''' ComponentPassthroughAttributesChanged with itself as sender. Other panes then reload the
	''' node, while this pane's handler ignores it. Any failure while raising the event is ignored.
	''' </summary>
	Protected Overrides Sub PostSaveDirtyFlagCheck()

		MyBase.PostSaveDirtyFlagCheck()

		If Not Binder.CbfIsDirty Then Return

		' If the cbf was dirty, then raise the parent/child component changed event
		Try
			Dim btna As New BinderTreeNodeArgs(SelectedComponentNode)
			Binder.OnComponentPassthroughAttributesChanged(Me, btna)
		Catch e As Exception
			' just ignore errors
		End Try
	End Sub

	''' <summary>
	''' Shows the inactive panel and returns when there are no bindings, the component is unbound,
	''' or a non-root component cannot be secured. Root nodes always fall through to loading.
	''' _OriginalRoles is set before the roles list and selection are built, so SaveBindings
	''' compares against what was loaded.
	''' </summary>
	Friend Overrides Sub LoadBindings()

		BindingWizard.Instance.Cursor = Cursors.WaitCursor

		_ignoreEvents = True

		If IsNothing(Bindings) OrElse IsSelectedComponentUnbound Then
			UpdateInactivePanel(IsAppSecurityConfigured, False)
			BindingWizard.Instance.Cursor = Cursors.Default
			Return
		ElseIf IsSelectedComponentTheRootNode Then
			UpdateInactivePanel(IsAppSecurityConfigured, True)

		ElseIf Not SelectedComponent.IsSecurable() Then
			UpdateInactivePanel(IsAppSecurityConfigured, False)
			BindingWizard.Instance.Cursor = Cursors.Default
			Return
		End If

		UpdateInactivePanel(IsAppSecurityConfigured, True)
		' set up lists from user tables
		SecuritySettings1.InitializeRadioButtons()
		Dim requiredRoles As String = LoadRequiredRoles()
		_OriginalRoles = requiredRoles
		SecuritySettings1.InitializeRolesList(_pageSize, _searchString, _selectedOnly, True)
		SecuritySettings1.InitializeRequiredRoles(requiredRoles)

		_ignoreEvents = False
		_Changed = False

		BindingWizard.Instance.Cursor = Cursors.Default

	End Sub

	''' <summary>
	''' Starts with both labels and the panel hidden and at the back. "Cannot have security
	''' properties" takes precedence over "not configured", and when the tag is securable and
	''' security is configured the panel stays hidden. The tag message uses the text of the wizard
	''' tree's selected node.
	''' </summary>
	Private Sub UpdateInactivePanel(ByVal bIsSecurityConfigured As Boolean, ByVal bIsTagSecurable As Boolean)

		lblTagUnsecurable.Visible = False
		lblSecurityNotConfigured.Visible = False
		pnlInactive.Visible = False
		pnlInactive.SendToBack()

		If (Not bIsTagSecurable) Then
			pnlInactive.BringToFront()
			pnlInactive.Visible = True
			lblTagUnsecurable.BringToFront()
			lblTagUnsecurable.Visible = True
			lblTagUnsecurable.Text = BindingWizard.Instance.treeBinderMain.SelectedNode.Text + " cannot have security properties."
			usrInactiveInfoTip.Location = New System.Drawing.Point(lblTagUnsecurable.Location.X + lblTagUnsecurable.Width + 5, lblTagUnsecurable.Location.Y)
		ElseIf (Not bIsSecurityConfigured) Then
			pnlInactive.BringToFront()
			pnlInactive.Visible = True
			lblSecurityNotConfigured.BringToFront()
			lblSecurityNotConfigured.Visible = True
			usrInactiveInfoTip.Location = New System.Drawing.Point(lblSecurityNotConfigured.Location.X + lblSecurityNotConfigured.Width + 5, lblSecurityNotConfigured.Location.Y)
		End If
	End Sub

	''' <summary>
	''' Always shows the panel with the unsecurable label carrying the given text, hiding the
	''' not-configured label; it does not hide SecuritySettings1, so callers do that themselves.
	''' </summary>
	Private Sub UpdateInactivePanel(ByVal text As String)

		lblSecurityNotConfigured.Visible = False
		pnlInactive.BringToFront()
		pnlInactive.Visible = True
		lblTagUnsecurable.BringToFront()
		lblTagUnsecurable.Visible = True
		lblTagUnsecurable.Text = text
		usrInactiveInfoTip.Location = New System.Drawing.Point(lblTagUnsecurable.Location.X + lblTagUnsecurable.Width + 5, lblTagUnsecurable.Location.Y)
	End Sub

	Private Sub SaveRequiredRoles(ByVal requiredRoles As String)
		' If there are no required roles, don't use the attribute.
		If Len(requiredRoles) < 1 Then
			' An empty string is turned into Nothing so the branches below can test one value for
			' "no roles".
			requiredRoles = Nothing
		End If
		' Save the required roles
		If IsSelectedComponentTheRootNode Then
			If IsNothing(requiredRoles) Then
				Bindings.CreateOrUpdateSelfAttribute("LoginRequired", "")
			Else
				Bindings.CreateOrUpdateSelfAttribute("LoginRequired", requiredRoles)
			End If
		Else
			If SelectedComponent.IsPropertyExists("RequiredRoles", False) Then
				Bindings.RemoveCompositorPassthroughAttribute(SelectedComponentName, "RequiredRoles", False)
			End If

			If Not IsNothing(requiredRoles) Then
				Bindings.CreateOrUpdateCompositorPassthroughAttribute(SelectedComponentName, "RequiredRoles", requiredRoles)
			End If
		End If
	End Sub

	'Load the required user roles of the selected page or component
	Private Function LoadRequiredRoles() As String

		' Load the required roles and update the UI
		Dim requiredRoles As String = ""
		' For a root page an existing LoginRequired attribute is used. Otherwise the value is read
		' from the page's layout HTML and then stored as the attribute, even when empty, so later
		' loads take the first branch. For a component the RequiredRoles property is read if
		' present. The result is trimmed, and a Nothing value becomes "".
		If IsSelectedComponentTheRootNode Then
			If Bindings.IsSelfAttributeExisting("LoginRequired") Then
				requiredRoles = Bindings.GetSelfAttribute("LoginRequired", Nothing)
			Else
				Dim appDirectory As String = ""
				Dim htmlText As String = ""
				If Bindings.IsSelfAttributeExisting("Layout") Then
					appDirectory = GalvaVik.Designer.SharedUtils.GetApplicationDirectory() + "\" + Bindings.GetSelfAttribute("Layout", Nothing)
					appDirectory = appDirectory.Replace("/", "\")
					' Points the path at the layout's HTML file. Example: layout "Pages/Home.xml"
					' gives "<app dir>\Pages\Home.html". A name already ending in "html" is kept,
					' and any other name loses its last four characters before "html" is added, so
					' "Home.aspx" becomes "Home.html".
					If appDirectory.ToLowerInvariant.EndsWith(".xml") Then
						appDirectory = appDirectory.Substring(0, appDirectory.Length - 3) + "html"
					ElseIf appDirectory.ToLowerInvariant.EndsWith("html") Then
						'do nothing.
					Else
						appDirectory = appDirectory.Substring(0, appDirectory.Length - 4) + "html"
					End If
					If System.IO.File.Exists(appDirectory) Then
						htmlText = RoleBasedSecurityWizardUtils.GetLayoutHTML(appDirectory)
					End If
					If Not IsNothing(htmlText) Then
						If Not htmlText.Trim = "" Then
							' Takes the LoginRequired attribute of the
							' BaseClasses:BasePageSettings element in the layout HTML; a missing
							' file or blank HTML leaves the roles as "".
							requiredRoles = GalvaVik.Designer.PanelTemplateManager.GetAttributeValue(htmlText, "BaseClasses:BasePageSettings", "LoginRequired")
						End If
					End If
				End If
				Bindings.CreateOrUpdateSelfAttribute("LoginRequired", requiredRoles)
			End If
		Else
			If SelectedComponent.IsPropertyExists("RequiredRoles", False) Then
				requiredRoles = SelectedComponent.GetPropertyString("RequiredRoles", False, Nothing)

			End If
		End If
		Return Trim(requiredRoles)
	End Function


	''' <summary>
	''' Builds the component's .aspx URL from its GenerateDirectory and Name attributes and compares
	''' it exactly, case included, with the four sign-in and signed-out page URLs. Unlike
	''' IfNodeIsSignInOutPage, any one of the four being unset gives False, as does any exception.
	''' </summary>
	Private Shared Function IsSignInOrSignOutPage(ByVal cdfcomponent As GalvaVik.Designer.Cdf.ComponentDefinition) As Boolean
		Try
			Dim componentUrl As String = GalvaVik.Designer.CommonUtils.GetApplicationPathURL( _
			 cdfcomponent.GetSelfAttribute("GenerateDirectory", Nothing), _
			 cdfcomponent.GetSelfAttribute("Name", Nothing) + ".aspx")
			'get the sign in/out page urls
			Dim signedInPageMobile As String
			Dim signedOutPageMobile As String
			Dim signedInPageWeb As String
			Dim signedOutPageWeb As String
			signedInPageMobile = GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Designer.Cdf.Constants.DeviceSizeEnum.Small)
			signedOutPageMobile = GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Designer.Cdf.Constants.DeviceSizeEnum.Small)

			signedInPageWeb = GalvaVik.Designer.ApplicationFunctions.GetSignInPage(Designer.Cdf.Constants.DeviceSizeEnum.Large)
			signedOutPageWeb = GalvaVik.Designer.ApplicationFunctions.GetSignedOutPage(Designer.Cdf.Constants.DeviceSizeEnum.Large)
			If (signedInPageMobile Is Nothing) OrElse (signedOutPageMobile Is Nothing) Then
				Return False
			End If
			If (signedInPageWeb Is Nothing) OrElse (signedOutPageWeb Is Nothing) Then
				Return False
			End If


			If componentUrl = signedInPageMobile Then Return True
			If componentUrl = signedOutPageMobile Then Return True
			If componentUrl = signedInPageWeb Then Return True
			If componentUrl = signedOutPageWeb Then Return True
			Return False
		Catch
		End Try
		Return False
	End Function


	' Finds the user table that holds the roles by searching the linked tables.
	' Returns Nothing if there is no such table yet.
	Public Shared Function GetUserRoleTableDefinition() As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
		Dim i As Integer = 0

		Dim tables As List(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition) = _
				GalvaVik.Designer.ApplicationFunctions.GetLinkedTables(True, True)
		Dim tableDefn As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
		For i = 0 To tables.Count - 1
			tableDefn = tables(i)
			' Only user-type tables with status "NORMAL" or empty are considered, and the first
			' role table in linked-table order wins.
			If GalvaVik.Designer.Definition.isUserType(tableDefn.Type) AndAlso (tableDefn.Status = "NORMAL" Or tableDefn.Status = "") Then

				If tableDefn.IsRoleTable Then
					Return tableDefn
				End If
			End If

		Next

		Return Nothing

	End Function

	' Gets the table definition pointed to by the Role column of the default
	' Users table, or the Users table itself when it has no foreign key for roles.
	Public Shared Function GetRoleTableDefinition() As GalvaVik.Designer.SchemaManagement.XmlTableDefinition

		Dim usersTable As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = GetUserRoleTableDefinition()
		If usersTable Is Nothing Then

			Return Nothing

		End If
		' The users table's role column decides the result. With a foreign key, the answer is the
		' linked table whose TableName exactly matches the key's parent table, or Nothing if none
		' matches. Without one, the users table itself holds the roles.
		Dim roleCol As GalvaVik.Designer.SchemaManagement.ColumnDefinition = usersTable.GetColumnByAnyName(usersTable.RoleRoleId)
		If roleCol.ForeignKey IsNot Nothing Then
			' There is a Role column.  Verify that it maps to a table.
			Dim parentTableName As String = roleCol.ForeignKey.ParentTable

			Dim tables As List(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition) = _
							 GalvaVik.Designer.ApplicationFunctions.GetLinkedTables(True, True)
			For Each tableDefn As GalvaVik.Designer.SchemaManagement.XmlTableDefinition In tables

				If parentTableName = tableDefn.TableName Then
					Return tableDefn
				End If
			Next
			' Not found
			Return Nothing
		End If

		Return usersTable

	End Function

	''' <summary>
	''' Uses the same filter and ordering as GetUserRoleTableDefinition and returns that table's
	''' connection, so the two stay consistent only while their conditions match.
	''' </summary>
	Friend Shared Function GetRoleTableDBConnection() As DatabaseConnection
		Dim i As Integer = 0

		Dim tables As List(Of GalvaVik.Designer.SchemaManagement.XmlTableDefinition) = _
				GalvaVik.Designer.ApplicationFunctions.GetLinkedTables(True, True)
		Dim tableDefn As GalvaVik.Designer.SchemaManagement.XmlTableDefinition
		For i = 0 To tables.Count - 1
			tableDefn = tables(i)
			If GalvaVik.Designer.Definition.isUserType(tableDefn.Type) AndAlso (tableDefn.Status = "NORMAL" Or tableDefn.Status = "") Then

				If tableDefn.IsRoleTable Then
					Return tableDefn.Connection
				End If
			End If
		Next

		Return Nothing

	End Function

	''' <summary>
	''' Updates only the filter field; the roles list is rebuilt on the next OK click or
	''' LoadBindings.
	''' </summary>
	Private Sub chkSelectedOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectedOnly.CheckedChanged
		_selectedOnly = chkSelectedOnly.Checked
	End Sub

	''' <summary>
	''' Validates the quantity before changing any state. A blank value or 0 means 1000; a negative
	''' or non-integer value shows an error and changes nothing, so " 25 " gives 25, "0" gives 1000
	''' and "-3" is rejected. A blank pattern means "*".
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		Dim qty As Integer
		If tbxQty.Text.Trim = "" Then
			_pageSize = 1000
		ElseIf Not Integer.TryParse(tbxQty.Text.Trim, qty) OrElse (qty < 0) Then
			MessageBox.Show("Please enter a number between 0 and " + Integer.MaxValue.ToString() + ".", _
							"Invalid Maximum Roles", _
							MessageBoxButtons.OK, _
							MessageBoxIcon.Error)
			Return
		Else
			_pageSize = qty
		End If
		If _pageSize = 0 Then
			_pageSize = 1000
		End If
		If tbxPattern.Text.Trim = "" Then
			_searchString = "*"
		Else
			_searchString = tbxPattern.Text.Trim
		End If


		' Captures the roles ticked in the control before rebuilding the list, then applies them
		' again so re-filtering does not lose the user's current selection.
		Dim requiredRoles As Object = SecuritySettings1.GetRequiredRolesFromUI()
		SecuritySettings1.InitializeRolesList(_pageSize, _searchString, _selectedOnly, True)
		SecuritySettings1.InitializeRequiredRoles(CStr(requiredRoles))
	End Sub


	''' <summary>
	''' Copies the search controls into the fields and then into DesignerSettings. Integer.TryParse
	''' overwrites _pageSize with 0 on failure, so the previous value is restored for invalid or
	''' negative text. The pattern is stored untrimmed.
	''' </summary>
	Friend Sub UpdateDesignerSettings()

		Dim previousSize As Integer = _pageSize
		If Not Integer.TryParse(tbxQty.Text, _pageSize) OrElse (_pageSize < 0) Then
			_pageSize = previousSize
		End If

		_searchString = tbxPattern.Text
		_selectedOnly = chkSelectedOnly.Checked

		DesignerSettings.Current.SecurityRolesQty = _pageSize.ToString()
		DesignerSettings.Current.SecurityRolesSearchPattern = _searchString
		DesignerSettings.Current.SecuritySelectedRolesOnly = _selectedOnly

	End Sub

	''' <summary>
	''' Switches every search and filter control together; the Load handler calls it with the result
	''' of the role-table check.
	''' </summary>
	Friend Sub EnableDisableSearchControls(ByVal enable As Boolean)
		tbxQty.Enabled = enable
		tbxPattern.Enabled = enable
		btnOK.Enabled = enable
		gbxRoleControls.Enabled = enable
		chkSelectedOnly.Enabled = enable
	End Sub

	''' <summary>
	''' Set in KeyDown and read in the KeyPress that follows, because KeyPress alone cannot see the
	''' key code.
	''' </summary>
	Private nonNumberEntered As Boolean = False

	''' <summary>
	''' Allows top-row and keypad digits, Backspace and Delete. Any other key sets the flag, and so
	''' does holding Shift alone, so Shift+5 is refused even though 5 is a digit key.
	''' </summary>
	Private Sub tbxQty_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbxQty.KeyDown
		nonNumberEntered = False
		' Determine whether the keystroke is a number from the top of the keyboard.
		If e.KeyCode < Keys.D0 OrElse e.KeyCode > Keys.D9 Then
			' Determine whether the keystroke is a number from the keypad.
			If e.KeyCode < Keys.NumPad0 OrElse e.KeyCode > Keys.NumPad9 Then
				' Determine whether the keystroke is a backspace.
				If e.KeyCode <> Keys.Back AndAlso e.KeyCode <> Keys.Delete Then
					'A key other than 0-9 or Backspace was pressed. Set flag.
					nonNumberEntered = True
				End If
			End If
		End If
		' If shift key was pressed, it's not a number.
		If Control.ModifierKeys = Keys.Shift Then
			nonNumberEntered = True
		End If
	End Sub

	''' <summary>
	''' Marking the event handled stops the character from being inserted into the quantity box.
	''' </summary>
	Private Sub tbxQty_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbxQty.KeyPress
		' Check for the flag being set in the KeyDown event.
		If nonNumberEntered = True Then
			' Stop the character from being entered into the control.
			e.Handled = True
		End If
	End Sub

End Class
End Namespace
