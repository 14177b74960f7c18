Imports System.Data.SqlTypes
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.IO
Imports BaseClasses.Data

Namespace Utils

	Public Module MiscUtils

		Friend Const NOT_WRITABLE_MSG As String = "This object's properties cannot be modified because it is ReadOnly."
		Friend Const VIRTUAL_TABLE_INVALID_CALL As String = "This function call is not allowed for virtual table."
		Friend Const EXC_MSG_TEMPLATE As String = "Unable to create BaseTable instance of Type '{0}'."
		Friend Const ERR_TRANSACTION_CANT_GET As String = "Internal Error: Unable to get transaction object"

		Public Const CONSUMER_PAGE As String = "page"
		Public Const CONSUMER_PARENT As String = "parent"
		Public Const CONSUMER_PARENT_RECORD As String = "parent:record"
		Public Const CONSUMER_PARENT_TABLE As String = "parent:table"

		Public Const PLEASE_SELECT_DEFAULT As String = "--PLEASE_SELECT--"
		Public Const ANY_DEFAULT As String = "--ANY--"

		''' <summary> 
		''' Registers a JScript alert to be output in the browser when the page is rendered.
		''' </summary> 
		''' <param name="sourceControl"> The
		''' Control that requests that the JScript alert be output in the
		''' browser. </param>
		''' <param name="scriptKey"> The unique key used to identify the script. </param>
		''' <param name="messageString"> The JScript alert to be output in the browser. </param>
		''' <param name="bDoNotEncodeMessage"> Specifies whether the message should not be encoded. </param>
		''' <param name="bEmitAtTopOfForm">
		''' 	If True, the script is emitted at the top of the form; otherwise at the bottom.
		''' </param>
		Public Sub RegisterJScriptAlert(ByVal sourceControl As System.Web.UI.Control, ByVal scriptKey As String, ByVal messageString As String, ByVal bDoNotEncodeMessage As Boolean, ByVal bEmitAtTopOfForm As Boolean)

			Dim scriptStr As String = Web.AspxTextWriter.CreateJScriptAlertScript(messageString, Not bDoNotEncodeMessage)

			If (bEmitAtTopOfForm) Then

				ScriptManager.RegisterClientScriptBlock(sourceControl.Page, sourceControl.Page.GetType(), scriptKey, scriptStr, False)

			Else
				ScriptManager.RegisterStartupScript(sourceControl.Page, sourceControl.Page.GetType(), scriptKey, scriptStr, False)

			End If

		End Sub

		''' <summary> 
		''' Registers a JScript alert to be output in the browser when the page is rendered.
		''' </summary> 
		''' <param name="sourceControl"> The
		''' Control that requests that the JScript alert be output in the
		''' browser. </param>
		''' <param name="scriptKey"> The unique key used to identify the script. </param>
		''' <param name="messageString"> The JScript alert to be output in the browser. </param>
		Public Sub RegisterJScriptAlert(ByVal sourceControl As System.Web.UI.Control, ByVal scriptKey As String, ByVal messageString As String)

			RegisterJScriptAlert(sourceControl, scriptKey, messageString, False, False)

		End Sub

		''' <summary>
		''' Handles the Selector ``+`` add popup's JavaScript needs.
		''' </summary>
		Public Sub RegisterAddButtonScript(ByVal sourceControl As System.Web.UI.Control, ByVal target As String, ByVal id As String, ByVal value As String)
			Dim text As String
			Dim script As String
			Dim scriptKey As String
			Dim scriptStr As String
			script = String.Format("updateTarget({0}, {1}, {2});", _
				Web.AspxTextWriter.CreateJScriptStringLiteral(target), _
				Web.AspxTextWriter.CreateJScriptStringLiteral(id), _
				Web.AspxTextWriter.CreateJScriptStringLiteral(value))
			scriptStr = Web.AspxTextWriter.CreateJScriptBlock(script)
			sourceControl.Page.ClientScript.RegisterStartupScript(sourceControl.Page.GetType, "ADD_BUTTON_LINK", scriptStr)

			scriptKey = target & "_SelectedValue"
			text = target & "_SelectedDisplayText"
			sourceControl.Page.Session.Add(scriptKey, id)
			sourceControl.Page.Session.Add(text, value)
		End Sub

		''' <summary>
		''' Reutrns the outer most parent of a control.
		''' </summary>
		''' <param name="c">The control for which the parent needs to be found.</param>
		''' <param name="typeOfParent">The common parent type of the outer most parent control.</param>
		''' <param name="containerOfParent">The common containerof the outer most parent.</param>
		''' <returns>The outer most parent.</returns>
		''' <remarks>
		''' For instance this method can be used to get the outer
		''' Panel control containing a web control in an ASCX control.
		''' </remarks>
		Friend Function GetOuterMostParent(ByVal c As System.Web.UI.Control, ByVal typeOfParent As System.Type, ByVal containerOfParent As System.Web.UI.Control) As System.Web.UI.Control

			If (IsNothing(c)) Then
				Throw New System.ArgumentNullException("c")
			End If

			If (IsNothing(typeOfParent)) Then
				Throw New System.ArgumentNullException("typeOfParent")
			End If

			If (IsNothing(containerOfParent)) Then
				containerOfParent = c.Page
			End If

			If ((containerOfParent.UniqueID.Length > 0) AndAlso _
				(Not c.UniqueID.StartsWith(containerOfParent.UniqueID & GetControlNameSeparator()))) Then
				Return Nothing
			End If

			Dim parts As String()

			If (containerOfParent.UniqueID.Length > 0) Then
				parts = c.UniqueID.Substring(containerOfParent.UniqueID.Length + 1).Split(GetControlNameSeparator.ToCharArray())
			Else
				parts = c.UniqueID.Split(GetControlNameSeparator.ToCharArray())
			End If

			Dim currentContainer As System.Web.UI.Control = containerOfParent
			Dim id As String
			Dim foundControl As System.Web.UI.Control

			For Each id In parts

				foundControl = currentContainer.FindControl(id)

				If (IsNothing(foundControl)) Then
					Return Nothing
				End If

				If foundControl.GetType.Equals(typeOfParent) Then
					Return foundControl
				End If

				currentContainer = foundControl
			Next

			Return Nothing
		End Function

		''' <summary>
		''' Registers the script that passes the clicked selector row to the target control.
		''' </summary>
		''' <param name="ctrl">The Web control.</param>
		''' <param name="target">The Control name.</param>
		''' <param name="value">The control selected value.</param>
		''' <param name="text">The control display text.</param>
		Public Sub RegisterSelectorRowClickScript(ByVal ctrl As System.Web.UI.Control,
				ByVal target As String, ByVal value As String, ByVal text As String)

			Dim script As String = String.Format("SelectorRowClick({0}, {1}, {2});",
				Web.AspxTextWriter.CreateJScriptStringLiteral(target),
				Web.AspxTextWriter.CreateJScriptStringLiteral(value),
				Web.AspxTextWriter.CreateJScriptStringLiteral(text))
			Dim scriptBlock As String = Web.AspxTextWriter.CreateJScriptBlock(script)

			ctrl.Page.ClientScript.RegisterStartupScript(GetType(String), "SelectorRowClick", scriptBlock)

		End Sub

		''' <summary>
		''' This function returns the first HtmlForm control for a web control.
		''' </summary>
		''' <param name="c">A web control.</param>
		''' <returns>An HtmlForm object.</returns>
		''' <remarks>
		''' If the control does not contain in its parent's hierarchy an HTMLForm 
		''' control, it returns null.
		''' </remarks>
		Public Function GetHtmlForm(ByVal c As System.Web.UI.Control) As HtmlControls.HtmlForm
			Dim cc As System.Web.UI.Control

			' Check the immediate children
			For Each cc In c.Controls
				If TypeOf cc Is System.Web.UI.HtmlControls.HtmlForm Then
					Return CType(cc, System.Web.UI.HtmlControls.HtmlForm)
				End If
			Next

			' Check the children of the children
			For Each cc In c.Controls
				Dim retFrm As System.Web.UI.HtmlControls.HtmlForm = GetHtmlForm(cc)
				If (Not IsNothing(retFrm)) Then
					Return retFrm
				End If

			Next

			Return Nothing
		End Function

		''' <summary>
		''' This function search for a specific control ID within the control hierarchy
		''' inside a container.
		''' </summary>
		''' <param name="container">A web form control container.</param>
		''' <param name="id">The web control ID.</param>
		''' <returns>An array of web controls.</returns>
		''' <remarks>
		''' The ID parameter represents the end of the Control's Client ID property.
		''' </remarks>
		Public Function FindControlsByID(ByVal container As Control, ByVal id As String) As Control()
			Dim list As New ArrayList
			Dim c As Control

			c = container.FindControl(id)

			If Not IsNothing(c) Then
				list.Add(c)
			End If

			Dim frm As Control
			Dim containers As New ArrayList

			FindContainedNamingContainers(container, True, containers)

			For Each frm In containers
				c = frm.FindControl(id)
				If Not IsNothing(c) Then
					list.Add(c)
				End If
			Next

			Return list.ToArray(GetType(Control))
		End Function

		''' <summary>
		''' This function search naming containers within a container control.
		''' </summary>
		''' <param name="c">A web form control container.</param>
		''' <param name="bRecursive">Indicates if the search is recursive or not.</param>
		''' <param name="list">The list of controls to be populated.</param>
		''' <remarks>
		''' A naming container is a control that implements the INamingContainer interface.
		''' </remarks>
		Public Sub FindContainedNamingContainers(ByVal c As Control, ByVal bRecursive As Boolean, ByVal list As IList)
			Dim cc As Control
			For Each cc In c.Controls
				If (TypeOf cc Is INamingContainer) Then
					list.Add(cc)
				End If
				If (bRecursive) Then
					FindContainedNamingContainers(cc, True, list)
				End If
			Next
		End Sub

		''' <summary>
		''' This function extracts the controls implementing the ITransactionalComponent
		''' interface within a container control.
		''' </summary>
		''' <param name="c">A web form control container.</param>
		''' <param name="list">The list of controls to be populated.</param>
		''' <remarks>
		''' A naming container is a control that implements the INamingContainer interface.
		''' </remarks>
		Public Sub GetTransactionEventsControls(ByVal c As Control, ByVal list As IList)
			Dim cc As Control
			For Each cc In c.Controls
				GetTransactionEventsControls(cc, list)
				If (TypeOf cc Is ITransactionalComponent) Then
					list.Add(cc)
				End If
			Next
		End Sub

		''' <summary>
		''' This function extracts the PostBack Event Target control.
		''' </summary>
		''' <param name="p">A web Page object.</param>
		''' <returns>The first Control of the postback event target.</returns>
		''' <remarks>
		''' In server side validation scenario, Page.GetPostBackControl returns null. 
		''' </remarks>
		Public Function GetPostBackEventTarget(ByVal p As Page) As Control
			Dim c As Control = Nothing
			Dim ctrlname As String = p.Request.Params.Item("__EVENTTARGET")
			If Not (IsNothing(ctrlname)) Then
				c = p.FindControl(ctrlname)
			End If

			Return c
		End Function

		''' <summary>
		''' This method searches for a web control within the parent hierarchy.
		''' </summary>
		''' <param name="parent">The web control parent.</param>
		''' <param name="id">The web control unique ID.</param>
		''' <returns>The control inside the parent hierarachy.</returns>
		''' <remarks>
		''' Unlike the Control.FindControl, this method is recursive.
		''' </remarks>
		Public Function FindControlRecursively(ByVal parent As System.Web.UI.Control, ByVal id As String) As System.Web.UI.Control
			If parent Is Nothing OrElse String.IsNullOrEmpty(id) Then
				Throw New System.ArgumentNullException()
			End If

			Dim control As Control = parent.FindControl(id)

			If Not IsNothing(control) AndAlso StringUtils.InvariantEquals(control.ID, id, True) Then
				Return control
			End If

			Dim foundControl, c As Control
			Dim containers As New ArrayList

			FindContainedNamingContainers(parent, True, containers)

			For Each c In containers
				control = c.FindControl(id)
				If Not IsNothing(control) AndAlso StringUtils.InvariantEquals(control.ID, id, True) Then
					foundControl = control
					Exit For
				End If
			Next
			If (Not IsNothing(foundControl)) Then
				Return foundControl
			End If

			Return Nothing
		End Function

		''' <summary>
		''' This method searches for a list of web controls within the parent hierarchy
		''' that have a specific ID.
		''' </summary>
		''' <param name="parent">The web control parent.</param>
		''' <param name="target">The client ID of the web control.</param>
		''' <returns>A Control array.</returns>
		''' <remarks>
		''' Unlike the Control.FindControl, this method is recursive.
		''' </remarks>
		Public Function FindControlsRecursively(ByVal parent As System.Web.UI.Control, ByVal target As String) As Control()
			If (parent Is Nothing) Then Throw New System.ArgumentNullException

			Dim container As ControlCollection = parent.Controls
			' Declare ArrayList for result
			Dim list As New System.Collections.Generic.List(Of Control)

			' Declare ArrayList for frm controls
			Dim containers As New ArrayList
			' Find all frm controls in the container
			FindContainedNamingContainers(parent, False, containers)

			For Each obj As System.Object In containers
				' Meaning that it is frm Type
				If (obj.GetType.IsSubclassOf(GetType(System.Web.UI.Control))) Then
					' Find recursively an add controls
					list.AddRange(FindControlsRecursively(CType(obj, System.Web.UI.Control), target))
				End If
			Next

			Dim c As Control
			For Each c In container
				' Meaning that it is a Control
				If (c.GetType.IsSubclassOf(GetType(System.Web.UI.Control)) _
					OrElse (c.GetType Is GetType(System.Web.UI.Control))) Then
					If (Not (c.Controls Is Nothing)) Then
						If (c.Controls.Count > 0) Then
							list.AddRange(FindControlsRecursively(c, target))
						End If
					End If
				End If
				' Find control base on the target
				If (c.ID = target) Then
					list.Add(c)
				End If
			Next
			' Use a second list to remove all duplicate items
			Dim hashTable As New System.Collections.Generic.List(Of Control)
			For Each item As Control In list
				If Not (hashTable.Contains(item)) Then
					hashTable.Add(item)
				End If
			Next
			' Return the distinct controls as an array
			Return hashTable.ToArray
		End Function

		''' <summary>
		''' This function returns all controls within the control hierarchy.
		''' </summary>
		''' <param name="parent">The web container control.</param>
		''' <returns>An array of web controls.</returns>
		Public Function FindControlsRecursively(ByVal parent As System.Web.UI.Control) As Control()
			If (parent Is Nothing) Then Throw New System.ArgumentNullException
			Dim container As ControlCollection = parent.Controls
			Dim containers As ArrayList

			Dim list As New System.Collections.Generic.List(Of Control)

			containers = New ArrayList
			FindContainedNamingContainers(parent, False, containers)

			For Each obj As System.Object In containers

				' Meaning that it is frm Type
				If (obj.GetType.IsSubclassOf(GetType(System.Web.UI.Control))) Then
					list.AddRange(FindControlsRecursively(CType(obj, System.Web.UI.Control)))
				End If

			Next

			For Each c As Control In container

				' Meaning that it is a Control
				If (c.GetType.IsSubclassOf(GetType(System.Web.UI.Control)) _
					OrElse (c.GetType Is GetType(System.Web.UI.Control))) Then

					list.Add(c)

					If (Not (c.Controls Is Nothing)) Then
						If (c.Controls.Count > 0 AndAlso Not TypeOf c Is INamingContainer) Then
							list.AddRange(FindControlsRecursively(c))
						End If
					End If
				End If
			Next

			' not necessary to remove duplicates from the collection, because
			' object references are unique (i.e. the same object reference can not be in the list twice)
			Return list.ToArray
		End Function

		''' <summary>
		''' This function checks if the radio button list is value selected.
		''' </summary>
		''' <returns> Boolean result. </returns>
		''' <remarks> Calling this method uses Default key word. </remarks>
		Public Function IsValueSelected(ByVal list As RadioButtonList) As Boolean

			If (Not IsNothing(list.SelectedItem)) Then
				If (list.SelectedItem.Value = ANY_DEFAULT OrElse _
					list.SelectedItem.Value = PLEASE_SELECT_DEFAULT) Then
					Return False
				End If
			End If

			Return True
		End Function

		Public Function IsValueSelected(ByVal list As BaseClasses.Web.UI.WebControls.QuickSelector) As Boolean

			If (Not IsNothing(list.SelectedItem)) Then
				If (list.SelectedItem.Value = ANY_DEFAULT OrElse _
					list.SelectedItem.Value = PLEASE_SELECT_DEFAULT) Then
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary>
		''' This function checks if the list box is value selected.
		''' </summary>
		''' <returns> Boolean result. </returns>
		''' <remarks> Calling this method uses Default key word. </remarks>
		Public Function IsValueSelected(ByVal list As ListBox) As Boolean
			Dim item As ListItem

			Dim count As Integer = 0
			For Each item In list.Items
				If item.Selected Then
					count += 1
				End If
			Next

			' Only if there are no more than 1 selection and no selected items
			If (list.SelectedItem Is Nothing _
				OrElse ((list.SelectedItem.Value = ANY_DEFAULT OrElse _
				list.SelectedItem.Value = PLEASE_SELECT_DEFAULT) AndAlso count <= 1)) Then

				Return False

			End If

			Return True
		End Function

		''' <summary>
		''' This function checks if the drop down list is value selected.
		''' </summary>
		''' <returns> Boolean result. </returns>
		''' <remarks> Calling this method uses Default key word. </remarks>
		Public Function IsValueSelected(ByVal list As DropDownList) As Boolean

			If (Not IsNothing(list.SelectedItem)) Then
				If ((list.SelectedItem.Value = ANY_DEFAULT) OrElse (list.SelectedItem.Value = PLEASE_SELECT_DEFAULT)) Then
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary>
		''' This function checks if the string value is value selected.
		''' </summary>
		''' <returns> Boolean result. </returns>
		Public Function IsValueSelected(ByVal inputText As String) As Boolean

			If ((inputText Is Nothing) OrElse (inputText = ANY_DEFAULT) OrElse (inputText = PLEASE_SELECT_DEFAULT) OrElse (inputText = "")) Then
				Return False
			End If

			Return True
		End Function

		''' <summary>
		''' Returns the postback value of a dropdown list.
		''' </summary>
		''' <param name="list"> The DropDownList object.</param>
		''' <returns>A string.</returns>
		Public Function GetValueSelectedPageRequest(ByVal list As DropDownList) As String
			If (Not IsValueSelectedPageRequest(list)) Then
				Return Nothing
			End If

			Dim selectedValue As String = Nothing

			If list.Visible AndAlso list.Enabled Then
				selectedValue = list.Page.Request(list.UniqueID)
			Else
				selectedValue = list.SelectedValue
			End If

			Return selectedValue
		End Function

		''' <summary>
		''' Returns the postback value of a dropdown list.
		''' </summary>
		''' <param name="list"> The QuickSelector object.</param>
		''' <returns>A string.</returns>
		Public Function GetValueSelectedPageRequest(ByVal list As BaseClasses.Web.UI.WebControls.QuickSelector) As String
			If (Not IsValueSelectedPageRequest(list)) Then
				Return Nothing
			End If

			Dim selectedValue As String = Nothing

			If list.Visible AndAlso list.Enabled Then
				Dim l As ListItemCollection = DeserializeJSON(list.Page.Request(list.UniqueID & "$Value"))
				If (l.Count > 0) Then
					selectedValue = l.Item(0).Value
				End If
			Else
				selectedValue = list.SelectedValue
			End If

			Return selectedValue
		End Function

		''' <summary>
		''' Returns the postback value of a listbox list.
		''' </summary>
		''' <param name="list"> The ListBox object.</param>
		''' <returns>A string.</returns>
		Public Function GetValueSelectedPageRequest(ByVal list As ListBox) As String
			If (Not IsValueSelectedPageRequest(list)) Then
				Return Nothing
			End If

			Dim selectedValue As String = Nothing

			If list.Visible AndAlso list.Enabled Then
				selectedValue = list.Page.Request(list.UniqueID)
			Else
				selectedValue = list.SelectedValue
			End If

			Return selectedValue
		End Function

		''' <summary>
		''' Returns the postback value of a radio button list.
		''' </summary>
		''' <param name="list"> The RadioButtonList object.</param>
		''' <returns>A string.</returns>
		Public Function GetValueSelectedPageRequest(ByVal list As RadioButtonList) As String
			If (Not IsValueSelectedPageRequest(list)) Then
				Return Nothing
			End If

			Dim selectedValue As String = Nothing

			If list.Visible AndAlso list.Enabled Then
				selectedValue = list.Page.Request(list.UniqueID)
			Else
				selectedValue = list.SelectedValue
			End If

			Return selectedValue
		End Function

		''' <summary> 
		''' Queries the Request object for the selected value of the DropDownList control. 
		''' </summary> 
		''' <param name="list"> The control whose post back value to retrieve.
		''' </param>
		''' <returns>If value is selected, then true.</returns>
		Public Function IsValueSelectedPageRequest(ByVal list As System.Web.UI.WebControls.DropDownList) As Boolean

			Dim selectedValue As String = Nothing

			If list.Visible AndAlso list.Enabled Then
				selectedValue = list.Page.Request(list.UniqueID)
			Else
				selectedValue = list.SelectedValue
			End If

			If (Not IsNothing(selectedValue)) Then
				If (selectedValue = ANY_DEFAULT OrElse selectedValue = PLEASE_SELECT_DEFAULT) Then
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary> 
		''' Queries the Request object for the selected value of the QuickSelector control. 
		''' </summary> 
		''' <param name="list"> The control whose post back value to retrieve.
		''' </param>
		''' <returns>If value is selected, then true.</returns>
		Public Function IsValueSelectedPageRequest(ByVal list As BaseClasses.Web.UI.WebControls.QuickSelector) As Boolean

			Dim selectedValue As String = Nothing

			If list.Visible AndAlso list.Enabled Then
				Dim l As ListItemCollection = DeserializeJSON(list.Page.Request(list.UniqueID & "$Value"))
				If (l.Count > 0) Then
					selectedValue = l.Item(0).Value
				End If
			Else
				selectedValue = list.SelectedValue
			End If

			If (Not IsNothing(selectedValue)) Then
				If (selectedValue = ANY_DEFAULT OrElse selectedValue = PLEASE_SELECT_DEFAULT) Then
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary> 
		''' Queries the Request object for the selected value of the ListBox control. 
		''' </summary> 
		''' <param name="list"> The control whose post back value to retrieve.
		''' </param>
		''' <returns>If value is selected, then true.</returns>
		Public Function IsValueSelectedPageRequest(ByVal list As System.Web.UI.WebControls.ListBox) As Boolean

			Dim selectedValue As String = Nothing

			If list.Visible AndAlso list.Enabled Then
				selectedValue = list.Page.Request(list.UniqueID)
			Else
				selectedValue = list.SelectedValue
			End If

			If (Not IsNothing(selectedValue)) Then
				If (selectedValue = ANY_DEFAULT OrElse selectedValue = PLEASE_SELECT_DEFAULT) Then
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary> 
		''' Queries the Request object for the selected value of the RadioButtonList control. 
		''' </summary> 
		''' <param name="list"> The control whose post back value to retrieve.
		''' </param>
		''' <returns>If value is selected, then true.</returns>
		Public Function IsValueSelectedPageRequest(ByVal list As System.Web.UI.WebControls.RadioButtonList) As Boolean

			Dim selectedValue As String = Nothing

			If list.Visible AndAlso list.Enabled Then
				selectedValue = list.Page.Request(list.UniqueID)
			Else
				selectedValue = list.SelectedValue
			End If

			If (Not IsNothing(selectedValue)) Then
				If (selectedValue = ANY_DEFAULT OrElse selectedValue = PLEASE_SELECT_DEFAULT) Then
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary>
		''' This method is a special-case for TextBoxes, it is being used to get the value of 
		''' the text box control.
		''' </summary>
		''' <param name="text"> The control whose post back value to retrieve.</param>
		''' <returns>True, if the control value is not null.</returns>
		''' <remarks>Calling this method results in Text value been returned. </remarks>
		Public Function IsValueSelected(ByVal text As System.Web.UI.WebControls.TextBox) As Boolean
			If (text.Text Is Nothing) OrElse text.Text = "" Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' This method is a special-case for Literals, it is being used to get the value of 
		''' the literal control.
		''' </summary>
		''' <param name="text">The control whose value to retrieve.</param>
		''' <returns>True, if the control value is not null.</returns>
		''' <remarks>Calling this method results in Text value been returned. </remarks>
		Public Function IsValueSelected(ByVal text As System.Web.UI.WebControls.Literal) As Boolean
			If (text.Text Is Nothing) OrElse text.Text = "" Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' This method is a special-case for Labels, it is being used to get the value of 
		''' the label control.
		''' </summary>
		''' <param name="text">The control whose value to retrieve.</param>
		''' <returns>True, if the control value is not null.</returns>
		''' <remarks>Calling this method results in Text value been returned. </remarks>
		Public Function IsValueSelected(ByVal text As System.Web.UI.WebControls.Label) As Boolean
			If (text.Text Is Nothing) OrElse text.Text = "" Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' This method is called to return the selected value of a TextBox.
		''' </summary>
		''' <param name="text">The TextBox.</param>
		''' <param name="defaultValue">The default value to return if the TextBox is null or empty.</param>
		''' <returns>Returns a string... the selected value of the TextBox</returns>
		''' <remarks>
		''' Calling this method results in calling IsValueSelected() of the corresponding
		''' Control and returning the Text of the control if the validation passes or
		''' the default value of the control if it doesn't. If the default value has not been
		''' set, then Nothing is returned.
		''' </remarks>
		Public Function GetSelectedValue(ByVal text As System.Web.UI.WebControls.TextBox, ByVal defaultValue As String) As String
			Dim outVal As String = Nothing

			If (IsValueSelected(text)) Then
				Return text.Text
			End If

			If (Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "") Then
				outVal = defaultValue
			End If

			Return outVal
		End Function

		''' <summary>
		''' This method is called to return the selected value of a Literal.
		''' </summary>
		''' <param name="text">The Literal.</param>
		''' <param name="defaultValue">The default value to return if the Literal is null or empty.</param>
		''' <returns>Returns a string... the selected value of the Literal</returns>
		''' <remarks>
		''' Calling this method results in calling IsValueSelected() of the corresponding
		''' Control and returning the Text of the control if the validation passes or
		''' the default value of the control if it doesn't. If the default value has not been
		''' set, then Nothing is returned.
		''' </remarks>
		Public Function GetSelectedValue(ByVal text As System.Web.UI.WebControls.Literal, ByVal defaultValue As String) As String
			Dim outVal As String = Nothing

			If (IsValueSelected(text)) Then
				Return text.Text
			End If

			If (Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "") Then
				outVal = defaultValue
			End If

			Return outVal
		End Function

		''' <summary>
		''' This method is called to return the selected value of a Label.
		''' </summary>
		''' <param name="text">The Label.</param>
		''' <param name="defaultValue">The default value to return if the Label is null or empty.</param>
		''' <returns>Returns a string... the selected value of the Label</returns>
		''' <remarks>
		''' Calling this method results in calling IsValueSelected() of the corresponding
		''' Control and returning the Text of the control if the validation passes or
		''' the default value of the control if it doesn't. If the default value has not been
		''' set, then Nothing is returned.
		''' </remarks>
		Public Function GetSelectedValue(ByVal text As System.Web.UI.WebControls.Label, ByVal defaultValue As String) As String
			Dim outVal As String = Nothing

			If (IsValueSelected(text)) Then
				Return text.Text
			End If

			If (Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "") Then
				outVal = defaultValue
			End If

			Return outVal
		End Function

		''' <summary>
		''' This method is called to return the selected value of a ListBox.
		''' </summary>
		''' <param name="list">The ListBox.</param>
		''' <param name="defaultValue">The default value to return if the ListBox is null or empty.</param>
		''' <returns>Returns a string... the selected value of the ListBox</returns>
		''' <remarks>
		''' Calling this method results in calling IsValueSelected() of the corresponding
		''' Control and returning the value of the control if the validation passes or
		''' the default value of the control if it doesn't. If the default value has not been
		''' set, then Nothing is returned.
		''' </remarks>
		Public Function GetSelectedValue(ByVal list As System.Web.UI.WebControls.ListBox, ByVal defaultValue As String) As String
			Dim outVal As String = Nothing

			If (IsValueSelected(list)) Then
				Return list.SelectedItem.Value
			End If

			If (Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "") Then
				outVal = defaultValue
			End If

			Return outVal
		End Function

		''' <summary>
		''' This method is called to return the selected value of a QuickSelector.
		''' </summary>
		''' <param name="list">The QuickSelector.</param>
		''' <param name="defaultValue">The default value to return if the QuickSelector is null or empty.</param>
		''' <returns>Returns a string... the selected value of the QuickSelector</returns>
		''' <remarks>
		''' Calling this method results in calling IsValueSelected() of the corresponding
		''' Control and returning the value of the control if the validation passes or
		''' the default value of the control if it doesn't. If the default value has not been
		''' set, then Nothing is returned.
		''' </remarks>
		Public Function GetSelectedValue(ByVal list As BaseClasses.Web.UI.WebControls.QuickSelector, ByVal defaultValue As String) As String
			Dim outVal As String = Nothing

			If (IsValueSelected(list) AndAlso list.SelectedItem IsNot Nothing) Then
				Return list.SelectedItem.Value
			End If

			If (Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "") Then
				outVal = defaultValue
			End If

			Return outVal
		End Function

		''' <summary> 
		''' Returns the currently selected list of values in the list box.
		''' </summary>
		''' <param name="list">The ListBox.</param>
		''' <param name="defaultValue">The default value to return if the ListBox is null or empty.</param>
		''' <returns>
		''' If the any item is selected, then all selected values in the list box are wrapped in
		''' an ArrayList collection and returned, otherwise the default value
		''' is returned.</returns>
		Public Function GetSelectedValueList(ByVal list As System.Web.UI.WebControls.ListBox, ByVal defaultValue As System.Collections.ArrayList) As ArrayList

			Dim outVal As ArrayList = Nothing

			If ((Not list.GetSelectedIndices Is Nothing) AndAlso (list.GetSelectedIndices.Length <> 0)) Then
				outVal = New ArrayList()
				For Each index As Integer In list.GetSelectedIndices
					If Not list.Items(index).Value.Equals(MiscUtils.ANY_DEFAULT) AndAlso
						Not list.Items(index).Value.Equals(MiscUtils.PLEASE_SELECT_DEFAULT) Then
						outVal.Add(list.Items(index).Value)
					End If
				Next
			ElseIf ((defaultValue IsNot Nothing) AndAlso (defaultValue.Count <> 0)) Then
				outVal = defaultValue
			End If

			Return outVal

		End Function

		''' <summary>
		''' Returns the currently selected list of values in the QuickSelector.
		''' </summary>
		''' <param name="list">The QuickSelector.</param>
		''' <param name="defaultValue">The default value to return if the QuickSelector is null or empty.</param>
		''' <returns>
		''' If the any item is selected, then all selected values in the QuickSelector are wrapped in
		''' an ArrayList collection and returned, otherwise the default value
		''' is returned.</returns>
		Public Function GetSelectedValueList(ByVal list As BaseClasses.Web.UI.WebControls.QuickSelector, ByVal defaultValue As System.Collections.ArrayList) As ArrayList

			Dim outVal As ArrayList = Nothing

			If (IsValueSelected(list)) Then
				outVal = New ArrayList()
				For Each item As ListItem In list.Items
					If Not item.Value.Equals(MiscUtils.ANY_DEFAULT) AndAlso
						Not item.Value.Equals(MiscUtils.PLEASE_SELECT_DEFAULT) Then
						outVal.Add(item.Value)
					End If
				Next
			ElseIf ((defaultValue IsNot Nothing) AndAlso (defaultValue.Count <> 0)) Then
				outVal = defaultValue
			End If

			Return outVal
		End Function

		''' <summary>
		''' This method is called to return the selected value of a DropDownList.
		''' </summary>
		''' <param name="list">The DropDownList.</param>
		''' <param name="defaultValue">The default value to return if the DropDownList is null or empty.</param>
		''' <returns>Returns a string... the selected value of the list</returns>
		''' <remarks>
		''' Calling this method results in calling IsValueSelected() of the corresponding
		''' Control and returning the SelectedItem.Value of the control if the validation passes or
		''' the default value of the control if it doesn't. If the default value has not been
		''' set, then Nothing is returned.
		''' </remarks>
		Public Function GetSelectedValue(ByVal list As System.Web.UI.WebControls.DropDownList, ByVal defaultValue As String) As String
			Dim outVal As String = Nothing

			If (IsValueSelected(list)) Then
				Return list.SelectedItem.Value
			End If

			If (Not defaultValue Is Nothing AndAlso defaultValue.Trim <> "") Then
				outVal = defaultValue
			End If

			Return outVal
		End Function

		''' <summary> 
		''' Sets the selected item in the DropDownList to be the item with the given Text, if present.
		''' </summary> 
		''' <param name="list">The DropDownList whose selected value to set.</param>
		''' <param name="value">The Text of the item to select.</param>
		''' <returns>Method returns Boolean value indicating if value was successfully set.</returns>
		''' <remarks>
		''' Calling this method results in in selected item of the list been set if
		''' 'list.Items.FindByText(value)' passes. If no match found, does nothing.
		''' Also calling this method uses FindByText method.
		''' </remarks>
		Public Function SetSelectedDisplayText(ByVal list As DropDownList, ByVal value As String) As Boolean

			Dim item As ListItem = list.Items.FindByText(value)
			If item IsNot Nothing Then
				item.Selected = True
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Sets the selected item in the ListBox to be the item with the given Text, if present.
		''' </summary>
		''' <param name="list">The ListBox whose selected value to set.</param>
		''' <param name="value">The Text of the item to select.</param>
		''' <returns>Method returns Boolean value indicating if value was successfully set.</returns>
		''' <remarks>
		''' Calling this method results in in selected item of the list been set if
		''' 'list.Items.FindByText(value)' passes. If no match found, does nothing.
		''' Also calling this method uses FindByText method.
		''' </remarks>
		Public Function SetSelectedDisplayText(ByVal list As ListBox, ByVal value As String) As Boolean

			Dim item As ListItem = list.Items.FindByText(value)
			If item IsNot Nothing Then
				item.Selected = True
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Sets the selection for the Listbox based on a list of values
		''' </summary>
		''' <param name="list"></param>
		''' <param name="value"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function SetSelectedDisplayText(ByVal list As ListBox, ByVal value As ArrayList) As Boolean
			' To support multiple selection, we need to take an ArrayList implementing the multiple selected values
			Dim multipleItemString As String
			Dim item As ListItem
			If value IsNot Nothing Then
				For Each multipleItemString In value
					item = list.Items.FindByText(multipleItemString)
					If item IsNot Nothing Then
						item.Selected = True
					End If
				Next
			End If
			Return True
		End Function

		''' <summary>
		''' Sets the selected item in the QuickSelector to be the item with the given Text, if present.
		''' </summary>
		''' <param name="list">The QuickSelector whose selected value to set.</param>
		''' <param name="value">The Text of the item to select.</param>
		''' <returns>Method returns Boolean value indicating if value was successfully set.</returns>
		Public Function SetSelectedDisplayText(ByVal list As BaseClasses.Web.UI.WebControls.QuickSelector, ByVal value As String) As Boolean
			If value IsNot Nothing Then
				For Each item As ListItem In list.Items
					If (item.Text = value) Then
						Return True
					End If
				Next
			End If
			Return False
		End Function

		''' <summary>
		''' Sets the selected item in the RadioButtonList to be the item with the given Text, if present.
		''' </summary>
		''' <param name="list">The RadioButtonList whose selected value to set.</param>
		''' <param name="value">The value of the item to select.</param>
		''' <returns>Method returns Boolean value indicating if value was successfully set.</returns>
		''' <remarks>
		''' Calling this method results in in selected item of the list being set if
		''' 'list.Items.FindByText(value)' passes. If no match found, does nothing.
		''' Also calling this method uses FindByText method.
		''' </remarks>
		Public Function SetSelectedDisplayText(ByVal list As RadioButtonList, ByVal value As String) As Boolean

			Dim item As ListItem = list.Items.FindByText(value)
			If item IsNot Nothing Then
				item.Selected = True
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Sets the selected item in the RadioButtonList to be the item with the given value, if present.
		''' </summary>
		''' <param name="list">The RadioButtonList whose selected value to set.</param>
		''' <param name="value">The value of the item to select.</param>
		''' <returns>Method returns Boolean value indicating if value was successfully set.</returns>
		Public Function SetSelectedValue(ByVal list As RadioButtonList, ByVal value As String) As Boolean
			Dim item As ListItem = list.Items.FindByValue(value)
			If item IsNot Nothing Then
				item.Selected = True
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Sets the selected item in the DropDownList to be the item with the given value, if present.
		''' </summary>
		''' <param name="list">The DropDownList whose selected value to set.</param>
		''' <param name="value">The value of the item to select.</param>
		''' <returns>Method returns Boolean value indicating if value was successfully set.</returns>
		''' <remarks>
		''' Calling this method results in in selected item of the list been set if
		''' 'list.Items.FindByValue(value)' passes. If no match found, does nothing.
		''' Also calling this method uses FindByValue method.
		''' </remarks>
		Public Function SetSelectedValue(ByVal list As DropDownList, ByVal value As String) As Boolean

			Dim item As ListItem = list.Items.FindByValue(value)
			If item IsNot Nothing Then
				list.ClearSelection()
				item.Selected = True
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Sets the selected item in the ListBox to be the item with the given value, if present.
		''' </summary>
		''' <param name="list">The ListBox whose selected value to set.</param>
		''' <param name="value">The value of the item to select.</param>
		''' <returns>Method returns Boolean value indicating if value was successfully set.</returns>
		''' <remarks>
		''' Calling this method results in in selected item of the list been set if
		''' 'list.Items.FindByValue(value)' passes. If no match found, does nothing.
		''' Also calling this method uses FindByValue method.
		''' </remarks>
		Public Function SetSelectedValue(ByVal list As ListBox, ByVal value As String) As Boolean

			Dim item As ListItem = list.Items.FindByValue(value)
			If item IsNot Nothing Then
				If list.SelectionMode = ListSelectionMode.Single Then list.ClearSelection()
				item.Selected = True
				Return True
			End If

			Return False
		End Function

		''' <summary>
		''' Sets the selection for the listbox based on a list of values
		''' </summary>
		''' <param name="list"></param>
		''' <param name="value"></param>
		''' <returns></returns>
		Public Function SetSelectedValue(ByVal list As ListBox, ByVal value As ArrayList) As Boolean
			Dim multipleItemString As String
			Dim item As ListItem
			If value IsNot Nothing Then
				For Each multipleItemString In value
					item = list.Items.FindByValue(multipleItemString)
					If item IsNot Nothing Then
						item.Selected = True
					End If
				Next
			End If

			Return True

		End Function

		''' <summary>
		''' Sets the selected item in the QuickSelector to be the item with the given value, if present.
		''' </summary>
		''' <param name="list">The QuickSelector whose selected value to set.</param>
		''' <param name="value">The value of the item to select.</param>
		''' <returns>Method returns Boolean value indicating if value was successfully set.</returns>
		Public Function SetSelectedValue(ByVal list As BaseClasses.Web.UI.WebControls.QuickSelector, ByVal value As String) As Boolean
			If value IsNot Nothing Then
				For Each item As ListItem In list.Items
					If (item.Value = value) Then
						Return True
					End If
				Next
			End If
			Return False
		End Function

		''' <summary>
		''' This method is called to clear all other values in a RadioButtonList
		''' and set the provided value as selected.
		''' </summary>
		''' <param name="list">The RadioButtonList being reset</param>
		''' <param name="selectedItem">The ListItem which will be set into list 
		''' with Selected = True</param>
		Public Sub ResetSelectedItem(ByVal list As System.Web.UI.WebControls.RadioButtonList, ByVal selectedItem As System.Web.UI.WebControls.ListItem)

			For Each item As ListItem In list.Items
				item.Selected = False
			Next
			If (Not list.Items.Contains(selectedItem)) Then
				list.Items.Add(selectedItem)
			End If
			selectedItem.Selected = True

		End Sub

		''' <summary>
		''' This method is called to clear all other values in a DropDownList
		''' and set the provided value as selected.
		''' </summary>
		''' <param name="list">The DropDownList being reset</param>
		''' <param name="selectedItem">The ListItem which will be set into list as 
		''' with Selected = True</param>
		Public Sub ResetSelectedItem(ByVal list As System.Web.UI.WebControls.DropDownList, ByVal selectedItem As System.Web.UI.WebControls.ListItem)

			For Each item As ListItem In list.Items
				item.Selected = False
			Next
			If (Not list.Items.Contains(selectedItem)) Then
				list.Items.Add(selectedItem)
			End If
			selectedItem.Selected = True

		End Sub

		''' <summary>
		''' This method is called to clear all other values in a ListBox
		''' and set the provided value as selected.
		''' </summary>
		''' <param name="list">The ListBox being reset</param>
		''' <param name="selectedItem">The ListItem which will be set into list 
		''' with Selected = True</param>
		Public Sub ResetSelectedItem(ByVal list As System.Web.UI.WebControls.ListBox, ByVal selectedItem As System.Web.UI.WebControls.ListItem)

			For Each item As ListItem In list.Items
				item.Selected = False
			Next
			If (Not list.Items.Contains(selectedItem)) Then
				list.Items.Add(selectedItem)
			End If
			selectedItem.Selected = True

		End Sub

		''' <summary>
		''' This method is called to clear all other values and set the 
		''' provided value as selected.
		''' </summary>
		''' <param name="list">The QuickSelector and list being reset</param>
		''' <param name="selectedItem">The ListItem which will be set into list 
		''' with Selected = True</param>
		Public Sub ResetSelectedItem(ByVal list As BaseClasses.Web.UI.WebControls.QuickSelector, ByVal selectedItem As System.Web.UI.WebControls.ListItem)

			list.Items.Clear()
			list.Items.Add(selectedItem)

		End Sub

		''' <summary>
		''' This method is called to sort ListItem by Text Field.
		''' </summary>
		''' <param name="listItems"> The list items to be sorted.</param>
		''' <returns>An array of ListItems.</returns>
		Public Function GetSortListItem(ByVal listItems As ListItemCollection) As ListItem()
			Dim list As System.Collections.Generic.SortedList(Of String, System.Collections.Generic.List(Of ListItem)) = New System.Collections.Generic.SortedList(Of String, System.Collections.Generic.List(Of ListItem))
			Dim itm As ListItem
			Dim itms As System.Collections.Generic.List(Of ListItem)
			' Enumerate throught list Items and
			' make sure all the items are sort even though same Text
			For Each itm In listItems
				If (list.ContainsKey(itm.Text)) Then
					itms = list.Item(itm.Text)
				Else
					itms = New System.Collections.Generic.List(Of ListItem)
					list.Add(itm.Text, itms)
				End If
				itms.Add(itm)
			Next
			Dim sortedItems As System.Collections.Generic.List(Of ListItem) = New System.Collections.Generic.List(Of ListItem)
			Dim entry As System.Collections.Generic.KeyValuePair(Of String, System.Collections.Generic.List(Of ListItem))
			Dim sortedItem As ListItem
			' Put all sorted value in items 1 array and retuns it
			For Each entry In list
				For Each sortedItem In entry.Value
					sortedItems.Add(sortedItem)
				Next
			Next

			Return sortedItems.ToArray

		End Function

		''' <summary>
		''' This function populates a RadioButtonList control with the list of countries.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <remarks>
		''' Calling this method results in RadioButtonList been populated with new values
		''' of country names.
		''' </remarks>
		Public Sub PopulateCountries(ByVal list As RadioButtonList)
			Dim countries As New Data.Countries
			Dim countryName As String
			For Each countryName In countries.GetCountryList
				Dim item As New ListItem(countryName, countryName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This function populates a ListBox control with the list of countries.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <remarks>
		''' Calling this method results in ListBox been populated with new values
		''' of country names.
		''' </remarks>
		Public Sub PopulateCountries(ByVal list As ListBox)
			Dim countries As New Data.Countries
			Dim countryName As String
			For Each countryName In countries.GetCountryList
				Dim item As New ListItem(countryName, countryName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This function populates a DropDownList control with the list of countries.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <remarks>
		''' Calling this method results in DropDownList been populated with new values
		''' of country names.
		''' </remarks>
		Public Sub PopulateCountries(ByVal list As DropDownList)
			Dim countries As New Data.Countries
			Dim countryName As String
			For Each countryName In countries.GetCountryList
				Dim item As New ListItem(countryName, countryName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This function populates a RadioButton control with the full list of the states of the USA.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <remarks>
		''' Calling this method results in RadioButtonList been populated with new values
		''' of all the USA states.
		''' </remarks>
		Public Sub PopulateStates(ByVal list As RadioButtonList)
			Dim states As Data.UsaStates = New Data.UsaStates
			Dim stateName As String
			For Each stateName In states.GetStateList(Data.UsaStates.usstate_return_type.full_name)
				Dim item As New ListItem(stateName, stateName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This function populates a ListBox control with the full list of the states of the USA.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <remarks>
		''' Calling this method results in ListBox been populated with new values
		''' of all the USA states.
		''' </remarks>
		Public Sub PopulateStates(ByVal list As ListBox)
			Dim states As Data.UsaStates = New Data.UsaStates
			Dim stateName As String
			For Each stateName In states.GetStateList(Data.UsaStates.usstate_return_type.full_name)
				Dim item As New ListItem(stateName, stateName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This function populates a DropDownList control with the full list of the states of the USA.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <remarks>
		''' Calling this method results in DropDownList been populated with new values
		''' of all the USA states.
		''' </remarks>
		Public Sub PopulateStates(ByVal list As DropDownList)
			Dim states As Data.UsaStates = New Data.UsaStates
			Dim stateName As String
			For Each stateName In states.GetStateList(Data.UsaStates.usstate_return_type.full_name)
				Dim item As New ListItem(stateName, stateName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This function populates a RadioButtonList control with the the list of the states
		''' of the USA in a specific format.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <param name="formatStr">The format, possible value are of "s" for short "l" for long.</param>
		''' <remarks>
		''' Calling this method results in RadioButtonList been populated with new values
		''' of USA states.
		''' </remarks>
		Public Sub PopulateStates(ByVal list As RadioButtonList, ByVal formatStr As String)
			Dim type As Data.UsaStates.usstate_return_type
			Select Case formatStr
				Case "s"
					type = Data.UsaStates.usstate_return_type.abbreviation
				Case Else
					type = Data.UsaStates.usstate_return_type.full_name
			End Select

			Dim states As New Data.UsaStates
			Dim stateName As String
			For Each stateName In states.GetStateList(type)
				Dim item As New ListItem(stateName, stateName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This function populates a ListBox control with the the list of the states
		''' of the USA in a specific format.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <param name="formatStr">The format, possible value are of "s" for short "l" for long.</param>
		''' <remarks>
		''' Calling this method results in ListBox been populated with new values
		''' of USA states.
		''' </remarks>
		Public Sub PopulateStates(ByVal list As ListBox, ByVal formatStr As String)
			Dim type As Data.UsaStates.usstate_return_type
			Select Case formatStr
				Case "s"
					type = Data.UsaStates.usstate_return_type.abbreviation
				Case Else
					type = Data.UsaStates.usstate_return_type.full_name
			End Select

			Dim states As New Data.UsaStates
			Dim stateName As String
			For Each stateName In states.GetStateList(type)
				Dim item As New ListItem(stateName, stateName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This function populates a DropDownList control with the the list of the states
		''' of the USA in a specific format.
		''' </summary>
		''' <param name="list">The ListControl to be populated.</param>
		''' <param name="formatStr">The format, possible value are of "s" for short "l" for long.</param>
		''' <remarks>
		''' Calling this method results in DropDownList been populated with new values
		''' of USA states.
		''' </remarks>
		Public Sub PopulateStates(ByVal list As DropDownList, ByVal formatStr As String)
			Dim type As Data.UsaStates.usstate_return_type
			Select Case formatStr

				Case "s"
					type = Data.UsaStates.usstate_return_type.abbreviation

				Case Else
					type = Data.UsaStates.usstate_return_type.full_name

			End Select

			Dim states As New Data.UsaStates
			Dim stateName As String
			For Each stateName In states.GetStateList(type)
				Dim item As New ListItem(stateName, stateName)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This method is called to populate controls from the permitted values
		''' provided.
		''' </summary>
		''' <param name="list">The List Control to be populated</param>
		''' <param name="permittedValues">A string containing the permitted values.</param>
		''' <remarks>
		''' Calling this method results in the control been populated with values that 
		''' it can only have.
		''' </remarks>
		Public Sub PopulatePermittedValues(
			ByVal list As RadioButtonList, ByVal permittedValues As String)

			Dim val As String
			Dim permittedList As ArrayList = ParsePermittedValues(permittedValues)
			For Each val In permittedList
				Dim item As New ListItem(val, val)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This method is called to populate controls from the permitted values
		''' provided.
		''' </summary>
		''' <param name="list">The List Control to be populated</param>
		''' <param name="permittedValues">A string containing the permitted values.</param>
		''' <remarks>
		''' Calling this method results in the control been populated with values that 
		''' it can only have.
		''' </remarks>
		Public Sub PopulatePermittedValues(
			ByVal list As ListBox, ByVal permittedValues As String)

			Dim val As String
			Dim permittedList As ArrayList = ParsePermittedValues(permittedValues)
			For Each val In permittedList
				Dim item As New ListItem(val, val)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This method is called to populate controls from the permitted values
		''' provided.
		''' </summary>
		''' <param name="list">The List Control to be populated</param>
		''' <param name="permittedValues">A string containing the permitted values.</param>
		''' <remarks>
		''' Calling this method results in the control been populated with values that 
		''' it can only have.
		''' </remarks>
		Public Sub PopulatePermittedValues(
			ByVal list As DropDownList, ByVal permittedValues As String)

			Dim val As String
			Dim permittedList As ArrayList = ParsePermittedValues(permittedValues)
			For Each val In permittedList
				Dim item As New ListItem(val, val)
				list.Items.Add(item)
			Next
		End Sub

		''' <summary>
		''' This method is called to parse the permitted values collection
		''' </summary>
		''' <param name="permittedValues">The list string containing list of permitted values.</param>
		''' <returns>
		''' ArrayList containing the parsed values
		''' </returns>
		''' <remarks>
		''' 	 Parses the permittedValues string and returns the permitted values 
		''' 	 for the specified column, stripped of any single quotes.
		''' 	 permitted values are coma separated and generally single quoted
		''' 	 e.g. 'Mr.', 'Mrs.', 'Ms.', 'Dr.'
		''' </remarks>
		Private Function ParsePermittedValues(ByVal permittedValues As String) As ArrayList
			Dim returnValues As New ArrayList

			If (permittedValues Is Nothing OrElse permittedValues.Trim.Length = 0) Then
				Return returnValues
			End If

			Dim myValues() As String = Split(permittedValues, ",")
			Dim s As String
			For Each s In myValues
				returnValues.Add(s.Trim().Replace("'", ""))
			Next

			Return returnValues
		End Function


		''' <summary>
		''' Returns the content of a given file as a string.
		''' </summary>
		''' <param name="f">The posted file, this should not be Nothing.</param>
		''' <returns>The text of the file if it is a text file; otherwise a string with
		''' the hex digits of the file content.
		''' </returns>
		Public Function GetFileContent(ByVal f As System.Web.HttpPostedFile) As String
			If (f Is Nothing) Then
				Throw New System.ArgumentNullException("f")
			End If

			If f.ContentType.StartsWith("text/", StringComparison.InvariantCulture) Then
				Return GetFileContentAsString(f)
			End If

			Dim bytes As Byte() = GetFileContentAsBytes(f)
			Return BaseClasses.Data.BinaryColumn.ToHexString(bytes)
		End Function

		''' <summary>
		''' Returns the content of a given file.
		''' </summary>
		''' <param name="f">The posted file, this should not be Nothing.</param>
		''' <returns>Byte array containing the content of the specified file.</returns>
		Public Function GetFileContentAsBytes(ByVal f As System.Web.HttpPostedFile) As Byte()
			If (f Is Nothing) Then
				Throw New System.ArgumentNullException("f")
			End If

			Dim bytes(f.ContentLength - 1) As Byte
			Dim strm As Stream = f.InputStream
			strm.Read(bytes, 0, bytes.Length)

			Return bytes

		End Function

		''' <summary>
		''' Returns the content of a given file as a string.
		''' </summary>
		''' <param name="f">The posted file, this should not be Nothing.</param>
		''' <returns>String containing the content of the specified file.</returns>
		Public Function GetFileContentAsString(ByVal f As System.Web.HttpPostedFile) As String
			If (f Is Nothing) Then
				Throw New System.ArgumentNullException("f")
			End If

			Dim bytes(f.ContentLength) As Byte
			Dim strm As Stream = f.InputStream
			Dim streamReader As New StreamReader(strm)
			Return streamReader.ReadToEnd
		End Function

		''' <summary>
		''' Returns the keys by a given key prefix.
		''' </summary>
		''' <param name="cache">The cache from which the keys should be retrieved.</param>
		''' <param name="keyPrefix">The original key prefix.</param>
		''' <param name="bIgnoreCase">If <c>True</c>, ignore the key prefix casing.</param>
		''' <returns>ArrayList of keys with the specified prefix.</returns>
		Public Function GetKeysByKeyPrefix(ByVal cache As System.Web.Caching.Cache, ByVal keyPrefix As String, ByVal bIgnoreCase As Boolean) As ArrayList
			If IsNothing(cache) Then Throw New System.ArgumentNullException("cache")

			Dim c As New ArrayList
			Dim cacheEnumerator As IDictionaryEnumerator = cache.GetEnumerator()
			While (cacheEnumerator.MoveNext)
				Dim cacheKey As String = CStr(cacheEnumerator.Key)

				If StringUtils.InvariantStartsWith(cacheKey, keyPrefix, bIgnoreCase) Then c.Add(cacheKey)
			End While
			Return c
		End Function

		''' <summary>
		''' Removes the items from the cache.
		''' </summary>
		''' <param name="cache">The cache from which the keys should be removed.</param>
		''' <param name="keys">The keys to remove.</param>
		Public Sub RemoveItems(ByVal cache As System.Web.Caching.Cache, ByVal keys As IList)
			If IsNothing(cache) Then
				Throw New System.ArgumentNullException("cache")
			End If

			If IsNothing(keys) Then
				Exit Sub
			End If

			Dim cacheKey As String
			For Each cacheKey In keys
				cache.Remove(cacheKey)
			Next
		End Sub

		''' <summary>
		''' Removes the items from the cache by key prefix.
		''' </summary>
		''' <param name="cache">The cache from which the keys should be removed.</param>
		''' <param name="keyPrefix">The original key prefix.</param>
		''' <param name="bIgnoreCase">If <c>True</c>, ignore the key prefix casing.</param>
		Public Sub RemoveItemsByKeyPrefix(ByVal cache As System.Web.Caching.Cache, ByVal keyPrefix As String, ByVal bIgnoreCase As Boolean)
			Dim keys As ArrayList = GetKeysByKeyPrefix(cache, keyPrefix, bIgnoreCase)
			RemoveItems(cache, keys)
		End Sub

		''' <summary>
		''' If/then/else function for objects.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Object, falsePart As Object) As Object
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for ArrayList objects..
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As ArrayList, falsePart As ArrayList) As ArrayList
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for web control objects..
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As System.Web.UI.Control, falsePart As System.Web.UI.Control) As System.Web.UI.Control
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Array, falsePart As Array) As Array
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for object arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Object, falsePart() As Object) As Object()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for boolean arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Boolean, falsePart() As Boolean) As Boolean()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for byte arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Byte, falsePart() As Byte) As Byte()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for char arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Char, falsePart() As Char) As Char()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for DateTime arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Date, falsePart() As Date) As Date()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for Decimal arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Decimal, falsePart() As Decimal) As Decimal()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for Double arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Double, falsePart() As Double) As Double()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for Short (Int16) arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Short, falsePart() As Short) As Short()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for Integer (Int32) arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Integer, falsePart() As Integer) As Integer()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for Long (Int64) arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Long, falsePart() As Long) As Long()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for SByte arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		<CLSCompliant(False)>
		Public Function IIff(b As Boolean, truePart() As SByte, falsePart() As SByte) As SByte()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for Single arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As Single, falsePart() As Single) As Single()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for String arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As String, falsePart() As String) As String()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for TimeSpan arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart() As TimeSpan, falsePart() As TimeSpan) As TimeSpan()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for UInt16 arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		<CLSCompliant(False)>
		Public Function IIff(b As Boolean, truePart() As UInt16, falsePart() As UInt16) As UInt16()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for UInt32 arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		<CLSCompliant(False)>
		Public Function IIff(b As Boolean, truePart() As UInt32, falsePart() As UInt32) As UInt32()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for UInt64 arrays.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		<CLSCompliant(False)>
		Public Function IIff(b As Boolean, truePart() As UInt64, falsePart() As UInt64) As UInt64()
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function

		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Boolean, falsePart As Boolean) As Boolean
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Byte, falsePart As Byte) As Byte
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Char, falsePart As Char) As Char
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Date, falsePart As Date) As Date
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Decimal, falsePart As Decimal) As Decimal
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Double, falsePart As Double) As Double
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Short, falsePart As Short) As Short
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Integer, falsePart As Integer) As Integer
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Long, falsePart As Long) As Long
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		<CLSCompliant(False)>
		Public Function IIff(b As Boolean, truePart As SByte, falsePart As SByte) As SByte
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As Single, falsePart As Single) As Single
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As String, falsePart As String) As String
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As TimeSpan, falsePart As TimeSpan) As TimeSpan
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		<CLSCompliant(False)>
		Public Function IIff(b As Boolean, truePart As UInt16, falsePart As UInt16) As UInt16
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		<CLSCompliant(False)>
		Public Function IIff(b As Boolean, truePart As UInt32, falsePart As UInt32) As UInt32
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for primitive types (non-arrays).
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		<CLSCompliant(False)>
		Public Function IIff(b As Boolean, truePart As UInt64, falsePart As UInt64) As UInt64
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function

		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlBinary, falsePart As SqlTypes.SqlBinary) As SqlTypes.SqlBinary
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlBoolean, falsePart As SqlTypes.SqlBoolean) As SqlTypes.SqlBoolean
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlByte, falsePart As SqlTypes.SqlByte) As SqlTypes.SqlByte
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlDateTime, falsePart As SqlTypes.SqlDateTime) As SqlTypes.SqlDateTime
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlDecimal, falsePart As SqlTypes.SqlDecimal) As SqlTypes.SqlDecimal
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlDouble, falsePart As SqlTypes.SqlDouble) As SqlTypes.SqlDouble
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlGuid, falsePart As SqlTypes.SqlGuid) As SqlTypes.SqlGuid
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlInt16, falsePart As SqlTypes.SqlInt16) As SqlTypes.SqlInt16
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlInt32, falsePart As SqlTypes.SqlInt32) As SqlTypes.SqlInt32
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlInt64, falsePart As SqlTypes.SqlInt64) As SqlTypes.SqlInt64
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlMoney, falsePart As SqlTypes.SqlMoney) As SqlTypes.SqlMoney
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlSingle, falsePart As SqlTypes.SqlSingle) As SqlTypes.SqlSingle
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
		''' <summary>
		''' If/then/else function for non-array sql types.
		''' </summary>
		''' <param name="b">The conditional parameter.</param>
		''' <param name="truePart">The return value if the conditional is <c>true</c>.</param>
		''' <param name="falsePart">The return value if the conditional is <c>false</c>.</param>
		Public Function IIff(b As Boolean, truePart As SqlTypes.SqlString, falsePart As SqlTypes.SqlString) As SqlTypes.SqlString
			If b Then
				Return truePart
			Else
				Return falsePart
			End If
		End Function
	
		''' <summary>
		''' Returns the greater of 2 DateTime values.
		''' </summary>
		''' <param name="val1">The first DateTime to compare.</param>
		''' <param name="val2">The second DateTime to compare.</param>
		''' <returns>Method returns the greater of the two DateTime values.</returns>
		Public Function Max( ByVal val1 As DateTime,  ByVal val2  As DateTime) As DateTime
            If DateTime.Compare(val1,val2) > 0
            	Return val1
            Else
            	Return val2
            End If
        End Function

		''' <summary>
		''' Returns the smaller of 2 DateTime values.
		''' </summary>
		''' <param name="val1">The first DateTime to compare.</param>
		''' <param name="val2">The second DateTime to compare.</param>
		''' <returns>Method returns the smaller of the two DateTime values.</returns>
		Public Function Min( ByVal val1 As DateTime,  ByVal val2  As DateTime) As DateTime
            If DateTime.Compare(val1,val2) < 0
            	Return val1
            Else
            	Return val2
            End If
        End Function

		''' <summary>
		''' Converts a SqlInt64 to a long value.
		''' </summary>
		''' <param name="o">The SqlInt64 value to be converted.</param>
		''' <returns>A long value.</returns>
		Public Function ToInt64(ByVal o As SqlTypes.SqlInt64) As Long
			If (IsNothing(o) OrElse o.IsNull) Then
				Throw New System.ArgumentNullException
			End If
			Return CType(o, Long)
		End Function

		''' <summary>
		''' Returns the SqlInt64 representation of a string.
		''' </summary>
		''' <param name="o">The original string.</param>
		''' <returns>SqlInt64 value.</returns>
		Public Function ToSqlInt64(ByVal o As String) As SqlTypes.SqlInt64
			If (IsNothing(o) OrElse o = "") Then
				Return SqlTypes.SqlInt64.Null
			End If
			Return New SqlTypes.SqlInt64(CLng(o))
		End Function

		''' <summary>
		''' Converts a SqlDecimal to a decimal value.
		''' </summary>
		''' <param name="o">The SqlDecimal value to be converted.</param>
		''' <returns>A decimal value.</returns>
		Public Function ToDecimal(ByVal o As SqlTypes.SqlDecimal) As Decimal
			If (IsNothing(o) OrElse o.IsNull) Then
				Throw New System.ArgumentNullException
			End If
			Return CType(o, Decimal)
		End Function

		''' <summary>
		''' Performs SqlDecimal conversion. Supports precision base validation on conversion.
		''' </summary>
		''' <param name="o">The value to convert.</param>
		''' <param name="precision">The precision.</param>
		''' <param name="scale">The scale.</param>
		''' <returns>The SqlDecimal representation of the value.</returns>
		''' <remarks>Throws an ArgumentOutOfRangeException if the incoming value would cause a loss of data, if
		''' the incoming Decimal value cannot be represented with the specified precision.</remarks>
		Public Function ToSqlDecimal(ByVal o As Decimal, ByVal precision As Short, ByVal scale As Short) As SqlTypes.SqlDecimal

			If (Decimal.Compare(o, Decimal.Round(o, scale)) <> 0) Then
				Throw New System.ArgumentOutOfRangeException("o", o, "value cannot be converted without loss of data")
			End If

			Dim b As Boolean = False
			Dim sd As SqlTypes.SqlDecimal
			Dim scaledValue As SqlTypes.SqlDecimal
			Try
				sd = New SqlTypes.SqlDecimal(Decimal.Round(o, scale))
				scaledValue = SqlTypes.SqlDecimal.ConvertToPrecScale(sd, precision, scale)
			Catch ex As SqlTypes.SqlTruncateException
				b = True
			End Try
			If (b OrElse SqlTypes.SqlDecimal.Equals(sd, scaledValue).IsFalse) Then
				Throw New System.ArgumentOutOfRangeException("o", o, "value cannot be converted without loss of data")
			End If

			Return scaledValue

		End Function

		''' <summary>
		''' Performs SqlDecimal conversion. Supports precision base validation on conversion.
		''' </summary>
		''' <param name="o">The value to convert.</param>
		''' <param name="precision">The precision.</param>
		''' <param name="scale">The scale.</param>
		''' <returns>The SqlDecimal representation, or null if the incoming string is null or empty.</returns>
		''' <remarks>Throws an ArgumentOutOfRangeException if the incoming value would cause a loss of data, if
		''' the incoming String value cannot be represented with the specified precision.</remarks>
		Public Function ToSqlDecimal(ByVal o As String, ByVal precision As Short, ByVal scale As Short) As SqlTypes.SqlDecimal

			If (IsNothing(o) OrElse o = "") Then
				Return SqlTypes.SqlDecimal.Null
			End If
			Return ToSqlDecimal(CDec(o), precision, scale)

		End Function

		''' <summary>
		''' Creates a SqlDouble from a string value.
		''' </summary>
		''' <param name="o">The string.</param>
		''' <returns>SqlDouble.</returns>
		''' <remarks>Throws an ArgumentOutOfRangeException if the incoming Double value is too big.</remarks>
		Public Function ToSqlDouble(ByVal o As String) As SqlTypes.SqlDouble

			If (IsNothing(o) OrElse o = "") Then
				Return SqlTypes.SqlDouble.Null
			End If
			Try
				Return SqlTypes.SqlDouble.Parse(o)
			Catch ex As System.Exception
				Throw New System.ArgumentOutOfRangeException("o", o, Nothing)
			End Try

		End Function

		''' <summary>
		''' Converts a SqlDateTime to a Date value.
		''' </summary>
		''' <param name="o">The SqlDateTime to convert.</param>
		''' <returns>A Date value.</returns>
		Public Function ToDateTime(ByVal o As SqlTypes.SqlDateTime) As Date
			If (IsNothing(o) OrElse o.IsNull) Then
				Throw New System.ArgumentNullException
			End If
			Return CType(o, Date)
		End Function

		''' <summary>
		''' Returns the SqlDateTime representation of an object.
		''' </summary>
		''' <param name="o">The Date value.</param>
		''' <returns>SqlDateTime value.</returns>
		Public Function ToSqlDateTime(ByVal o As Date) As SqlTypes.SqlDateTime
			If (Date.Equals(o, Date.MinValue)) Then
				Return SqlTypes.SqlDateTime.Null
			End If
			Return New SqlTypes.SqlDateTime(o)
		End Function

		''' <summary>
		''' Returns the SqlDateTime representation of an object.
		''' </summary>
		''' <param name="o">The string.</param>
		''' <returns>SqlDateTime value.</returns>
		Public Function ToSqlDateTime(ByVal o As String) As SqlTypes.SqlDateTime
			If (IsNothing(o) OrElse o = "") Then
				Return SqlTypes.SqlDateTime.Null
			End If
			Return ToSqlDateTime(CDate(o))
		End Function
		#Region "Process object Helper"
		''' <summary>
		''' Sets the working set size limits of the current process.
		''' </summary>
		''' <param name="minSize"></param>
		''' <param name="maxSize"></param>
		''' <remarks>this may be useful for reducing the working set during long-running processes</remarks>
		Public Sub SetProcessWorkingSetSizes(ByVal minSize As Integer, ByVal maxSize As Integer)
			Dim cp As Diagnostics.Process = Diagnostics.Process.GetCurrentProcess
			cp.MaxWorkingSet = New IntPtr(maxSize)
			cp.MinWorkingSet = New IntPtr(minSize)
		End Sub

		''' <summary>
		''' Reduce the IIS process's physical memory usage.
		''' </summary>
		''' <param name="desiredSize"></param>
		''' <remarks></remarks>
		Public Sub ReduceProcessPhysicalMemoryUsage(ByVal desiredSize As Integer)
			Dim cp As Diagnostics.Process = Diagnostics.Process.GetCurrentProcess
			Dim newMaxSetSize As IntPtr = New IntPtr(desiredSize)
			Dim oldMaxSetSize As IntPtr = New IntPtr(cp.PeakWorkingSet64)
			Dim oldMinSetSize As IntPtr = cp.MinWorkingSet
			cp.MaxWorkingSet = newMaxSetSize
			' Once this min gets set, this process shrink automatically
			cp.MaxWorkingSet = oldMaxSetSize
			cp.MinWorkingSet = oldMinSetSize
		End Sub
		#End Region

		#Region "Delegate invocation helpers"
		''' <summary>
		''' Invokes each delegate of the invocation list and returns the result of the last one.
		''' </summary>
		Friend Function InvokeDelegateInvocationList(ByVal del As System.Delegate, ByVal ParamArray invocationArguments() As Object) As Object
			If del Is Nothing Then
				Return Nothing
			End If

			Dim d As System.Delegate
			Dim delegates() As System.Delegate
			Dim result As Object = Nothing
			delegates = del.GetInvocationList()
			For Each d In delegates
				result = d.DynamicInvoke(invocationArguments)
			Next

			Return result
		End Function

		''' <summary>
		''' Invokes each delegate of the invocation list until the event is cancelled
		''' and returns the result of the last one invoked.
		''' </summary>
		Friend Function InvokeCancellableDelegateInvocationList(ByVal del As System.Delegate, ByVal e As System.ComponentModel.CancelEventArgs, ByVal ParamArray invocationArguments() As Object) As Object
			If del Is Nothing Then
				Return Nothing
			End If

			If e Is Nothing Then
				Throw New System.ArgumentNullException("e")
			End If

			Dim result As Object = Nothing
			If Not e.Cancel Then
				Dim d As System.Delegate
				Dim delegates() As System.Delegate = del.GetInvocationList()
				For Each d In delegates
					If e.Cancel Then
						Exit For
					End If
					result = d.DynamicInvoke(invocationArguments)
				Next
			End If

			Return result
		End Function
		#End Region

		#Region "SerializeJSON/DeSerializeJSON JSON Helpers"
		''' <summary>
		''' This function deserializes a JSON string into a listitem collection.
		''' </summary>
		''' <param name="str">The string to be deserialized.</param>					
		''' <remarks></remarks>
		Public Function DeserializeJSON(ByVal str As String) As ListItemCollection
			If (str = "") Then
				Return New ListItemCollection
			End If
			If (serializer Is Nothing) Then
				Dim s As New System.Web.Script.Serialization.JavaScriptSerializer
				s.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter})
				serializer = s
			End If
			Return serializer.Deserialize(Of ListItemCollection)(str)
		End Function

		''' <summary>
		''' This function serialize the listitem collection into a JSON string.
		''' </summary>
		''' <param name="items"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function SerializeJSON(ByVal items As ListItemCollection) As String
			If (serializer Is Nothing) Then
				Dim s As New System.Web.Script.Serialization.JavaScriptSerializer
				s.RegisterConverters(New System.Web.Script.Serialization.JavaScriptConverter() {New System.Web.Script.Serialization.ListItemCollectionConverter})
				serializer = s
			End If
			If (items Is Nothing) Then
				Return serializer.Serialize(New ListItemCollection)
			End If
			Return serializer.Serialize(items)
		End Function

		Private serializer As JavaScriptSerializer
		#End Region

		#Region "SerializeObject Function which serializes an object into a byte array"
		''' <summary>
		''' This function serialize the object into a byte array.
		''' </summary>
		''' <param name="obj"> The object of the original object</param>
		''' <returns>The object serialize into bytes</returns>
		''' <remarks>deserialization also requires a decent source of types, this not been comprehensive</remarks>
		Public Function SerializeObject(ByVal obj As Object) As Byte()

			Dim ms As New MemoryStream
			Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
			bf.Serialize(ms, obj)
			Return ms.ToArray

		End Function
		#End Region

		#Region "Is Null check"
		''' <summary>
		''' Check if the object is null.
		''' </summary>
		''' <param name="obj">The object to be checked</param>
		''' <returns>The object weather is null or not</returns>
		''' <remarks></remarks>
		Public Function IsNull(ByVal obj As Object) As Boolean
			Return IsNothing(obj)
		End Function
		#End Region

		#Region "DeserializeObject function which deserialize the object from the byte array"
		''' <summary>
		''' Deserialize the object from a byte array.
		''' </summary>
		''' <param name="bytes">The byte array, 
		''' it contain the actual data of the object need to replace</param>
		''' <returns>The object after deserialization</returns>
		''' <remarks></remarks>
		Public Function DeserializeObject(ByVal bytes As Byte()) As Object

			Dim ms As New MemoryStream(bytes)
			Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
			Return bf.Deserialize(ms)

		End Function
		#End Region

		#Region "Clone Object Function"
		''' <summary>
		''' Clone Object
		''' </summary>
		''' <param name="obj">The object need to clone</param>
		''' <returns>The clone object</returns>
		''' <remarks></remarks>
		Public Function CloneObject(ByVal obj As Object) As Object
			If IsNothing(obj) Then
				Return Nothing
			End If
			Return DeserializeObject(SerializeObject(obj))
		End Function

		#End Region
	
		#Region "Get Value From Resource File Functions"
		Public Function GetValueFromResourceFile(ByVal ResourceKey As String, ByVal appName As String) As String

			Dim resxValue As String = ""
			Try
				Dim objResx As Object = HttpContext.GetGlobalResourceObject("BaseClasses", ResourceKey)
				If (Not objResx Is Nothing AndAlso objResx.GetType Is GetType(System.String)) Then
					resxValue = Convert.ToString(objResx)
				End If
			Catch ex As Exception
				resxValue = ""
			End Try
			Return resxValue
		End Function
		#End Region

		#Region "Event logging"
	
		Private _eventLogSource As String = "Application"     'Default value for Win2K

		Private Function GetEventLog(ByVal logName As String) As EventLog
			Try

				Dim _eventLogSource As String = "ASP.NET 1.0.3705.288"
				Return New EventLog(EventLog.LogNameFromSourceName(_eventLogSource, ""), ".", _eventLogSource)

			Catch ex As Exception
				Try
					Dim msgText As String = "Unable to create EventLog object (" & logName & ")." & vbCrLf & ex.ToString()
					Dim el As New EventLog
					el.Source = "Platform"
					el.WriteEntry(msgText, EventLogEntryType.Error)
				Finally
					Throw ex
				End Try

			End Try

		End Function

		Public Sub InitializeEventLogging(ByVal logSource As String)
			If (logSource = "") Then
				Return
			End If
			_eventLogSource = logSource
			If Not System.Diagnostics.EventLog.SourceExists(logSource) Then
				Dim esc As EventSourceCreationData = New EventSourceCreationData(logSource, "")
				System.Diagnostics.EventLog.CreateEventSource(esc)
			End If

		End Sub

		Private Function GetApplicationEventLog() As EventLog

			Return New EventLog("", ".", _eventLogSource)

		End Function
		''' <summary>
		''' Used for logging customer's exceptions
		''' </summary>
		''' <param name="message">The exception to be logged</param>
		''' <param name="type">EventLogEntryType</param>
		''' <param name="forceLogFlg">If true, gets logged in the eventlog regardless of the setting in web.config</param>
		''' <remarks></remarks>
		Public Sub LogApplicationEvent(ByVal message As String, ByVal type As EventLogEntryType, Optional ByVal forceLogFlg As Boolean = False)
			
			Dim bLogEvents As Boolean = BaseClasses.Configuration.ApplicationSettings.Current.LogEvents.Equals("true", StringComparison.InvariantCultureIgnoreCase)
				
			If Not bLogEvents AndAlso (forceLogFlg = False)
				Exit Sub
			End If

			Try
				
				Dim applicationName As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
				Dim applicationVersion As String = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString

				Dim text As String = message & vbCrLf & applicationName & ", version " & applicationVersion
				Using el As EventLog = GetApplicationEventLog()

				If (_eventLogSource = "Application") Then
					text = vbCrLf & vbCrLf & text
				End If
				el.WriteEntry(text, type)
				End Using

			Catch ex As Exception

			End Try
		End Sub
		#End Region
		
		#Region "Get Control Name Separator"
		''' <summary>
		''' Returns the separator used between the parts of a control's unique ID.
		''' </summary>
		Public Function GetControlNameSeparator() As String
			
			Return "$"
		End Function			
		#End Region
		
		
		
		#Region "Control Prefix"
		
		Public Function GetControlPrefixInUserControl() As String
			Return "_"
		End Function
		#End Region
		
		#Region "File export helper functions"
			''' <summary>
			''' Exports the matched binary field data to file.
			''' </summary>
			Public Function ExportFieldData(ByVal response As HttpResponse, ByVal r As IRecord, ByVal f As BaseColumn, ByVal fileName As String, ByVal offset As Integer) As Boolean

				'# Make sure we are getting a binary column
				Dim fieldData As ColumnValue = GetData(r, f)

				'# Try to get the binary content
				Dim binaryData As Byte() = GetBinaryData(f, fieldData)

				Dim FileNameWithExt As String = GetFileNameWithExtension(f, binaryData, fileName)

				If (binaryData Is Nothing OrElse binaryData.Length = 0) Then
						Return False
				End If

				'# OK, send the binary data to the client
				SendToWriteResponse(response, binaryData, FileNameWithExt, f, fieldData, offset)

				Return True
			End Function

			''' <summary>
			''' Get memory stream of the field data
			''' </summary>
			''' <param name="sTable">Table Name</param>
        	''' <param name="sRecord">Record Id</param>
    	    ''' <param name="sField">Field name</param>
        	''' <param name="imgPercent">Image resize percentage</param>
			''' <returns>Memory Stream</returns>
			''' <remarks></remarks>
			Public Function GetImageMemoryStream(sTable As String,sRecord As String, sField as String, imgPercent As Double, imgHeight As integer, imgWidth As Integer) as System.IO.MemoryStream
				Dim Mstream = new MemoryStream()

				Try
				Dim objBinary() As Byte

				Dim table As PrimaryKeyTable = CType(BaseTable.CreateInstance(sTable), PrimaryKeyTable)

				Dim objField As BaseColumn = table.TableDefinition.ColumnList.GetByAnyName(sField)

				Dim objRecord As IRecord  = table.GetRecordData(sRecord,False)

				Dim fieldData As ColumnValue = GetData(objRecord, objField)

				objBinary =  MiscUtils.GetBinaryData(objField, fieldData)

				If Not (imgPercent = 0) Or Not (imgHeight = 0 Or imgWidth = 0) Then
					objBinary = GetThumbnailSizeImage(objBinary, imgPercent, imgHeight, imgWidth)
				End If

				Mstream.Write(objBinary, 0, objBinary.Length)

				Catch ex As Exception

				End Try

				Return Mstream
			End Function

			''' <summary>
			''' This function can be call to resize an image file
			''' and return in byte array
			''' </summary>
        	''' <param name="binaryData">The original image file as byte array</param>
        	''' <param name="imgPercent">The image resize percentage</param>
        	''' <param name="imgHeight">The image resize height value</param>
        	''' <param name="imgWidth">The image resize width value</param>
			''' <returns>The image resize as byte array.</returns>		
			Public Function GetThumbnailSizeImage(binaryData() as Byte, imgPercent As Double, imgHeight As Integer, imgWidth As Integer) As Byte()
			Dim thumbNailData() As Byte = Nothing
			Try
			  	Dim ms As MemoryStream

				Dim inputStream As New MemoryStream(binaryData)
			    Dim newImage As System.Drawing.Image = System.Drawing.Image.FromStream(inputStream)
		        Dim height As Integer = newImage.Height
		        Dim width As Integer = newImage.Width
				ms = New MemoryStream()
				Dim thumbHeightImage As System.Drawing.Image
				If width<20 and  height<20  Then
                    newImage.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
	                Dim returnBytes(ms.Length) As Byte
                	returnBytes = ms.ToArray
					newImage.Dispose()
					inputStream.Dispose()
					ms.Dispose()
					Return returnBytes
				End If
				Dim imgSize As double  = imgPercent
	           	If imgPercent <= 1 Then imgSize = imgPercent * 100
	            imgSize = imgSize / 100
	            height = imgSize * height
	            width = imgSize * width
				If imgPercent = 0
					thumbHeightImage = newImage.GetThumbnailImage(imgWidth, imgHeight, Nothing, IntPtr.Zero)
				Else
	            	thumbHeightImage = newImage.GetThumbnailImage(width, height, Nothing, IntPtr.Zero)
				End If

				thumbHeightImage.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
				Dim returnByte(ms.Length) As Byte
				returnByte = ms.ToArray
				thumbNailData = returnByte
				thumbHeightImage.Dispose()
				newImage.Dispose()
				inputStream.Dispose()
				ms.Dispose()
			Catch ex As Exception
			End Try

			Return thumbNailData

		End Function

			''' <summary>
			''' Gets the data out of ColumnValue passed.
			''' </summary>
			Public Function GetData(ByVal r as IRecord, ByVal f As BaseColumn) As ColumnValue
				If Not f.IsColumnValueTypeBinary() Then Return Nothing
				Return r.GetValue(f)
			End Function

			''' <summary>
			''' Gets the data for specified field.
			''' </summary>
			Public Function GetBinaryData(ByVal f As BaseColumn, ByVal fieldData As ColumnValue) As Byte()
				If Not f.IsColumnValueTypeBinary() Then Return Nothing
				Dim binaryData As Byte() = Nothing
				Dim bIsBinary As Boolean = f.IsColumnValueTypeBinary()
				If bIsBinary Then
					binaryData = f.ConvertToBinary(fieldData)
				End If
				Return binaryData
			End Function

			''' <summary>
			''' Gets the full name with extension.
			''' </summary>
			Public Function GetFileNameWithExtension(ByVal f As BaseColumn, ByVal binaryData As Byte(), ByVal fileName As String) As String
				Dim bIsBinary As Boolean = f.IsColumnValueTypeBinary()
				Dim extn As String = ""
				' Make sure we have a file extension
				If (Len(Trim(fileName)) < 1) Then
					' No file name specified, try to determine a file extension

					If (bIsBinary AndAlso Not IsNothing(binaryData)) Then
						extn = FileUtils.GetFileExtension(binaryData)
					End If

					If (String.IsNullOrEmpty(extn)) Then
						' Couldn't determine extension,use a single known extension.
						If (TypeOf f Is BinaryColumn) Then
							extn = CType(f, BinaryColumn).GetDefaultFileExtension()
						ElseIf (TypeOf f Is ClobColumn) Then
							extn = CType(f, ClobColumn).GetDefaultFileExtension()
						End If
					End If

					If (String.IsNullOrEmpty(extn)) Then
						extn = IIff(bIsBinary, ".bin", ".txt")
					End If
					
					If Len(extn)>0 Then
						If Not extn.StartsWith(".", StringComparison.InvariantCulture) Then
							extn = "." & extn
						End If
					End If

					' Use the column name as the file name
					fileName = f.Name
					If Len(extn) > 0 Then
						fileName = fileName & extn
					End If
				End If

				Return fileName
			End Function
			''' <summary>
			''' This method checks to see whether childs of tabcontainer are visible or not.
			''' </summary>
			Public Function IsTabContainerVisible(tabContainer as System.Web.UI.Control) as Boolean
            	Dim visible As Boolean = false
				If(Not tabContainer.Controls Is Nothing AndAlso tabContainer.Controls.Count > 0)
					For Each tabPanel As Control In tabContainer.Controls
						If(tabPanel.Visible) Then
            				visible = true
							Return visible
						End If
					Next
				End If
            	return visible
        	End Function
			''' <summary>
			''' Sends the binary data to response.
			''' </summary>
			Public Sub SendToWriteResponse(ByVal response As HttpResponse, ByVal binaryData As Byte(), ByVal fileName As String, ByVal f As BaseColumn, ByVal fieldData As ColumnValue, ByVal offset As Integer)
				If Not f.IsColumnValueTypeBinary() Then Exit Sub
				Dim bIsBinary As Boolean = f.IsColumnValueTypeBinary()

				Dim extn As String = Nothing

				If (Not IsNothing(fileName) AndAlso fileName.Length > 0) Then

					'# First, try to get the extension off of the provided filename
					extn = FileUtils.GetFileExtension(fileName)

				ElseIf (bIsBinary AndAlso Not IsNothing(binaryData)) Then

					'# Next, try to extract the extension from the data in the field.
					extn = FileUtils.GetFileExtension(binaryData)

				End If

				If (bIsBinary) Then

					Dim bIsText As Boolean = True

					Select Case StringUtils.InvariantLCase("." & extn)
						Case ".jpg", ".gif", ".bmp", ".tif"
							bIsText = False


							' Add more image extensions here.
						Case Else
							bIsText = True
					End Select

					NetUtils.WriteResponseBinaryAttachment(response, fileName, binaryData, offset, bIsText)

				Else

					' Convert the field data to a string
					Dim textString As String = f.FormatValue(fieldData)

					NetUtils.WriteResponseAttachment(response, fileName, textString)

				End If

			End Sub

		#End Region
		
		#Region "GetFieldData"
				  ''' <summary>
		''' Returns the field data value by table name, record id and field name.
		''' </summary>
		Public Function GetFieldData(ByVal tableName As String, ByVal recordID As String, ByVal fieldName As String) As String
			Dim fieldValue as Global.System.String
			Dim table As PrimaryKeyTable = CType(Global.BaseClasses.Data.BaseTable.CreateInstance(tableName), PrimaryKeyTable)

			Dim record As IRecord = table.GetRecordData(recordID,False)

			Dim col As BaseColumn = table.TableDefinition.ColumnList.GetByAnyName(fieldName)
			Dim fieldData As ColumnValue = record.GetValue(col)
				fieldValue = col.ToDisplayString(fieldData)
			
			Return fieldValue
		End Function
		#End Region
		
		#Region "GetCurrencySymbol/GetCurrencyDecimalSeparator"
		''' <summary>
		''' Returns the currency symbol from the current thread's culture information.
		''' </summary>
		Public Function GetCurrencySymbol() As String
			
			Return System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencySymbol
		End Function

		''' <summary>
		''' Returns the currency decimal separator from the current thread's culture information.
		''' </summary>
		Public Function GetCurrencyDecimalSeparator() As String
			
			Return System.Threading.Thread.CurrentThread.CurrentCulture.NumberFormat.CurrencyDecimalSeparator
		End Function
		#End Region

		#Region "GetParentControlObject"
		Public Function GetParentControlObject(ctrl As System.Web.UI.Control, target as string) as System.Web.UI.Control
			If ctrl.ID = target Then
					Return ctrl
			End If
			ctrl = ctrl.Parent
			While (Not IsNothing(ctrl))
				If(ctrl.ID = target)
					Return ctrl
				End If
				ctrl = ctrl.Parent
			End While
			Return Nothing
		End Function
		#End Region

		#Region "Remove duplicated list items from a collection of list items"
		''' <summary>
		''' This method removes duplicated list items from a collection of list items.
		''' </summary>
		Public Sub RemoveDuplicatedListItems(ByVal listItems As List(Of ListItem))
			' clean up duplicates:
			Dim itemsByDisplayText As New Global.System.Collections.Generic.Dictionary(Of String, ListItem)
			For Each item As ListItem In listItems
				Dim key As String = "<Value>" & item.Value & "</Value><DisplayText>" & item.Text & "</DisplayText>"
				If (Not itemsByDisplayText.ContainsKey(key)) Then
					itemsByDisplayText.Add(key, item)
				End If
			Next
			listItems.Clear()
			Dim itemEnumerator As IDictionaryEnumerator = CType(itemsByDisplayText.GetEnumerator(), IDictionaryEnumerator)
			While (itemEnumerator.MoveNext())
				listItems.Add(DirectCast(itemEnumerator.Value, ListItem))
			End While
		End Sub
		#End Region

		#Region "Sort list items by display text"
		''' <summary>
		''' This method sorts list items by display text.
		''' </summary>
		Public Sub SortListItemsByDisplayText(ByVal listItems As List(Of ListItem))
			Dim sortedList As New Global.System.Collections.Generic.SortedList(Of String, ListItem)
			For Each item As ListItem In listItems
				Dim key As String = item.Text
				While (sortedList.ContainsKey(key))
					key = key & " "
				End While
				sortedList.Add(key, item)
			Next
			listItems.Clear()
			Dim itemEnumerator As IEnumerator = sortedList.GetEnumerator
			While (itemEnumerator.MoveNext())
				listItems.Add(CType(itemEnumerator.Current, KeyValuePair(Of String, ListItem)).Value)
			End While
		End Sub
		#End Region

		#Region "GetRowsColumns"
		''' <summary>
		''' Returns number of columns needs to be calculated based on data source length
		''' </summary>
		''' <param name="dataSourceLength">Total data source length.</param>
		''' <param name="columns">Columns to diplayed in repeater.</param>							
		''' <returns>Returns an integer value of columns.</returns>
		''' <remarks></remarks>
		Public Function CalculateColumns(ByVal dataSourceLength As Integer, ByVal columns As Integer) As Integer
			Dim cols As Integer 
		If dataSourceLength<columns Then
          	cols = dataSourceLength
		else
			cols = columns
		End If
		                                                                                                       				
		Return cols   		
		End Function

		''' <summary>
		''' Returns number of rows needs to calculated based on data source length
		''' </summary>
		''' <param name="dataSourceLength">Total data source length.</param>
		''' <param name="columns">Columns to be diplayed in repeater.</param>
		''' <param name="pageSize">Total number of columns to be displayed on page for each set of columns.</param>
		''' <returns>Returns an integer value of rows.</returns>
		''' <remarks></remarks>
		Public Function CalculateRows(ByVal dataSourceLength As Integer, ByVal columns As Integer, ByVal pageSize As Integer) As Integer
        	Dim rows As Integer
			If dataSourceLength<(pageSize*columns) Then
				If dataSourceLength = 0 Then
					rows = dataSourceLength
				ElseIf  dataSourceLength<columns OrElse dataSourceLength=columns Then
                	rows = 1
        		Else
        			rows = Math.Ceiling(dataSourceLength/columns)
		        End If
			ElseIf dataSourceLength = (pageSize*columns) Then
					rows = pageSize
			End If

			Return rows
		End Function
		#End Region

		#Region "Parse Request"
		''' <summary>
		''' Parse the serialized values and converts that into list of key value pair.
		''' </summary>
		''' <param name="request">HttpRequestMessage which contains the serialized data.</param>							
		''' <remarks></remarks>
		Public Function ParseRequest(ByVal request As System.Net.Http.HttpRequestMessage) As List(Of System.Collections.Generic.KeyValuePair(Of String, String))
			Dim strRequest As String = GetRequestInString(request)
			Dim values As List(Of KeyValuePair(Of String, String)) = _
			Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of KeyValuePair(Of String, String)))(strRequest)
            Return values
		End Function
		
		''' <summary>
		''' Parse the serialized values and returns them as a string.
		''' </summary>
		''' <param name="request">HttpRequestMessage which contains the serialized data.</param>							
		''' <remarks></remarks>
		Public Function ParseRequestToString(ByVal request As System.Net.Http.HttpRequestMessage) As String
			Dim strRequest As String = GetRequestInString(request)
			Dim values = Newtonsoft.Json.JsonConvert.DeserializeObject(strRequest)
			Return values.ToString
		End Function
		''' <summary>
		''' Get the actual data from HttpRequestMessage
		''' </summary>
		''' <param name="request">HttpRequestMessage</param>
		''' <remarks></remarks>
		Public Function GetRequestInString(ByVal request As System.Net.Http.HttpRequestMessage) As String
			Dim httpContent As System.Net.Http.HttpContent = request.Content
			Return NetUtils.Decrypt(httpContent.ReadAsStringAsync().Result)
		End Function
		#End Region

		#Region "Reset Restful Enabled"
		''' <summary>
		''' If Restfull is enabled then disable that and restore that while facebook/google plus login.
		''' </summary>
		''' <param name="previousValue">Values to be reset</param>										
		Public Sub ResetRestEnabled(ByRef previousValue As Boolean)
			If BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled Then			
				previousValue = True
				BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled = False						
			Else
				If previousValue Then
		 			BaseClasses.Configuration.ApplicationSettings.Current.RestfulEnabled = previousValue
					Return
				End If 
			End If		
		End Sub
		#End Region

		#Region "Initialize RestfulHostURL"
		''' <summary>
		''' This method save the url of project in configuration file. This function will be excuted once
		''' if configuration value is already not set
		''' </summary>
		''' <param name="request">HttpRequest to identify the url.</param>														
		Public Sub InitializeRestfulHostURL(ByVal request As System.Web.HttpRequest)
			If Not String.IsNullOrEmpty(BaseClasses.Configuration.ApplicationSettings.Current.RestfulHost) Then
				Return
			End If
			Dim startIndex As Integer = request.Url.AbsoluteUri.IndexOf(request.Url.AbsolutePath, request.Url.Scheme.Length + 3)

			Dim url As String = request.Url.AbsoluteUri.Substring(0, startIndex + 1)
		
			Dim aryUrlParts = request.Url.AbsoluteUri.Split("/"c)
			
			Dim numOfParts = 0
			
			For i = aryUrlParts.Length - 1 to 0 Step -1
				
				If numOfParts >= 2 Then
					 if url.Contains(aryUrlParts(i)) = True Then
					 	Exit For
					 Else
					 
					 	url = url + aryUrlParts(i) + "/"
					 	
					 End If
				End If
			 
				numOfParts = numOfParts + 1
			Next
			
			Dim appSetting1 As BaseClasses.Configuration.ApplicationSettings = BaseClasses.Configuration.ApplicationSettings.Current
			appSetting1.RestfulHost = url
		End Sub
		#End Region
			
		#Region "Parse Request Data"
		''' <summary>
		''' Parse the request data for fetching the data
		''' </summary>
		''' <param name="values">List of key value pair.</param>
		''' <param name="requestedCols">Columns data in xml format</param>
		''' <param name="workingSelCols">Columns data in xml format.</param>
		''' <param name="distinctSelCols">Columns data in xml format.</param>
		''' <param name="join">Join condition as base filter.</param>
		''' <param name="finalFilter">Where condition as base filter.</param>
		''' <param name="groupBy">GroupBy condition.</param>
		''' <param name="orderBy">OrderBy condition.</param>
		''' <param name="startIndex">Start Index of record.</param>
		''' <param name="pageSize">Total page size.</param>
		''' <param name="totalRows">Total number of rows.</param>
		''' <param name="isVirtualDataSource">Boolean to check whether it is virtual table or not.</param>
		''' <remarks></remarks>
		Public Sub ParseData(ByVal values As List(Of System.Collections.Generic.KeyValuePair(Of String, String)), 
							ByRef requestedCols As SqlBuilderColumnSelection, 
							ByRef workingSelCols As SqlBuilderColumnSelection, ByRef distinctSelCols As SqlBuilderColumnSelection, ByRef join As BaseFilter, 
							ByRef finalFilter As BaseFilter, ByRef groupBy As GroupBy, ByRef orderBy As OrderBy, ByRef startIndex As Integer, 
							ByRef pageSize As Integer, ByRef totalRows As Integer, ByRef isVirtualDataSource As Boolean, 
							ByRef IsGetColumnValues As Boolean, ByRef disableStoredProcedure As Boolean)
			For Each value As KeyValuePair(Of String, String) In values
				Select Case value.Key
					Case "requestedSelection"
						requestedCols = BaseClasses.Data.SqlBuilderColumnSelection.DeSerializeFromXml(value.Value)
					Case "workingSelection"
						workingSelCols = BaseClasses.Data.SqlBuilderColumnSelection.DeSerializeFromXml(value.Value)
					Case "distinctSelection"
						distinctSelCols = BaseClasses.Data.SqlBuilderColumnSelection.DeSerializeFromXml(value.Value)
					Case "join"
						If (Not String.IsNullOrEmpty(value.Value)) Then
							join = BaseClasses.Data.BaseFilter.DeSerializeFromXml(value.Value)
						End If
					Case "filter"
						If (Not String.IsNullOrEmpty(value.Value)) Then
							finalFilter = BaseClasses.Data.BaseFilter.DeSerializeFromXml(value.Value)
						End If
					Case "groupBy"
						If (Not String.IsNullOrEmpty(value.Value)) Then
							groupBy = BaseClasses.Data.GroupBy.DeSerializeFromXml(value.Value)
						End If
					Case "OrderBy"
						If (Not String.IsNullOrEmpty(value.Value)) Then
							orderBy = BaseClasses.Data.OrderBy.DeSerializeFromXml(value.Value)
						End If
					Case "GeoOrderBy"
						Dim GeoOrderBy As BaseClasses.Data.GeoOrderBy = Nothing
						If (Not String.IsNullOrEmpty(value.Value)) Then
							orderBy = BaseClasses.Data.GeoOrderBy.DeSerializeFromXml(value.Value)
						End If
					Case "startIndex"
						startIndex = System.Convert.ToInt32(value.Value)
					Case "pageSize"
						pageSize = System.Convert.ToInt32(value.Value)
					Case "totalRows"
						totalRows = System.Convert.ToInt32(value.Value)
					Case "isVirtualDataSource"
						isVirtualDataSource = System.Convert.ToBoolean(value.Value)
					Case "IsGetColumnValues"
						IsGetColumnValues = System.Convert.ToBoolean(value.Value)
					Case "DisableStoredProcedure"
						disableStoredProcedure = System.Convert.ToBoolean(value.Value)
				End Select
			Next
		End Sub							

		Public Sub ParseData(ByVal values As List(Of System.Collections.Generic.KeyValuePair(Of String, String)), ByRef selectCols As SqlBuilderColumnSelection, 
							ByRef join As BaseFilter, ByRef finalFilter As BaseFilter)
			For Each value As KeyValuePair(Of String, String) In values
				Select Case value.Key
					Case "distinctSelection"						
						selectCols = BaseClasses.Data.SqlBuilderColumnSelection.DeSerializeFromXml(value.Value)						
					Case "join"
						If (Not String.IsNullOrEmpty(value.Value)) Then
							join = BaseClasses.Data.BaseFilter.DeSerializeFromXml(value.Value)
						End If	
					Case "filter"
						If (Not String.IsNullOrEmpty(value.Value)) Then
							finalFilter = BaseClasses.Data.BaseFilter.DeSerializeFromXml(value.Value)
						End If
				End Select
			Next
		End Sub							
		#End Region

		#Region "Parse Data"
		Public Sub ParseData(ByVal values As List(Of System.Collections.Generic.KeyValuePair(Of String, String)), ByRef pkValue As BaseClasses.Data.KeyValue)
			For Each value As KeyValuePair(Of String, String) In values
				Select Case value.Key
					Case "id"
						pkValue = KeyValue.XmlToKey(value.Value)															
				End Select
			Next
		End Sub							
		#End Region

		#Region "Get Correct Type Name"
		''' <summary>
		''' This func is used to get  correct type based on the
		''' application name passed. These kinds of changes in the type name
		''' is needed when a code duplication is required
		''' </summary>
		''' <param name="typeName">The name of type.</param>
		''' <returns>Returns the adjusted/corrected name of type acc. to the app.</returns>
		''' <remarks></remarks>
		Public Function GetCorrectTypeName(ByVal typeName As String) As String
				If(String.IsNullOrEmpty(typeName)) Then
					Return typeName
				End If

				Dim appNamespace As String = Configuration.ApplicationSettings.Current.GetAppSetting(Configuration.ApplicationSettings.ConfigurationKey.ApplicationNamespace)
				Dim appName As String = Configuration.ApplicationSettings.Current.GetAppSetting(Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)

				Dim firstName As String = String.Empty
				Dim secondName As String = String.Empty

				' This essentially replaces only the leading text before the assembly name, not the text inside the actual class nor the AppCode part (in case it is a class inside a App_Code)
				ParseNamespace(typeName, firstName, secondName)

				If(firstName <> secondName) Then
					If (Not String.IsNullOrEmpty(firstName)) Then
						typeName = typeName.Replace(firstName, appNamespace)	' Use the app's namespace, e.g. Northwind
					End If

					If (Not String.IsNullOrEmpty(secondName) AndAlso Not secondName.Equals("App_Code")) Then
						typeName = typeName.Replace(secondName, appName)	' Use the app's name, e.g. Northwind
					End If
				ElseIf(firstName = secondName) Then
					' Total Overkill the following code attempts to solve the case when the CodeGen Pro core and
					' App Code are found in the same assembly as in the old web site project setup.  With the new web
					' site project setup, only the case shown in the if block above occurs.
					Dim index As Integer = IndexOfSecond(typeName, secondName)
					If (index = -1) Then
						typeName = typeName.Replace(firstName, appNamespace)
					Else
						Dim prefix As String = typeName.Substring(0, index).Replace(firstName, appNamespace)
						Dim code As String = typeName.Substring(index, secondName.Length).Replace(secondName, appName)
						Dim rest As String = typeName.Substring(index + secondName.Length, (typeName.Length - (index + secondName.Length)))
						typeName = prefix & code & rest
					End If
				End If

				Return typeName
		End Function
		#End Region

		#Region "Get Correct Type Name Alternate"
		''' <summary>
		''' This func is used to get  correct type based on the
		''' application name passed. These kinds of changes in the type name
		''' is needed when a code duplication is required
		''' </summary>
		''' <param name="typeName">The name of type.</param>
		''' <returns>Returns the adjusted/corrected name of type acc. to the app.</returns>
		''' <remarks></remarks>
		Public Function GetCorrectTypeNameAlternate(ByVal typeName As String) As String
				If(String.IsNullOrEmpty(typeName)) Then
					Return typeName
				End If

				Dim appNamespace As String = Configuration.ApplicationSettings.Current.GetAppSetting(Configuration.ApplicationSettings.ConfigurationKey.ApplicationNamespace)
				Dim appName As String = Configuration.ApplicationSettings.Current.GetAppSetting(Configuration.ApplicationSettings.ConfigurationKey.ApplicationName)


				' This essentially replaces only the leading text before the assembly name, not the text inside the actual class nor the AppCode part (in case it is a class inside a App_Code)
				Dim firstName As String = String.Empty
				Dim secondName As String = String.Empty
				ParseNamespace(typeName, firstName, secondName)


				' Total Overkill... the following code attempts to solve the case when the CodeGen Pro core and
				' App Code are found in the same assembly as in the old web site project setup.
				Dim index As Integer = IndexOfSecond(typeName, secondName)
				If (index = -1) Then
					Dim arr() As String = typeName.Split(","c)
					typeName = typeName.Replace(arr(1), appName & ".Business")
				Else
					Dim prefix As String = typeName.Substring(0, index).Replace(firstName, appNamespace)
					Dim code As String = typeName.Substring(index, secondName.Length).Replace(secondName, "App_Code")
					Dim rest As String = typeName.Substring(index + secondName.Length, (typeName.Length - (index + secondName.Length)))
					typeName = prefix & code & rest

				End If
				
			Return typeName
		End Function

		Public Sub ParseNamespace(ByVal typeName As String, ByRef namspace As String, ByRef appName As String)
			If(String.IsNullOrEmpty(typeName)) Then
					Return
			End If

			'Find the namespace without looping through the entire class name string as it may be quite long
			Dim dotCounter As Integer = 0
			Dim arr() As String = typeName.Split(","c)
			typeName = arr(0)

			For index As Integer = typeName.Length-1 To 0 step -1
				If (typeName(index) = ".") Then
					dotCounter = dotCounter + 1
				End If

				If (dotCounter = 2) Then
					namspace = typeName.Substring(0, index).Trim
					Exit For
				End If
			Next

			If(arr.Length > 1) Then
				appName = arr(1).Split("."c)(0).Trim
			End If
		End Sub

		''' <summary>
		''' Search for second occurance of a tofind in a theString. Use this for a case
		''' In a string, where the namespace (1st occurance on the string) is same as the assembly name (2nd occurance)
		''' </summary>
		''' <param name="theString"></param>
		''' <param name="tofind"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function IndexOfSecond(ByVal theString As String, ByRef tofind As String) As Integer
				Dim index As Integer = theString.IndexOf(tofind)
				If(index = -1) Then
					Return -1
				Else
					return theString.IndexOf(tofind, index + 1)
				End If
			End Function
		#End Region
		
		#Region "GetFormulaFieldList"
		Public Function GetFormulaFieldList(ByVal formula As String, ByVal tableDefinition As BaseClasses.Data.TableDefinition) As BaseColumn()
			Dim positionList as New Global.System.Collections.Generic.SortedList(Of Integer, BaseColumn)
			Dim fieldList as New Global.System.Collections.Generic.SortedList(Of String, BaseColumn)

			For Each col As BaseColumn In tableDefinition.ColumnList
				fieldList.Add(col.CodeName,col)
			Next
			Dim orderList As new Global.System.Collections.Generic.List(Of BaseColumn)
			orderList.AddRange(fieldList.Values)
			orderList.Reverse

			For Each col As BaseColumn In orderList
				Dim n As Integer = formula.IndexOf(col.CodeName)
                If formula.IndexOf(col.CodeName) >= 0 AndAlso Not positionList.ContainsKey(n) Then
                	positionList.Add(n, col)
                End If
			Next

			Dim linkedColumns As New Global.System.Collections.Generic.List(Of BaseColumn)

			linkedColumns.AddRange(positionList.Values)

			Return linkedColumns.ToArray()
		End Function	
		#End Region
	End Module
End Namespace
