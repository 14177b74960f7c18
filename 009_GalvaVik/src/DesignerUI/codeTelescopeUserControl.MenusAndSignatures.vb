' Builds and refreshes the code telescope's right-click menu, opens the selected method for
' editing, and reads code snippets from signature nodes in an XML file. InitializeMenu creates the
' items and separators in a fixed order and then calls UpdateMenus. UpdateMenus hides every item,
' then uses the telescope settings and the selected tree node to decide which items to show,
' enable and caption, and EndUpdateMenus tidies the separators. The Edit click handler works out
' the method and class name the same way and asks the parser to jump to that method. The XML
' helpers select the Signatures element under a language element and pull the CODE, CONSTRUCTOR or
' UNIQUEIDENTIFIER child text of a signature node.
Imports System.Xml
Imports System.IO
Imports System.Globalization
Imports GalvaVik.DesignerUI.TelescopeShared
Imports BaseClasses.Utils.StringUtils

Imports GalvaVik.Designer
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
Partial Friend Class codeTelescopeUserControl
	Inherits System.Windows.Forms.UserControl

#Region "Declarations"

#End Region

#Region "Functions called when loading the menu"

	' The path is the filename of the CBF
	Private Function ShouldAddCodeCustomizationBeVisible(ByVal CBFPath As String) As Boolean
		Dim retVal As Boolean = False

		' False when the selection type is CommonlyCalledFunctions, or when its enum name,
		' upper-cased with the invariant culture, contains PROPERTY or FUNCTIONS. For example,
		' NodeTypes.Functions gives "FUNCTIONS" and fails this check. Or evaluates all three
		' operands rather than stopping at the first True.
		Dim iniLayerCheck As Boolean = Not ( _
		   Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.CommonlyCalledFunctions Or _
		   Me.Telescope.Settings.TreeSelectionType.ToString().ToUpper(CultureInfo.InvariantCulture).IndexOf("PROPERTY") >= 0 Or _
		   Me.Telescope.Settings.TreeSelectionType.ToString().ToUpper(CultureInfo.InvariantCulture).IndexOf("FUNCTIONS") >= 0 _
		)

		' True only when all of these hold: the check above passed, the layer is the presentation
		' layer, the path is non-empty and names an existing file, and the selection type is one
		' of the listed node types. An empty path stops the chain before File.Exists is called.
		If iniLayerCheck = True AndAlso _
			Me.Telescope.Settings.Layer = TelescopeLevels.Layers_PresentationLayer AndAlso _
			CBFPath <> "" AndAlso _
			IO.File.Exists(CBFPath) AndAlso _
			(Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Page OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Button OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.FieldValue OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.FieldFilter OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.CategoryFilter OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.RangeFilter OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.SearchFilter OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Image OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Labels OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.FieldValueLiteral OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Literals OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.FieldSort OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Record OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Table OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Html OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.RadioButton OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Pagination OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Text OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Header OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Footer OrElse _
			 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Menu) Then

			retVal = True
		Else
			retVal = False
		End If

		Return retVal

	End Function

	Private Sub UpdateMenus()

		' Returns without changing anything if any of the six item fields is still Nothing, so a
		' call made before InitializeMenu has created the items does nothing.
		If IsNothing(Me.miInsertCode) = True Then
			Exit Sub

		ElseIf IsNothing(Me.miEditCode) = True Then
			Exit Sub

		ElseIf IsNothing(Me.miDeleteCode) = True Then
			Exit Sub

		ElseIf IsNothing(Me.miCommentOutCode) = True Then
			Exit Sub

		ElseIf IsNothing(Me.miCodeCustomization) = True Then
			Exit Sub

		ElseIf IsNothing(Me.miPageProperties) = True Then
			Exit Sub

		Else
			' Every item starts hidden. Only the presentation layer at magnification depth 2 can
			' make any of them visible again; in every other case only the separators are adjusted
			' by EndUpdateMenus.
			Me.miInsertCode.Visible = False
			Me.miEditCode.Visible = False
			Me.miDeleteCode.Visible = False
			Me.miCommentOutCode.Visible = False
			Me.miCodeCustomization.Visible = False
			Me.miPageProperties.Visible = False

			If Me.Telescope.Settings.Layer = TelescopeLevels.Layers_PresentationLayer And _
				Me.Telescope.Settings.MagnificationDepth = 2 Then

				Dim newMethod As String = ""
				Dim isDefined As Boolean = False

				Dim selectedType As String = ""
				' BindingNode is the class node that owns the selection. If no node is selected,
				' it stays Nothing and the check after this block exits.
				Dim BindingNode As TelescopeShared.TelescopeTreeNode = Nothing

				If IsNothing(Me.TreeView1.SelectedNode) = False Then
					Dim selectionNode As TelescopeShared.TelescopeTreeNode = CType(Me.TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode)
					selectedType = selectionNode.Type.ToString().ToUpper(CultureInfo.InvariantCulture)
					BindingNode = TelescopeSettings.GetParentClassNode(selectionNode)
					If IsNothing(BindingNode) = True Then
						EndUpdateMenus()
						Exit Sub
					End If

					' For dynamic event and override nodes, the method name comes from the node's
					' Value. The placeholder is replaced by AdditionalInfo, and only when
					' AdditionalInfo is set; otherwise the placeholder stays in the name. The
					' search is case-insensitive, but the surrounding text keeps its casing. For
					' example, a placeholder found at index 4 is cut out from index 4 and the
					' replacement is inserted at index 4.
					If selectionNode.Type = TelescopeShared.NodeTypes.DynamicEventPage OrElse _
						selectionNode.Type = TelescopeShared.NodeTypes.DynamicEventRC OrElse _
						selectionNode.Type = TelescopeShared.NodeTypes.DynamicEventTC OrElse _
						selectionNode.Type = TelescopeShared.NodeTypes.DynamicOverridePage OrElse _
						selectionNode.Type = TelescopeShared.NodeTypes.DynamicOverrideRC OrElse _
						selectionNode.Type = TelescopeShared.NodeTypes.DynamicOverrideTC Then

						newMethod = Me.GetMethodName(selectionNode.Value)
						' ${ControlName}
						Dim posOfParameter As Integer = InvariantUCase(newMethod).IndexOf(InvariantUCase(parameterizedControlName))
						If posOfParameter >= 0 Then
							If Not IsNothing(selectionNode.AdditionalInfo) Then
								newMethod = newMethod.Remove(posOfParameter, InvariantUCase(parameterizedControlName).Length)
								newMethod = newMethod.Insert(posOfParameter, CType(selectionNode.AdditionalInfo, String))
							End If
						End If

					ElseIf InvariantUCase(selectedType).IndexOf(InvariantUCase("EVENT")) >= 0 Then
						' Any other type whose enum name contains EVENT fills the placeholder with
						' the owning class node's Text instead of AdditionalInfo.
						newMethod = Me.GetMethodName(selectionNode.Value)
						' ${ControlName}
						Dim posOfParameter As Integer = InvariantUCase(newMethod).IndexOf(InvariantUCase(parameterizedControlName))
						If posOfParameter >= 0 Then
							newMethod = newMethod.Remove(posOfParameter, InvariantUCase(parameterizedControlName).Length)
							newMethod = newMethod.Insert(posOfParameter, BindingNode.Text)
						End If
					Else
						' For all remaining types, the node's own Text is treated as the method
						' name.
						newMethod = selectionNode.Text
					End If
				End If

				If IsNothing(BindingNode) = True Then
					EndUpdateMenus()
					Exit Sub
				End If

				Dim selectedClassControlValue As String = ""
				' The binding node's Value is the default class name. It can be replaced when
				' parameter substitution applies.
				selectedClassControlValue = BindingNode.Value


				Dim filepath As String = Me.Telescope.Settings.CBFFilepath

				' These two are set before the Insert check, so they take effect even when the
				' code items are hidden and the method returns early.
				Me.miPageProperties.Visible = ShouldPagePropertiesBeVisible(filepath)
				Me.miCodeCustomization.Visible = ShouldAddCodeCustomizationBeVisible(filepath)

				' Insert, Edit, Delete and Disable share one validity test, so their visibility
				' always matches at this point.
				Me.miInsertCode.Visible = IsInsertEditDeleteCommentValidForSelectedType()
				Me.miEditCode.Visible = Me.miInsertCode.Visible
				Me.miDeleteCode.Visible = Me.miInsertCode.Visible
				Me.miCommentOutCode.Visible = Me.miInsertCode.Visible

				If Me.miInsertCode.Visible = False Then
					EndUpdateMenus()
					Exit Sub
				End If

				Dim newPath As String = ""

				If Not IsNothing(Me.TreeView1.SelectedNode) Then
					' The path is built with the customization flag False. The Edit handler uses
					' the same unflagged path when it looks up the class name.
					newPath = Me.Telescope.Settings.GetCodePathForFile(Me.Telescope.Settings.Filepath, CType(Me.TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode), False)
				End If

				Dim parsed As CodeParser = Me.Telescope.Settings.GetParser(BindingNode)

				' With substitution, the class name comes from GetClassName on the binding node's
				' text and the path above. If that is empty, it falls back to the code-behind file
				' name up to its first dot; for example, "Orders.aspx.vb" gives "Orders".
				If IsParameterSubstitutionRequired() Then
					Dim codeBehindFileName As String = ""
					codeBehindFileName = Me.Telescope.Settings.CodeBehindFilename
					selectedClassControlValue = GetClassName(BindingNode.Text, newPath)

					If selectedClassControlValue = "" And codeBehindFileName <> "" Then
						selectedClassControlValue = codeBehindFileName.Substring(0, codeBehindFileName.IndexOf("."))
					End If
				End If

				' Without a parser, isDefined stays False, so Insert stays enabled and the
				' captions treat the method as new.
				If ((Not IsNothing(selectedClassControlValue)) AndAlso (Not IsNothing(parsed))) Then
					isDefined = parsed.IsMethodDefined(selectedClassControlValue, newMethod)
				End If

				' Insert is enabled only for a method that is not yet defined. Edit is enabled
				' whenever the type is valid, whether or not the method exists.
				Me.miInsertCode.Enabled = Not isDefined
				Me.btnInsertCode.Enabled = IsInsertEditDeleteCommentValidForSelectedType() And Not isDefined
				Me.miEditCode.Enabled = IsInsertEditDeleteCommentValidForSelectedType()

				Dim insertMethodText As String = ""
				Dim editText As String = ""
				Dim deleteText As String = ""
				Dim commentText As String = ""

				' These suffixes are used when no method name was resolved, giving "&Insert
				' method...", "&Delete from" and "Di&sable in".
				insertMethodText = " "
				editText = " "
				deleteText = " from "
				commentText = " in "

				If Not newMethod = "" Then

					' Defined method "Page_Load": captions become "&Insert Page_Load method...",
					' "&Edit Page_Load", "&Delete Page_Load" and "Di&sable Page_Load". Undefined
					' method with class "Orders": Insert reads "&Insert Page_Load method...", Edit
					' reads "&Edit Orders class...", and Delete and Disable are hidden because
					' there is nothing to remove.
					If isDefined = True Then
						insertMethodText = " " & newMethod & " "
						editText = " " & newMethod
						deleteText = " " & newMethod
						commentText = " " & newMethod
					Else

						If selectedClassControlValue = "" Then
							editText = " "

						Else
							editText = " " & selectedClassControlValue & " class..."
						End If

						insertMethodText = " " & newMethod & " "

						Me.miDeleteCode.Visible = False
						Me.miCommentOutCode.Visible = False

					End If

				End If

				Me.miInsertCode.Text = "&Insert" & insertMethodText & "method..."

				If Me.Telescope.Settings.Layer = TelescopeShared.TelescopeLevels.Layers_StoredProcedureLayer Then
					Me.miEditCode.Enabled = True
					Me.miEditCode.Visible = False
				Else
					Me.miEditCode.Text = "&Edit" & editText
				End If

				Me.miDeleteCode.Text = "&Delete" & deleteText
				Me.miCommentOutCode.Text = "Di&sable" & commentText
				' These two assignments restate the values computed from
				' ShouldPagePropertiesBeVisible and ShouldAddCodeCustomizationBeVisible.
				Me.miCodeCustomization.Visible = ShouldAddCodeCustomizationBeVisible(filepath)
				Me.miPageProperties.Visible = ShouldPagePropertiesBeVisible(filepath)
			End If
			' This runs for every path that passes the null guards; the early exits above call it
			' themselves before returning.
			EndUpdateMenus()
		End If
	End Sub

	Private Sub EndUpdateMenus()

		Dim item As System.Windows.Forms.MenuItem
		' First pass: make every separator (an item whose Text is "-") visible, which undoes any
		' hiding from the previous refresh.
		For Each item In Me.ContextMenuCode.MenuItems
			If item.Text = "-" Then
				item.Visible = True
			End If
		Next

		' Second pass: hide a separator that follows another visible separator with no visible
		' item in between. isLastVisible records whether the most recent visible item was a
		' separator. Example: only Customization visible, so sep1 stays visible, sep2 is hidden,
		' and the next pass hides sep1.
		Dim isLastVisible As Boolean = False
		For Each item In Me.ContextMenuCode.MenuItems
			If item.Visible = True Then
				If item.Text = "-" Then
					If (isLastVisible = True) Then
						item.Visible = False
					Else
						isLastVisible = True
					End If
				Else
					isLastVisible = False
				End If
			End If
		Next

		' Third pass: hide separators that come before the first visible regular item.
		For Each item In Me.ContextMenuCode.MenuItems
			If item.Visible = True Then
				If item.Text = "-" Then
					item.Visible = False
				Else
					Exit For
				End If
			End If
		Next

		Dim i As Integer = 0

		' Fourth pass, walking from the end: hide trailing separators until a visible regular item
		' is reached.
		For i = Me.ContextMenuCode.MenuItems.Count - 1 To 0 Step -1
			item = Me.ContextMenuCode.MenuItems(i)
			If item.Visible = True Then
				If item.Text = "-" Then
					item.Visible = False
				Else
					Exit For
				End If
			End If
		Next
	End Sub

	Private Sub InitializeMenu()

		' Each call builds a new menu and new item objects, replacing the ones held in the fields.
		Me.ContextMenuCode = New System.Windows.Forms.ContextMenu()
		Me.ContextMenuCode.MenuItems.Clear()

		Me.miEditCode = New Genghis.Windows.Forms.CoolMenuItem("&Edit ")
		Me.miInsertCode = New Genghis.Windows.Forms.CoolMenuItem("&Insert")
		Me.miInsertCode.Shortcut = Shortcut.Ins
		Me.miDeleteCode = New Genghis.Windows.Forms.CoolMenuItem("&Delete...")
		Me.miDeleteCode.Shortcut = Shortcut.Del
		Me.miCommentOutCode = New Genghis.Windows.Forms.CoolMenuItem("D&isable (Comment Out)")
		Me.miCodeCustomization = New Genghis.Windows.Forms.CoolMenuItem("Add Code Customi&zation...")
		Me.miCodeCustomization.Shortcut = Shortcut.CtrlShiftZ
		Me.miPageProperties = New Genghis.Windows.Forms.CoolMenuItem("&Properties...")
		Me.miPageProperties.Shortcut = Shortcut.CtrlShiftR

		Me.ContextSubMenuCode = New System.Windows.Forms.ContextMenu()

		Dim sep1 As New Genghis.Windows.Forms.CoolMenuItem("-")
		Dim sep2 As New Genghis.Windows.Forms.CoolMenuItem("-")

		' The order Insert, Edit, separator, Delete, Disable, separator, Customization matters,
		' because EndUpdateMenus hides separators based on their position among the visible items.
		Me.ContextMenuCode.MenuItems.Add(Me.miInsertCode)
		Me.ContextMenuCode.MenuItems.Add(Me.miEditCode)
		Me.ContextMenuCode.MenuItems.Add(sep1)
		Me.ContextMenuCode.MenuItems.Add(Me.miDeleteCode)
		Me.ContextMenuCode.MenuItems.Add(Me.miCommentOutCode)
		Me.ContextMenuCode.MenuItems.Add(sep2)
		Me.ContextMenuCode.MenuItems.Add(Me.miCodeCustomization)

		' Attaches the menu as the control's own context menu, so right-clicking anywhere on the
		' control shows it.
		Me.ContextMenu = ContextMenuCode

		' Runs only after every item field has been assigned, so the null guards in UpdateMenus
		' pass.
		Me.UpdateMenus()

	End Sub

