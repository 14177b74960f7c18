' Provides a role-selection panel that shows roles as a two-level tree of groups and child roles,
' tracks which roles are checked, and marks itself modified on mouse input. Tree nodes are built
' through FindOrAddNode, which uses FindNode, so adding a role twice never creates a second node.
' AddDefaultRoleNodes relies on this to seed four fixed entries. Clicking a node keeps
' _selectedRoles in step as "Parent/Child" strings. ExtractTaggedRoles reads the role text out of
' an <AM>...</AM> section.
Imports System.Globalization
Imports GalvaVik.CSharpUtilities.CustomControls
Imports GalvaVik.Designer

Namespace DesignerUI

	Partial Friend Class AccessManagerRolePanel
		Inherits ConfigurationPanelBase

		Friend WithEvents RolesTreeView As TreeViewMultiSelectVer2

		Friend Overrides ReadOnly Property SupportsRoleSelection() As Boolean
			Get
				Return Me._supportsRoleSelection
			End Get
		End Property

		Friend Overrides Property IsModified() As Boolean
			Get
				Return Me._isModified
			End Get
			Set(ByVal Value As Boolean)
				Me._isModified = Value
			End Set
		End Property

		Friend Property RolesText() As String
			Get
				Return Me._rolesText
			End Get
			Set(ByVal Value As String)
				Me._rolesText = Value
			End Set
		End Property

		Friend Property RolesCaption() As String
			Get
				Return Me._rolesCaption
			End Get
			Set(ByVal Value As String)
				Me._rolesCaption = Value
			End Set
		End Property

		Friend Overrides Property CurrentItem() As DesignerItemGroup.DesignerItem
			Get
				Return Me._currentItem
			End Get
			Set(ByVal Value As DesignerItemGroup.DesignerItem)
				Me._currentItem = Value
			End Set
		End Property

		Friend Overrides Property CurrentProjectItem() As ProjectItem
			Get
				Return Me._currentProjectItem
			End Get
			Set(ByVal Value As ProjectItem)
				Me._currentProjectItem = Value
			End Set
		End Property

		Private Property PanelWidth() As Integer
			Get
				' A stored width of zero counts as unset, so the getter falls back to a default of
				' 272. PanelHeight does the same with 225.
				If Me._panelWidth = 0 Then
					Return 272
				End If
				Return Me._panelWidth
			End Get
			Set(ByVal Value As Integer)
				Me._panelWidth = Value
			End Set
		End Property

		Private Property PanelHeight() As Integer
			Get
				If Me._panelHeight = 0 Then
					Return 225
				End If
				Return Me._panelHeight
			End Get
			Set(ByVal Value As Integer)
				Me._panelHeight = Value
			End Set
		End Property

		Friend Overrides Property Connection() As BaseClasses.Configuration.DatabaseConnection
			Get
				Return Me._connection
			End Get
			Set(ByVal Value As BaseClasses.Configuration.DatabaseConnection)
				Me._connection = Value
			End Set
		End Property

		Private ReadOnly Property IsReady() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

		''' <summary>
		''' Returns the existing node with this exact text, or creates and appends one, so repeated
		''' calls with the same text leave a single node. Only direct children of the given
		''' collection are searched.
		''' </summary>
		Friend Shared Function FindOrAddNode(ByRef nodes As TreeNodeCollection, ByVal text As String) As TreeNode
			Dim node As TreeNode = FindNode(nodes, text)
			If IsNothing(node) Then
				node = New TreeNode(text)
				nodes.Add(node)
			End If
			Return node
		End Function

		''' <summary>
		''' Scans only the immediate nodes and compares Text case-sensitively. Returns Nothing when
		''' nothing matches, including for an empty collection.
		''' </summary>
		Friend Shared Function FindNode(ByRef nodes As TreeNodeCollection, ByVal text As String) As TreeNode
			For Each node As TreeNode In nodes
				If node.Text = text Then
					Return node
				End If
			Next
			Return Nothing
		End Function

		''' <summary>
		''' Any of these four built-in roles that already exist are kept. Missing ones are appended
		''' in this order.
		''' </summary>
		Private Sub AddDefaultRoleNodes(ByRef nodes As TreeNodeCollection)
			FindOrAddNode(nodes, "Everyone")
			FindOrAddNode(nodes, "Signed-in users")
			FindOrAddNode(nodes, "Not signed-in users")
			FindOrAddNode(nodes, "No one")
		End Sub

		Friend Overrides Sub RefreshState()
		End Sub

		Private Sub RolesTreeView_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles RolesTreeView.MouseDown
			' Mouse presses while the panel is loading don't mark it modified.
			If Me._isLoading Then
				Return
			End If
			Me._isModified = True
		End Sub

		Private Sub SettingChanged(ByVal sender As Object, ByVal e As EventArgs)
		End Sub

		''' <summary>
		''' Returns the text between the first &lt;AM&gt; and the first &lt;/AM&gt;, or an empty
		''' string when &lt;AM&gt; is absent. Example: "x&lt;AM&gt;Admin;Users&lt;/AM&gt;y" gives
		''' startIndex 5 and endIndex 16, so Substring(5, 11) returns "Admin;Users".
		''' </summary>
		Friend Overrides Function ExtractTaggedRoles(ByVal taggedRoles As String) As String
			If taggedRoles.IndexOf("<AM>") = -1 Then
				Return ""
			End If
			Dim startIndex As Integer = taggedRoles.IndexOf("<AM>") + "<AM>".Length
			Dim endIndex As Integer = taggedRoles.IndexOf("</AM>")
			Return taggedRoles.Substring(startIndex, endIndex - startIndex)
		End Function

		''' <summary>
		''' Case-insensitive test on trimmed text, where only a leading or trailing "*" is a
		''' wildcard. A blank pattern matches anything, and a blank value fails any non-blank
		''' pattern. "*" and "**" match all values, "*x*" tests containment, "*x" a suffix and "x*"
		''' a prefix; anything else needs equality. Example: " *Admin " becomes "*admin", so
		''' "SiteAdmin" matches through the suffix test.
		''' </summary>
		Private Function MatchesPattern(ByVal value As String, ByVal pattern As String) As Boolean
			If pattern Is Nothing OrElse pattern.Trim() = "" Then
				Return True
			End If
			pattern = pattern.Trim().ToLower(CultureInfo.InvariantCulture)
			If value Is Nothing OrElse value.Trim() = "" Then
				Return False
			End If
			value = value.Trim().ToLower(CultureInfo.InvariantCulture)
			If pattern.StartsWith("*", StringComparison.InvariantCulture) Then
				If pattern.Length = 1 Then
					Return True
				End If
				If pattern.EndsWith("*", StringComparison.InvariantCulture) Then
					If pattern.Length = 2 Then
						Return True
					End If
					If value.Contains(pattern.Substring(1, pattern.Length - 2)) Then
						Return True
					End If
				ElseIf value.EndsWith(pattern.Substring(1), StringComparison.InvariantCultureIgnoreCase) Then
					Return True
				End If
			ElseIf pattern.EndsWith("*", StringComparison.InvariantCulture) Then
				If value.StartsWith(pattern.Substring(0, pattern.Length - 1), StringComparison.InvariantCultureIgnoreCase) Then
					Return True
				End If
			ElseIf value.Equals(pattern.Trim(), StringComparison.InvariantCultureIgnoreCase) Then
				Return True
			End If
			Return False
		End Function

		Friend Overrides Function FormatRole(ByVal role As String) As String
			Return role
		End Function

		Private Sub RolesTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles RolesTreeView.NodeMouseClick
			Dim childNode As TreeNode
			Dim childRole, role As String
			' Does nothing unless role selection is supported.
			If Me._supportsRoleSelection Then
				If e.Node.Parent Is Nothing Then
					' Unchecking a top-level node clears every child and removes each
					' "Group/Child" string. Checking a top-level node changes nothing here.
					If Not e.Node.Checked Then
						For Each childNode In e.Node.Nodes
							childNode.Checked = False
							childRole = e.Node.Text & "/" & childNode.Text
							Me._selectedRoles.Remove(childRole)
						Next
					End If
				Else
					role = e.Node.Parent.Text & "/" & e.Node.Text
					If e.Node.Checked Then
						' Checking a child also checks its parent, so a selected child never sits
						' under an unchecked group.
						e.Node.Parent.Checked = True
						Me._selectedRoles.Add(role)
					Else
						Me._selectedRoles.Remove(role)
					End If
				End If
			End If
		End Sub

	End Class

End Namespace
