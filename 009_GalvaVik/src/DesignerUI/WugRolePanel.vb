' Provides a role-selection panel that lists roles in a two-level tree and records checked roles
' as "Parent/Child" strings in _selectedRoles. It marks itself modified on mouse input outside
' loading. It also reads role text from a <WUG>...</WUG> section and breaks LDAP paths into
' lowercase domain labels through ParseLdapDomains. A shared RoleEntries list, created by the
' shared constructor, is seen by every instance. Nodes are added through FindOrAddNode, so seeding
' defaults or adding a role twice never duplicates a node.
Imports System.Globalization
Imports GalvaVik.CSharpUtilities.CustomControls
Imports GalvaVik.Designer

Namespace DesignerUI

	Partial Friend Class WugRolePanel
		Inherits ConfigurationPanelBase

		Friend WithEvents RolesTreeView As TreeViewMultiSelectVer2

		''' <summary>
		''' Runs once before the class is first used, so RoleEntries starts as an empty list rather
		''' than Nothing.
		''' </summary>
		Shared Sub New()
			_roleEntries = New List(Of RoleEntry)()
		End Sub

		''' <summary>
		''' Shared across all panels, so replacing the list through the setter affects every
		''' instance.
		''' </summary>
		Friend Shared Property RoleEntries() As List(Of RoleEntry)
			Get
				Return _roleEntries
			End Get
			Set(ByVal Value As List(Of RoleEntry))
				_roleEntries = Value
			End Set
		End Property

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
				' Zero means unset and gives a default width of 272. PanelHeight does the same
				' with 225.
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

		Private Function ParseLdapDomains(ByVal path As String) As List(Of String)
			Dim index As Integer
			Dim result As List(Of String)
			Dim nameSeparators As Char()
			Dim pathSeparators As Char()
			Dim pathParts As String()
			Dim dcCount As Integer
			Dim hostParts As String()
			Dim part As String
			Dim dcPart As String
			Dim domain As String
			Dim nameParts As String()
			Dim i As Integer
			Dim containerParts As String()
			Dim containerDcCount As Integer
			Dim containerPart As String
			Dim containerDcPart As String
			Dim containerDomain As String

			nameSeparators = New Char() {"."c, ","c}
			pathSeparators = New Char() {"/"c}
			result = New List(Of String)()

			If path Is Nothing Then
				Return result
			End If
			If path = "" Then
				Return result
			End If

			index = path.IndexOf("LDAP://")
			If index = -1 Then
				Return result
			End If

			pathParts = path.Substring(index + 7).Split(pathSeparators, StringSplitOptions.RemoveEmptyEntries)
			If pathParts.Length = 0 Then
				Return result
			End If

			If pathParts(0).ToLower().Contains("dc=") Then
				hostParts = pathParts(0).ToLower().Split(nameSeparators, StringSplitOptions.RemoveEmptyEntries)
				dcCount = 0
				For Each part In hostParts
					If part.Contains("dc=") Then
						dcCount += 1
					End If
				Next
				If dcCount > 1 Then
					For Each dcPart In hostParts
						If dcPart.Contains("dc=") Then
							domain = dcPart.Substring(dcPart.IndexOf("dc=") + 3).ToLower()
							' The countdown reaches 1 on the last dc= part, which is how the final
							' label is left out.
							If dcCount > 1 Then
								result.Add(domain)
							End If
							dcCount -= 1
						End If
					Next
				End If
			ElseIf pathParts(0).ToLower().Contains(".") Then
				' Host form: "srv.corp.com" splits into srv, corp, com, and every part but the
				' last is added, giving srv and corp.
				nameParts = pathParts(0).ToLower().Split(nameSeparators, StringSplitOptions.RemoveEmptyEntries)
				For i = 0 To nameParts.Length - 2
					result.Add(nameParts(i).ToLower())
				Next
				' The container segment is read only when the path has exactly two segments. Its
				' dc= labels, again minus the last, are added only when not already present from
				' the host name.
				If pathParts.Length = 2 Then
					containerParts = pathParts(1).ToLower().Split(nameSeparators, StringSplitOptions.RemoveEmptyEntries)
					containerDcCount = 0
					For Each containerPart In containerParts
						If containerPart.Contains("dc=") Then
							containerDcCount += 1
						End If
					Next
					If containerDcCount > 1 Then
						For Each containerDcPart In containerParts
							If containerDcPart.Contains("dc=") Then
								containerDomain = containerDcPart.Substring(containerDcPart.IndexOf("dc=") + 3).ToLower()
								' Example: host "srv.corp.com" with container "DC=corp,DC=com"
								' first adds srv and corp from the host. Here corp is then skipped
								' as a duplicate and com as the last label.
								If Not result.Contains(containerDomain) And containerDcCount > 1 Then
									result.Add(containerDomain)
								End If
								containerDcCount -= 1
							End If
						Next
					End If
				End If
			Else
				Return result
			End If

			Return result
		End Function

		''' <summary>
		''' Returns the matching node or appends a new one, so repeated calls with the same text
		''' leave one node. Only direct children of the given collection are searched.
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
		''' Scans only the immediate nodes with a case-sensitive Text comparison. Returns Nothing
		''' when none matches.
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
		''' Adds the four built-in roles, keeping existing ones and appending missing ones in this
		''' order.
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
			If Me._isLoading Then
				Return
			End If
			Me._isModified = True
		End Sub

		Private Sub SettingChanged(ByVal sender As Object, ByVal e As EventArgs)
		End Sub

		''' <summary>
		''' Returns the text between the first &lt;WUG&gt; and the first &lt;/WUG&gt;. Returns an
		''' empty string when the opening tag is missing, or when the closing tag is absent or comes
		''' first. Example: "&lt;WUG&gt;A;B&lt;/WUG&gt;" gives startIndex 5 and endIndex 8,
		''' returning "A;B".
		''' </summary>
		Friend Overrides Function ExtractTaggedRoles(ByVal taggedRoles As String) As String
			If taggedRoles.IndexOf("<WUG>") = -1 Then
				Return ""
			End If
			Dim startIndex As Integer = taggedRoles.IndexOf("<WUG>") + "<WUG>".Length
			Dim endIndex As Integer = taggedRoles.IndexOf("</WUG>")
			If endIndex < startIndex Then
				Return ""
			End If
			Return taggedRoles.Substring(startIndex, endIndex - startIndex)
		End Function

		''' <summary>
		''' Case-insensitive match on trimmed text, where only a leading or trailing "*" acts as a
		''' wildcard. A blank pattern matches all, and a blank value fails any non-blank pattern.
		''' "*x*" checks containment, "*x" a suffix and "x*" a prefix; otherwise full equality is
		''' needed. Example: "Dom*" matches "domain users" through a prefix test on "dom".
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

		''' <summary>
		''' Acts only when role selection is supported. Unchecking a group clears its children and
		''' removes each "Group/Child" string. Checking a child checks its parent and adds the
		''' child's string, and unchecking the child removes it.
		''' </summary>
		Private Sub RolesTreeView_NodeMouseClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles RolesTreeView.NodeMouseClick
			Dim childNode As TreeNode
			Dim childRole, role As String
			If Me._supportsRoleSelection Then
				If e.Node.Parent Is Nothing Then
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
						e.Node.Parent.Checked = True
						Me._selectedRoles.Add(role)
					Else
						Me._selectedRoles.Remove(role)
					End If
				End If
			End If
		End Sub

		Partial Friend Class RoleEntry
			''' <summary>
			''' Stores the given name and value. Instances of this class are what the shared
			''' RoleEntries list holds.
			''' </summary>
			Public Sub New(ByVal name As String, ByVal value As String)
				Me._name = name
				Me._value = value
			End Sub
		End Class

	End Class

End Namespace