#End Region


#Region "Sub Menu Click Functions"

	Private Sub miEditCode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miEditCode.Click

		' Check if we have to confirm whether we have to build the code
		If (Me.Telescope.AskToBuildCode(True) = False) Then
			' The user canceled the operation, so don't try to edit the code.
			Exit Sub
		End If

		Dim cdf As GalvaVik.Designer.Cdf.ComponentDefinition
		cdf = PagePropertiesPageUtils.GetComponentDefinition(Me.Telescope.Settings.Filepath)

		Dim selectedClassControl As String
		Dim newMethod As String

		' Casts the selected node directly and finds its owning class node. Without a class node,
		' the handler does nothing.
		Dim selected As TelescopeShared.TelescopeTreeNode = CType(Me.TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode)
		Dim selectedBindingNode As TelescopeShared.TelescopeTreeNode = TelescopeSettings.GetParentClassNode(selected)

		If IsNothing(selectedBindingNode) Then
			Exit Sub
		End If

		Dim isPageClassCustomized As Boolean
		' The page-class customization result decides which file path is used below, and that path
		' is parsed and stored in EditedFilePath.
		isPageClassCustomized = Me.Telescope.Settings.CheckIfPageClassCustomization(selected)

		' get the path for the selected node
		Dim newPath As String = ""
		If Not IsNothing(Me.TreeView1.SelectedNode) Then
			newPath = Me.Telescope.Settings.GetCodePathForFile(Me.Telescope.Settings.Filepath, CType(Me.TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode), isPageClassCustomized)
		End If

		newMethod = ""
		Dim bRet As Boolean = False
		Dim selectedMethodName As String = ""
		Dim parsed As CodeParser = CodeManager.GetParsedFile(newPath, True)

		selectedMethodName = selected.Type.ToString().ToUpper(CultureInfo.InvariantCulture)

		' Same method-name resolution as UpdateMenus for dynamic nodes. Other EVENT types here
		' keep the placeholder until the substitution step below.
		If selected.Type = TelescopeShared.NodeTypes.DynamicEventPage OrElse _
			 selected.Type = TelescopeShared.NodeTypes.DynamicEventRC OrElse _
			 selected.Type = TelescopeShared.NodeTypes.DynamicEventTC OrElse _
			 selected.Type = TelescopeShared.NodeTypes.DynamicOverridePage OrElse _
			 selected.Type = TelescopeShared.NodeTypes.DynamicOverrideRC OrElse _
			 selected.Type = TelescopeShared.NodeTypes.DynamicOverrideTC Then

			newMethod = Me.GetMethodName(selected.Value)
			' ${ControlName}
			Dim posOfParameter As Integer = InvariantUCase(newMethod).IndexOf(InvariantUCase(parameterizedControlName))
			If posOfParameter >= 0 Then
				If Not IsNothing(selected.AdditionalInfo) Then
					newMethod = newMethod.Remove(posOfParameter, InvariantUCase(parameterizedControlName).Length)
					newMethod = newMethod.Insert(posOfParameter, CType(selected.AdditionalInfo, String))
				End If
			End If

		ElseIf InvariantUCase(selectedMethodName).IndexOf(InvariantUCase("EVENT")) >= 0 Then
			newMethod = Me.GetMethodName(selected.Value)
		Else
			newMethod = selected.Text
		End If

		selectedClassControl = ""

		' The database layer identifies the class by the binding node's Text; every other layer
		' uses its Value.
		If Me.Telescope.Settings.Layer = TelescopeShared.TelescopeLevels.Layers_DatabaseLayer Then
			selectedClassControl = selectedBindingNode.Text
		Else
			selectedClassControl = selectedBindingNode.Value
		End If

		' For types where code items are not valid, nothing happens after the build prompt.
		If IsInsertEditDeleteCommentValidForSelectedType() Then
			Dim isSubstitutionRequired As Boolean = False

			isSubstitutionRequired = Me.IsParameterSubstitutionRequired()
			If isSubstitutionRequired = True Then
				Dim codeBehindFileName As String

				codeBehindFileName = Me.Telescope.Settings.CodeBehindFilename

				Dim newPathNonCodeCustomized As String = ""

				If Not IsNothing(Me.TreeView1.SelectedNode) Then
					' The class name is looked up on the uncustomized path, matching UpdateMenus,
					' so both resolve the same class.
					newPathNonCodeCustomized = Me.Telescope.Settings.GetCodePathForFile(Me.Telescope.Settings.Filepath, CType(Me.TreeView1.SelectedNode, TelescopeShared.TelescopeTreeNode), False)
				End If

				selectedClassControl = Me.GetClassName(selectedBindingNode.Text, newPathNonCodeCustomized)

				' Falls back to the code-behind file name before its first dot, only when the name
				' actually contains a dot.
				If selectedClassControl = "" AndAlso codeBehindFileName <> "" AndAlso codeBehindFileName.IndexOf(".") >= 0 Then
					selectedClassControl = codeBehindFileName.Substring(0, codeBehindFileName.IndexOf("."))
				End If

				' Unlike UpdateMenus, this replacement is case-sensitive and replaces every
				' occurrence with the binding node's Text.
				If newMethod.IndexOf(parameterizedControlName) >= 0 Then
					newMethod = newMethod.Replace(parameterizedControlName, selectedBindingNode.Text)
				End If
			End If

			' If JumpToMethodCode returns False, a message is shown. FlushAll and the
			' EditedFilePath assignment run either way.
			bRet = parsed.JumpToMethodCode(selectedClassControl, newMethod)
			If bRet = False Then
				MessageBox.Show("Unable to edit code.", "Unable to edit code.", MessageBoxButtons.OK)
			End If
			CodeManager.FlushAll()

			Me.EditedFilePath = newPath

		End If
	End Sub

#End Region


#Region "codeDialog.xml Processing"

	''' <summary>
	''' Returns the number of child nodes under the Signatures element, or 0 when that element is
	''' missing. ChildNodes also counts comment and text nodes.
	''' </summary>
	Friend Shared Function GetSignatureCount(ByVal xmlPath As String, ByVal currentLanguage As String) As Integer
		Dim count As Integer = 0

		Dim xmlNodes As XmlNodeList

		xmlNodes = GetSignatures(xmlPath, currentLanguage)
		If Not IsNothing(xmlNodes) Then
			count = xmlNodes.Count
		End If

		Return count
	End Function

	''' <summary>
	''' Returns the inner text of /CodeTelescope/type, or Nothing when that element is absent.
	''' XmlDocument.Load throws on a missing or malformed file before any check runs.
	''' </summary>
	Private Function GetTypeofSignatures(ByVal xmlPath As String) As String
		Dim xmlDoc As XmlDocument
		xmlDoc = New XmlDocument()
		xmlDoc.Load(xmlPath)

		If Not IsNothing(xmlDoc) Then
			Dim queryString As String
			queryString = "/CodeTelescope/type"

			Dim typeNode As XmlNode
			typeNode = xmlDoc.SelectSingleNode(queryString)

			If Not IsNothing(typeNode) Then
				Return typeNode.InnerText
			End If
		Else
			MessageBox.Show("Unable to open xml file.", "Unable to xml file.", MessageBoxButtons.OK)
		End If
		Return Nothing
	End Function

	Friend Shared Function GetSignatures(ByVal xmlPath As String, ByVal language As String) As XmlNodeList
		Dim xmlDoc As XmlDocument
		xmlDoc = New XmlDocument()
		xmlDoc.Load(xmlPath)

		If Not IsNothing(xmlDoc) Then
			Dim queryString As String
			' The language string is joined into the XPath; for example, "VB" gives
			' "/CodeTelescope/VB/Signatures". XPath element names are case-sensitive.
			queryString = "/CodeTelescope/" + language + "/Signatures"

			Dim signatures As XmlNode
			signatures = xmlDoc.SelectSingleNode(queryString)

			If Not IsNothing(signatures) Then
				Return signatures.ChildNodes()
			End If
		Else
			MessageBox.Show("Unable to open xml file.", "Unable to xml file.", MessageBoxButtons.OK)
		End If
		Return Nothing
	End Function

	Private Function GetConstructorCodeForSignature(ByVal xmlPath As String, ByVal signature As XmlNode, ByVal language As String) As String
		Dim constructorCode As String = ""

		' Returns "" unless the current selection type is one of the override, event or Functions
		' types listed.
		If Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesPage Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesRC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesTC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventPage Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventRC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventTC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverridePage Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverrideRC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverrideTC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsPage Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsRC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsTC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsRecordControl Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsTableControl Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsButton Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsCategoryFilter Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsSearchFilter Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldFilter Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldValue Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsHtml Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsLabels Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsLiterals Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldSort Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldValueLiteral Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsMenu Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsRadioButton Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Functions Then

			constructorCode = ExtractConstructorCodeForSignature(signature)
		End If

		Return constructorCode
	End Function

	''' <summary>
	''' Unlike the instance wrapper, this does not check the selection type. The constructor text is
	''' found by the CONSTRUCTOR element name inside the given signature node.
	''' </summary>
	Friend Shared Function ExtractConstructorCodeForSignature(ByVal signature As XmlNode) As String
		If IsNothing(signature) Then
			Return ""
		End If

		Dim uniqueIdentifier As String
		uniqueIdentifier = GetUniqueIdentifierForSignature(signature)

		Dim constructorCode As String
		constructorCode = GetConstructorCodeForGivenUniqueIdentifier(uniqueIdentifier, signature)

		Return constructorCode
	End Function

	''' <summary>
	''' Returns the CODE child text of the signature node, or "" when the node is Nothing or has no
	''' CODE child.
	''' </summary>
	Friend Shared Function ExtractCodeForSignature(ByVal signature As XmlNode) As String
		If IsNothing(signature) Then
			Return ""
		End If

		Dim code As String = ""

		Dim uniqueIdentifier As String
		uniqueIdentifier = GetUniqueIdentifierForSignature(signature)

		code = GetCodeForGivenUniqueIdentifier(uniqueIdentifier, signature)

		Return code
	End Function

	Private Function GetCodeForSignature(ByVal xmlPath As String, ByVal signature As XmlNode, ByVal language As String) As String
		Dim code As String = ""

		' Uses the same selection-type gate as the constructor lookup; every other type yields "".
		If Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesPage Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesRC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.OverridesTC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventPage Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventRC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicEventTC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverridePage Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverrideRC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.DynamicOverrideTC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsPage Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsRC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsTC Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsRecordControl Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsTableControl Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsButton Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsCategoryFilter Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsSearchFilter Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldFilter Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldValue Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsHtml Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsLabels Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsLiterals Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldSort Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsFieldValueLiteral Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsMenu Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.EventsRadioButton Or _
		 Me.Telescope.Settings.TreeSelectionType = TelescopeShared.NodeTypes.Functions Then

			code = ExtractCodeForSignature(signature)
		End If

		Return code
	End Function

	''' <summary>
	''' Scans every child and matches UNIQUEIDENTIFIER case-insensitively. If there are several, the
	''' last one wins; if there are none, the result is "".
	''' </summary>
	Friend Shared Function GetUniqueIdentifierForSignature(ByVal signature As XmlNode) As String
		If IsNothing(signature) Then
			Return ""
		End If

		Dim codenodeChild As XmlNode

		Dim uniqueIdentifier As String = ""

		Dim codeNode As XmlNodeList = signature.ChildNodes

		For Each codenodeChild In codeNode
			If InvariantUCase(codenodeChild.Name).Equals(InvariantUCase("UNIQUEIDENTIFIER")) Then
				uniqueIdentifier = codenodeChild.InnerText
			End If
		Next
		Return uniqueIdentifier
	End Function

	''' <summary>
	''' Picks the CODE child by name, case-insensitively, with the last match winning. The
	''' uniqueIdentifier argument does not affect the result.
	''' </summary>
	Friend Shared Function GetCodeForGivenUniqueIdentifier(ByVal uniqueIdentifier As String, ByVal signature As XmlNode) As String
		If IsNothing(signature) Then
			Return ""
		End If

		Dim codenodeChild As XmlNode
		Dim codeExtracted As String = ""
		Dim codeNode As XmlNodeList = signature.ChildNodes
		For Each codenodeChild In codeNode
			If InvariantUCase(codenodeChild.Name).Equals(InvariantUCase("CODE")) Then
				codeExtracted = codenodeChild.InnerText
			End If
		Next
		Return codeExtracted
	End Function

	''' <summary>
	''' Picks the CONSTRUCTOR child by its upper-cased name, with the last match winning. The result
	''' is "" when the node has no such child.
	''' </summary>
	Friend Shared Function GetConstructorCodeForGivenUniqueIdentifier(ByVal uniqueIdentifier As String, ByVal signature As XmlNode) As String
		If IsNothing(signature) Then
			Return ""
		End If

		Dim codenodeChild As XmlNode
		Dim constructorCodeExtracted As String = ""
		Dim codeNode As XmlNodeList = signature.ChildNodes
		For Each codenodeChild In codeNode
			If codenodeChild.Name.ToUpper(CultureInfo.InvariantCulture).Equals("CONSTRUCTOR") Then
				constructorCodeExtracted = codenodeChild.InnerText
			End If
		Next
		Return constructorCodeExtracted
	End Function

#End Region

End Class

End Namespace
