#Region "Namespaces"

Imports System.Globalization
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.IO
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.DesignerUI.TelescopeShared

#End Region

Namespace DesignerUI

Partial Friend Class codeTelescopeUserControl
    Inherits System.Windows.Forms.UserControl

#Region "Member Variables"


    'get access to component definition

#End Region

#Region "Methods"

#Region "Class Level - Code Generator-Delete Method"

    Private Sub miDeleteCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miDeleteCode.Click
        ' Nothing is read or changed unless this returns True.
        If Not Me.Telescope.AskToBuildCode(True) Then
            Return
        End If

        Dim cdf As ComponentDefinition = PagePropertiesPageUtils.GetComponentDefinition(Me.Telescope.Settings.Filepath)


        'get the owner file that we want.
        Dim classname As String
        Dim methodName As String
        Dim customization As Boolean
        Dim returnValue As Boolean
        Dim strCodeBehindPath As String

        Dim node As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
        Dim parentClassNode As TelescopeTreeNode = Nothing
        parentClassNode = TelescopeSettings.GetParentClassNode(node)

        ' Without an owning class node there is no class to look the method up in, so nothing is
        ' changed.
        If IsNothing(parentClassNode) Then
            'This is only possible if dynamic code on generated page class.
            Exit Sub
        End If

        ' This flag only chooses which code file path is resolved on the next lines; it is reset
        ' further down and takes a new meaning there.
        customization = Me.Telescope.Settings.CheckIfPageClassCustomization(node)

        Dim parser As CodeParser

        strCodeBehindPath = ""
        If Not IsNothing(TreeView1.SelectedNode) Then
            strCodeBehindPath = Me.Telescope.Settings.GetCodePathForFile(Me.Telescope.Settings.Filepath, CType(TreeView1.SelectedNode, TelescopeTreeNode), customization)
        End If

        classname = ""
        methodName = ""
        Dim currentClassname As String = ""


        currentClassname = parentClassNode.Text

        ' obtain current information about method
        ' to be edited (if this is an existing method)
        If Not IsNothing(TreeView1.SelectedNode) Then
            ' The type name is upper-cased so that the "EVENT" substring test below does not
            ' depend on the enum's casing.
            Dim type As String = node.Type.ToString.ToUpper(CultureInfo.InvariantCulture)

            If node.Type = NodeTypes.DynamicEventPage OrElse _
               node.Type = NodeTypes.DynamicEventRC OrElse _
               node.Type = NodeTypes.DynamicEventTC OrElse _
               node.Type = NodeTypes.DynamicOverridePage OrElse _
               node.Type = NodeTypes.DynamicOverrideRC OrElse _
               node.Type = NodeTypes.DynamicOverrideTC Then
                ' load method name from code on heap
                methodName = GetMethodName(node.Value)
                ' The placeholder is found case-insensitively and replaced with the node's
                ' AdditionalInfo. For example, "Page_${ControlName}_Click" with AdditionalInfo
                ' "Save" finds the placeholder at index 5 and removes its 14 characters, giving
                ' "Page__Click". Inserting at index 5 then gives "Page_Save_Click".
                Dim index As Integer = BaseClasses.Utils.StringUtils.InvariantUCase(methodName).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(parameterizedControlName))
                If index >= 0 Then
                    ' If AdditionalInfo is Nothing the placeholder stays in the name. It can still
                    ' be replaced further down when parameter substitution is required.
                    If Not IsNothing(node.AdditionalInfo) Then
                        methodName = methodName.Remove(index, BaseClasses.Utils.StringUtils.InvariantUCase(parameterizedControlName).Length)
                        methodName = methodName.Insert(index, CType(node.AdditionalInfo, String))
                    End If
                End If
            ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(type).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("EVENT")) >= 0 Then
                methodName = GetMethodName(node.Value)
            Else
                ' Either Dialog Box or Locator.
                methodName = node.Text
            End If
        End If

        parser = CodeManager.GetParsedFile(strCodeBehindPath, True)
        Dim parameterSubsitutionRequired As Boolean = False
        parameterSubsitutionRequired = IsParameterSubstitutionRequired()

        ' From here on, customization means the class name was taken from the code-behind file
        ' rather than from the tree node.
        customization = False
        If IsInsertEditDeleteCommentValidForSelectedType() Then
            If parameterSubsitutionRequired Then
                Dim cbfFile As String = Me.Telescope.Settings.CodeBehindFilename
                Dim codeBehindPath As String = ""
                ' determine file
                If Not IsNothing(TreeView1.SelectedNode) Then
                    ' This path is always resolved as non-customization (False), whatever the
                    ' earlier flag was, so the class lookup uses the generated file.
                    codeBehindPath = Me.Telescope.Settings.GetCodePathForFile(Me.Telescope.Settings.Filepath, CType(TreeView1.SelectedNode, TelescopeTreeNode), False)
                End If
                classname = GetClassName(parentClassNode.Text, codeBehindPath)
                ' When no class is found, the code-behind file name up to its first dot is used.
                ' For example, "Orders.aspx.vb" gives "Orders".
                If classname = "" Then
                    classname = cbfFile.Substring(0, cbfFile.IndexOf("."))
                End If

                customization = True
            End If

            If Not customization Then
                ' use current name of selected page/class control
                ' to maintain case (of class name)
                If Me.Telescope.Settings.Layer = TelescopeLevels.Layers_DatabaseLayer Then
                    classname = parentClassNode.Text
                Else
                    classname = parentClassNode.Value
                End If
            End If

            If parameterSubsitutionRequired Then
                ' substitute parameterization string with selected (and user typed)
                ' class name
                If methodName.IndexOf(parameterizedControlName) >= 0 Then
                    methodName = methodName.Replace(parameterizedControlName, parentClassNode.Text)
                End If
            End If

            ' Button2 makes No the default, so pressing Enter does not delete.
            If DialogResult.Yes = MessageBox.Show("Delete the code for " & methodName & " in " & strCodeBehindPath & "?", "Confirm Method Deletion", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) Then
                returnValue = False


                ' The C# path removes generated blocks described in the XML. Any other language
                ' removes the handler together with its EventHookup_ method.
                If Me.Telescope.Settings.GetLanguageSelected() = csTagNameInXMLFiles Then
                    If Not parameterSubsitutionRequired Then
                        ' --
                        ' Use <POST_handler> code when the code is from (block or trigger)
                        ' xml file.
                        '
                        returnValue = parser.DeleteMethod(classname, methodName, False, True, True, True)

                    Else

                        '
                        ' The parameter substitution is required.
                        '
                        Dim compositorName As String
                        Dim tableType As String
                        Dim generatedCode As String

                        ' tableType becomes "ImageButton" only when the compositor exists and its
                        ' Type attribute matches case-insensitively. Otherwise it stays empty and
                        ' the default XML code is used.
                        compositorName = GetCompositorName(node)
                        'imagebutton
                        tableType = ""
                        If Not IsNothing(cdf) AndAlso cdf.IsCompositorExisting(compositorName) Then
                            Dim compositor As ComponentAttributeGroup
                            compositor = cdf.GetCompositor(compositorName, False)
                            If compositor.IsAttributePresent("Type") Then
                                Dim controlType As String = compositor.GetAttribute("Type", Nothing)
                                If BaseClasses.Utils.StringUtils.InvariantUCase(controlType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("ImageButton")) Then
                                    tableType = "ImageButton"
                                End If
                            End If
                        End If

                        Dim parentDataSourceValue As String = ""
                        parentDataSourceValue = Me.Telescope.Settings.TreeSelectionValue

                        'imagebutton
                        generatedCode = GetCodeFromXML(parentDataSourceValue, tableType)

                        Dim subPhrase As String = String.Empty
                        Dim remainingPhrase As String() = Nothing
                        Dim typeCodeBlock As String = ""
                        Dim typeCodeUpdation As String = ""

                        ' '
                        ' Note: In the client script code-blocks, the general type of order is
                        '           Declaration; Construction; Update (If any);
                        '       The cut off point of delete of a client script block will
                        '       be from its beginning upto and including its declaration
                        '       construction and update. Since they appear together.
                        ' '

                        'current method modification.
                        generatedCode = generatedCode.Replace(parameterizedControlName, parentClassNode.Text)


                        ' The template is cut at every '}'. For example, "A{x}B{y}" splits into
                        ' "A{x", "B{y" and "". Only the first two pieces are used: the declaration
                        ' and then the construction.
                        If generatedCode <> "" Then
                            remainingPhrase = generatedCode.Split(CChar("}"))
                            If Not IsNothing(remainingPhrase) Then
                                typeCodeBlock = remainingPhrase(0)   'Declaration of variables
                                typeCodeUpdation = remainingPhrase(1)   'Construction & updation of the variables
                            End If
                        End If

                        Dim outFileName As String
                        If typeCodeBlock <> "" Then
                            ' For the selected control parameterize the end code input.
                            typeCodeBlock = typeCodeBlock.Replace(parameterizedControlName, parentClassNode.Text)
                            ' The method named in the declaration block is deleted first. The
                            ' selected method is deleted only if that succeeds. If the second
                            ' deletion fails, the first one is not restored.
                            outFileName = GetMethodName(typeCodeBlock, Nothing)
                            If parser.DeleteMethod(classname, outFileName, False, True, True, True) Then
                                returnValue = parser.DeleteMethod(classname, methodName, False, True, True, True)
                            End If
                        End If
                    End If

                Else
                    '
                    ' Use <event code> from code on heap
                    ' and <setup> from method EventHookup_<event name>
                    '
                    Dim eventHookupDeleted As Boolean = False
                    ' methodDeleted starts as True so that a handler with no EventHookup_ method
                    ' is still deleted. If a hookup exists but cannot be deleted, the handler is
                    ' kept so the two are not split.
                    Dim methodDeleted As Boolean = True
                    If parser.IsMethodDefined(classname, "EventHookup_" & methodName) Then
                        eventHookupDeleted = True
                        methodDeleted = parser.DeleteMethod(classname, "EventHookup_" & methodName, False, True, True, True)
                    End If
                    If eventHookupDeleted And methodDeleted Then
                        returnValue = parser.DeleteMethod(classname, methodName, False, True, True, True)
                    ElseIf Not eventHookupDeleted Then
                        'If method is deleted but no eventHookP then configure to delete only Event code
                        returnValue = parser.DeleteMethod(classname, methodName, False, True, True, True)
                    Else
                        returnValue = False
                    End If
                End If

                ' The whole properties tab is refreshed, not just the affected page.
                If returnValue Then
                    ' Also we will do a too good refresh for the entire page.
                    ' Having trouble just refreshing the page properties.
                    MainForm.Instance.objPagePropertiesTabControl.RefreshContents(True, False)

                    ' EditedFilePath is set before RefreshCodeTelescope, so the refresh sees the
                    ' file that was just changed.
                    EditedFilePath = strCodeBehindPath
                    RefreshCodeTelescope()
                Else
                    MessageBox.Show("Unable to delete.", "Unable to delete", MessageBoxButtons.OK)
                End If

                ' State is reloaded from the files after any confirmed attempt, whether or not it
                ' succeeded.
                MainForm.Instance.CurrentStateManager.RetrieveStateFromFiles(False, True)

            End If
        End If
    End Sub
#End Region

#Region "Class Level - Code Generator-CommentOutMethod"

    ''' <summary>
    ''' This mirrors the delete handler with three differences. There is no confirmation prompt. The
    ''' class lookup uses strCodeBehindPath as resolved earlier. The template comes from
    ''' GetConstructorCodeFromXML. No state reload from files follows.
    ''' </summary>
    Private Sub miCommentOutCode_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCommentOutCode.Click
        If Not Me.Telescope.AskToBuildCode(True) Then
            Return
        End If

        Dim cdf As ComponentDefinition = PagePropertiesPageUtils.GetComponentDefinition(Me.Telescope.Settings.Filepath)


        'get the owner file that we want.
        Dim classname As String
        Dim methodName As String
        Dim customization As Boolean
        Dim returnValue As Boolean
        Dim strCodeBehindPath As String

        Dim node As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
        Dim parentClassNode As TelescopeTreeNode = Nothing
        parentClassNode = TelescopeSettings.GetParentClassNode(node)

        If IsNothing(parentClassNode) Then
            'This is only possible if dynamic code on generated page class.
            Exit Sub
        End If

        customization = Me.Telescope.Settings.CheckIfPageClassCustomization(node)

        Dim parser As CodeParser


        strCodeBehindPath = ""
        If Not IsNothing(TreeView1.SelectedNode) Then
            strCodeBehindPath = Me.Telescope.Settings.GetCodePathForFile(Me.Telescope.Settings.Filepath, CType(TreeView1.SelectedNode, TelescopeTreeNode), customization)
        End If
        classname = ""
        methodName = ""
        Dim currentClassname As String = ""


        currentClassname = parentClassNode.Text

        ' obtain current information about method
        ' to be edited (if this is an existing method)
        If Not IsNothing(TreeView1.SelectedNode) Then
            Dim type As String = node.Type.ToString.ToUpper(CultureInfo.InvariantCulture)

            If node.Type = NodeTypes.DynamicEventPage OrElse _
               node.Type = NodeTypes.DynamicEventRC OrElse _
               node.Type = NodeTypes.DynamicEventTC OrElse _
               node.Type = NodeTypes.DynamicOverridePage OrElse _
               node.Type = NodeTypes.DynamicOverrideRC OrElse _
               node.Type = NodeTypes.DynamicOverrideTC Then
                ' load method name from code on heap
                methodName = GetMethodName(node.Value)
                Dim index As Integer = BaseClasses.Utils.StringUtils.InvariantUCase(methodName).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase(parameterizedControlName))

                If index >= 0 Then
                    If Not IsNothing(node.AdditionalInfo) Then
                        methodName = methodName.Remove(index, BaseClasses.Utils.StringUtils.InvariantUCase(parameterizedControlName).Length)
                        methodName = methodName.Insert(index, CType(node.AdditionalInfo, String))
                    End If

                End If

            ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(type).IndexOf(BaseClasses.Utils.StringUtils.InvariantUCase("EVENT")) >= 0 Then
                methodName = GetMethodName(node.Value)
            Else
                ' Either Dialog Box or Locator.
                methodName = node.Text
            End If
        End If
        parser = CodeManager.GetParsedFile(strCodeBehindPath, True)

        Dim parameterSubsitutionRequired As Boolean = False
        parameterSubsitutionRequired = IsParameterSubstitutionRequired()



        customization = False
        If IsInsertEditDeleteCommentValidForSelectedType() Then


            If parameterSubsitutionRequired Then
                ' determine file
                Dim cbfFile As String = Me.Telescope.Settings.CodeBehindFilename
                ' strCodeBehindPath was resolved with the page-class customization flag, unlike
                ' the delete handler, which resolves a separate path with False.
                classname = GetClassName(parentClassNode.Text, strCodeBehindPath)
                If classname = "" Then
                    classname = cbfFile.Substring(0, cbfFile.IndexOf("."))
                End If

                customization = True
            End If

            If Not customization Then
                ' use current name of selected page/class control
                ' to maintain case (of class name)

                If Me.Telescope.Settings.Layer = TelescopeLevels.Layers_DatabaseLayer Then
                    classname = parentClassNode.Text
                Else
                    classname = parentClassNode.Value
                End If
            End If
            If parameterSubsitutionRequired Then
                ' substitute parameterization string with selected (and user typed)
                ' class name
                If methodName.IndexOf(parameterizedControlName) >= 0 Then
                    methodName = methodName.Replace(parameterizedControlName, parentClassNode.Text)
                End If
            End If

            ' returnValue stays False unless one of the branches below reports success, so an
            ' unmatched case shows the failure message.
            returnValue = False


            If Me.Telescope.Settings.GetLanguageSelected() = csTagNameInXMLFiles Then
                If Not parameterSubsitutionRequired Then
                    ' --
                    ' Use <POST_handler> code when the code is from (block or trigger)
                    ' xml file.
                    '
                    returnValue = parser.CommentOutMethod(classname, methodName, False, True, True, True)

                Else

                    '
                    ' The parameter substitution is required.
                    '
                    Dim compositorName As String
                    Dim tableType As String
                    Dim generatedCode As String

                    compositorName = GetCompositorName(node)
                    'imagebutton
                    tableType = ""
                    ' This selects the ImageButton template only when the compositor's Type
                    ' attribute matches case-insensitively.
                    If Not IsNothing(cdf) AndAlso cdf.IsCompositorExisting(compositorName) Then
                        Dim compositor As ComponentAttributeGroup
                        compositor = cdf.GetCompositor(compositorName, False)
                        If compositor.IsAttributePresent("Type") Then
                            Dim controlType As String = compositor.GetAttribute("Type", Nothing)
                            If BaseClasses.Utils.StringUtils.InvariantUCase(controlType).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("ImageButton")) Then
                                tableType = "ImageButton"
                            End If
                        End If
                    End If

                    Dim parentDataSourceValue As String = ""
                    parentDataSourceValue = Me.Telescope.Settings.TreeSelectionValue

                    'imagebutton
                    generatedCode = GetConstructorCodeFromXML(parentDataSourceValue, tableType)

                    Dim subPhrase As String = String.Empty
                    Dim remainingPhrase As String() = Nothing
                    Dim typeCodeBlock As String = ""
                    Dim typeCodeUpdation As String = ""

                    '
                    ' Note: In the client script code-blocks, the general type of order is
                    '           Declaration; Construction; Update (If any);
                    '       The cut off point of delete of a client script block will
                    '       be from its beginning upto and including its declaration
                    '       construction and update. Since they appear together.
                    '

                    'current method modification.
                    generatedCode = generatedCode.Replace(parameterizedControlName, parentClassNode.Text)


                    If generatedCode <> "" Then
                        ' Same split as in delete: the first piece is the declaration and the
                        ' second is the construction.
                        remainingPhrase = generatedCode.Split(CChar("}"))
                        If Not IsNothing(remainingPhrase) Then
                            typeCodeBlock = remainingPhrase(0)   'Declaration of variables
                            typeCodeUpdation = remainingPhrase(1)   'Construction & updation of the variables
                        End If
                    End If

                    Dim outFileName As String
                    If typeCodeBlock <> "" Then
                        ' For the selected control parameterize the end code input.
                        typeCodeBlock = typeCodeBlock.Replace(parameterizedControlName, parentClassNode.Text)
                        outFileName = GetMethodName(typeCodeBlock, Nothing)
                        ' The selected method is commented out only after the declaration block's
                        ' method has been commented out. A later failure leaves the first change
                        ' in place.
                        If parser.CommentOutMethod(classname, outFileName, False, True, True, True) Then
                            returnValue = parser.CommentOutMethod(classname, methodName, False, True, True, True)
                        End If
                    End If
                End If

            Else
                '
                ' Use <event code> from code on heap
                ' and <setup> from method EventHookup_<event name>
                '
                Dim eventHookupDeleted As Boolean = False
                ' As in delete, a hookup that exists but cannot be commented out leaves the
                ' handler untouched.
                Dim methodDeleted As Boolean = True
                If parser.IsMethodDefined(classname, "EventHookup_" & methodName) Then
                    eventHookupDeleted = True
                    methodDeleted = parser.CommentOutMethod(classname, "EventHookup_" & methodName, False, True, True, True)
                End If

                If eventHookupDeleted And methodDeleted Then
                    returnValue = parser.CommentOutMethod(classname, methodName, False, True, True, True)
                ElseIf Not eventHookupDeleted Then
                    'If method is deleted but no eventHookP then configure to delete only Event code
                    returnValue = parser.CommentOutMethod(classname, methodName, False, True, True, True)
                Else
                    returnValue = False
                End If

            End If


            If returnValue Then
                ' Also we will do a too aggressive refresh for the entire page.
                ' Having trouble just refreshing the page properties.
                MainForm.Instance.objPagePropertiesTabControl.RefreshContents(True, False)
                EditedFilePath = strCodeBehindPath
                RefreshCodeTelescope()
            Else
                MessageBox.Show("Unable to comment out.", "Unable to comment out", MessageBoxButtons.OK)
            End If
        End If
    End Sub
#End Region

#Region "Class Level - PagePropertyLaunching"

    Private Sub miPageProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miPageProperties.Click
        Dim controlName As String = Nothing
        Dim lobDefinitionPath As String = Me.Telescope.Settings.LayoutFilepath
        Dim node As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)

        ' The property sheet needs the layout file, so it is checked before any node handling.
        If Not File.Exists(lobDefinitionPath) Then
            MessageBox.Show("Unable to access properties.", "Unable to access properties.", MessageBoxButtons.OK)
            Exit Sub
        End If

        ' See if a control was selected.
        If Not IsNothing(TreeView1.SelectedNode) Then
            ' Get the control name.
            Dim parentNode As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
            Dim tmpNodeType As String = parentNode.Type.ToString.ToUpper(CultureInfo.InvariantCulture)
            ' TableRecordControl must be tested before RecordControl, because every name ending in
            ' TableRecordControl also ends in RecordControl. For example,
            ' "OrdersTableRecordControl" becomes "OrdersTable", "OrdersTableControl" becomes
            ' "OrdersTable", and "OrdersRecordControl" becomes "OrdersRecord".
            If tmpNodeType.EndsWith("CONTROL") Then
                controlName = parentNode.Text
                ' If this is a special table control then strip the control type from the control name.
                If controlName.EndsWith("TableRecordControl") Then
                    controlName = controlName.Replace("RecordControl", "")
                ElseIf controlName.EndsWith("TableControl") Then
                    controlName = controlName.Replace("Control", "")
                ElseIf controlName.EndsWith("RecordControl") Then
                    controlName = controlName.Replace("Control", "")
                End If

            Else
                ' Only these node types pass their text. Any other type leaves controlName as
                ' Nothing, so the sheet opens without a control.
                If tmpNodeType = "FIELDVALUE" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "BUTTON" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "LABELS" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "HEADER" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "FOOTER" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "MENU" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "HTML" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "IMAGE" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "TABLE" Then
                    controlName = parentNode.Text
                ElseIf tmpNodeType = "RECORD" Then
                    controlName = parentNode.Text
                End If
            End If
        End If

        '
        '   Invoking property sheet.
        '
        Dim propertySheet As New BindingWizard()

        ' Open the property sheet to the basic properties page.
        If propertySheet.Open(lobDefinitionPath, controlName, 2, BindingWizard.BindingMode.DefaultMode, BindingWizard.StartingTab.ControlType, False) = Windows.Forms.DialogResult.OK Then
            ' The tree is rebuilt only when the sheet closes with OK.
            RefreshCodeTelescope()
            TreeView1.Focus()
        End If
    End Sub

#End Region

#Region "Find and Select The Specified Node"
    ' Find the code telescope node containg the specified text and select it.
    Friend Sub SelectThisNode(ByVal node As TelescopeTreeNode, ByVal nodeText As String)
        Dim foundNode As TelescopeTreeNode = FindNodeByText(node, nodeText)
        foundNode.TreeView.SelectedNode = foundNode
    End Sub

    ' Find the code telescope node containg the specified text and return it.
    Friend Function FindNodeByText(ByVal node As TelescopeTreeNode, ByVal nodeText As String) As TelescopeTreeNode
        If IsNothing(node) Then
            Return Nothing
        End If

        If node.Text = nodeText Then
            Return node
        End If

        Dim tmpNode As TelescopeTreeNode
        ' Each child subtree is searched in order, and the search stops at the first match.
        For Each tmpNode In node.Nodes
            Dim foundNode As TelescopeTreeNode = Lense.FindNodeByText(tmpNode, nodeText)
            If Not IsNothing(foundNode) Then
                Return foundNode
            End If
        Next
        Return Nothing
    End Function
#End Region

#Region "Customization Launching"

    'note: these private functions were moved from
    'custom wizard dialog and made public or changed
    'to be part of main menu handler

    Private Sub miCodeCustomization_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miCodeCustomization.Click
        ' if save is not done then don not invoke the property sheet.
        If Not FileMenuHandler.Save() Then Exit Sub

        ' Saving comes first: if the save fails, the wizard is never offered, and AskToBuildCode
        ' is not reached.
        If Not Me.Telescope.AskToBuildCode(True) Then
            Return
        End If

        Dim mainWin As MainForm = MainForm.Instance
        Dim filename As String

        filename = Me.Telescope.Settings.CBFFilepath

        ' Without a CBF file, the main menu's wizard item is clicked instead, but only when that
        ' item is both enabled and visible.
        If filename <> "" AndAlso File.Exists(filename) Then
            Dim cdf As ComponentDefinition = PagePropertiesPageUtils.GetComponentDefinition(filename)

            ' If no component definition can be loaded, nothing happens and no message is shown.
            If Not IsNothing(cdf) Then
                'based on selected node, determine the control name
                'between page and dialog click, pass that info to the property sheet

                Dim controlName As String = ""
                ' controlName is always passed empty. The selected node's text goes in pageName,
                ' and only for the node types listed below.
                Dim pageName As String = ""
                Dim typeString As String = ""

                ' See if a control was selected.
                If Not IsNothing(TreeView1.SelectedNode) Then
                    Dim parentNode As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
                    ' Get the control name. 
                    typeString = parentNode.Type.ToString.ToUpper(CultureInfo.InvariantCulture)

                    If typeString.EndsWith("CONTROL") Then
                        pageName = parentNode.Text
                    ElseIf typeString = "FIELDVALUE" Then
                        'field
                        pageName = parentNode.Text
                    ElseIf typeString = "BUTTON" Then
                        pageName = parentNode.Text
                    ElseIf typeString = "LABELS" Then
                        pageName = parentNode.Text
                    ElseIf typeString = "HEADER" Then
                        pageName = parentNode.Text
                    ElseIf typeString = "FOOTER" Then
                        pageName = parentNode.Text
                    ElseIf typeString = "MENU" Then
                        pageName = parentNode.Text
                    ElseIf typeString = "HTML" Then
                        pageName = parentNode.Text
                    ElseIf typeString = "IMAGE" Then
                        pageName = parentNode.Text
                    ElseIf typeString = "TABLE" Then
                        pageName = parentNode.Text
                    ElseIf typeString = "RECORD" Then
                        pageName = parentNode.Text
                    End If
                End If

                CustomizationWizardDialog.InvokeCodeCustomizationWizard(cdf, controlName, pageName)
            End If
        Else
            If mainWin.miCustomize_CodeCustomizationWizard.Enabled AndAlso _
                   mainWin.miCustomize_CodeCustomizationWizard.Visible = True Then
                mainWin.miCustomize_CodeCustomizationWizard.PerformClick()
            End If
        End If
    End Sub

#End Region

#Region "Mouse Down on the tree view control"
    ''' <summary>
    ''' Gets or sets the is tree view node selected. This property is used in pop up 
    ''' menu handler, to decide whether the menu is to be opened. This is 
    ''' to avoid the flickering of the menu
    ''' </summary>
    ''' <value>The is tree view node selected.</value>
    ''' <remarks></remarks>

    Friend Property IsTreeNodeSelected() As Boolean
        Get
            Return _isTreeNodeSelected
        End Get
        Set(ByVal Value As Boolean)
            _isTreeNodeSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' This method handles the mouse down event in treeview control
    ''' </summary>
    ''' <param name="sender">Object</param>
    ''' <param name="e">MouseEventArgs.</param>
    ''' <remarks></remarks>

    Private Sub Telescope_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown
        Try
            ' A right-click first selects the node under the pointer, so the context menu acts on
            ' that node rather than on the previous selection.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim node As TelescopeTreeNode = CType(TreeView1.GetNodeAt(e.X, e.Y), TelescopeTreeNode)
                If Not IsNothing(node) Then
                    TreeView1.SelectedNode = node
                    ' The settings selection is kept in step with the tree, because the handlers
                    ' above read TreeSelectionValue.
                    Me.Telescope.Settings.SetTreeSelection(node)
                    IsTreeNodeSelected = True
                End If

            End If

        Catch ex As System.Exception

        End Try

    End Sub
#End Region

#Region "Code Telescope Populate Minor Level"

    ' Get /Set the component definition for code telescope

    Friend Property ComponentDefinition() As ComponentDefinition
        Get
            ' The delete and comment-out handlers load their own component definition and do not
            ' read this field.
            Return _cbf
        End Get
        Set(ByVal Value As ComponentDefinition)
            _cbf = Value
        End Set
    End Property
#End Region

#Region "Code Telescope Update"

    Private Sub UpdateNodeSelection()
        Try
            ' The cursor is restored in Finally even if browser population throws. Focus returns
            ' to the tree only on a normal exit.
            Me.Cursor = Cursors.WaitCursor

            ' Populate code telescope browser 
            If Not IsNothing(TreeView1.SelectedNode) Then
                Dim parentNode As TelescopeTreeNode
                parentNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
                PopulateBrowserControl(AxWebBrowser1, parentNode)
            End If

            UpdateMenus()
        Finally
            Me.Cursor = Cursors.Default
        End Try

        TreeView1.Focus()
    End Sub

    ''' <summary>
    ''' This takes the node from the caller instead of the tree selection. It does not set the wait
    ''' cursor itself, but still resets it to the default.
    ''' </summary>
    Public Sub UpdateNodeSelection1(ByVal node1 As TelescopeTreeNode)
        Try
            Dim parentNode As TelescopeTreeNode = node1
            PopulateBrowserControl(AxWebBrowser1, parentNode)
            UpdateMenus()
        Finally
            ' Cursor set back to default.
            Me.Cursor = Cursors.Default
        End Try
        ' Set the focus to the navigation tree.
        TreeView1.Focus()
    End Sub
    Private Sub UpdateHeadingsOfTreeAndBrowserControl()
        ' lets reset all the labels first
        Me.lblBrowserControl.Text = ""
        Me.lblTreeView.Text = "Documentation"

        ' lets load the xml
        Dim node As TelescopeTreeNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
        Dim owner As TelescopeTreeNode
        Dim currentLayer As TelescopeLevels
        Dim magnificationDepth As Integer

        owner = TelescopeSettings.GetParentClassNode(node)

        If IsNothing(owner) Then
            ' This is only possible if dynamic code on generated page class.
            Exit Sub
        End If

        ' Determine the currentLayer
        currentLayer = Me.Telescope.Settings.Layer

        ' Determine the magnification depth (level zero, level one or level two)
        magnificationDepth = Me.Telescope.Settings.MagnificationDepth

        '' ******* XML CODE STARTS HERE ************************
        Dim doc As New XmlDocument()
        ' With no resolver, DTDs and external entities referenced by the file are not fetched.
        doc.XmlResolver = Nothing

        ' Load the XML file.
        doc.Load(codeTelescopeApplicationFolder & "\DesignerUI\CodeTelescope\XML\HeadingContents.xml")

        If IsNothing(doc) Then
            MessageBox.Show("Unable to open xml file.", "Unable to open Heading xml file.", MessageBoxButtons.OK)
            Exit Sub
        End If

        '
        ' Use an xpath query to get the nodes that match the xpath
        '
        Dim current As XmlNode
        ' For example, the presentation layer at depth 1 gives
        ' "/codeTelescope/presentation/levelOne".
        Dim xpathQuery As String = "/codeTelescope/"

        If currentLayer = TelescopeLevels.Layers_PresentationLayer Then
            xpathQuery = xpathQuery & "presentation/"
            If magnificationDepth = 0 Then
                xpathQuery = xpathQuery & "levelZero"
            ElseIf magnificationDepth = 1 Then
                xpathQuery = xpathQuery & "levelOne"
            ElseIf magnificationDepth = 2 Then
                xpathQuery = xpathQuery & "levelTwo"
            Else
                ' Any depth other than 0, 1 or 2 maps to levelThree for the presentation, business
                ' and data-access layers.
                xpathQuery = xpathQuery & "levelThree"
            End If

        ElseIf currentLayer = TelescopeLevels.Layers_BusinessLayer Then
            xpathQuery = xpathQuery & "business/"
            If magnificationDepth = 0 Then
                xpathQuery = xpathQuery & "levelZero"
            ElseIf magnificationDepth = 1 Then
                xpathQuery = xpathQuery & "levelOne"
            ElseIf magnificationDepth = 2 Then
                xpathQuery = xpathQuery & "levelTwo"
            Else
                xpathQuery = xpathQuery & "levelThree"
            End If

        ElseIf currentLayer = TelescopeLevels.Layers_DatabaseLayer Then
            xpathQuery = xpathQuery & "dataAccess/"
            If magnificationDepth = 0 Then
                xpathQuery = xpathQuery & "levelZero"
            ElseIf magnificationDepth = 1 Then
                xpathQuery = xpathQuery & "levelOne"
            ElseIf magnificationDepth = 2 Then
                xpathQuery = xpathQuery & "levelTwo"
            Else  ' magnification depth = 3
                xpathQuery = xpathQuery & "levelThree"
            End If

        Else
            ' The remaining layer has only two levels: depth 0 gives levelZero and any other depth
            ' gives levelOne.
            xpathQuery = xpathQuery & "sp/"
            If magnificationDepth = 0 Then
                xpathQuery = xpathQuery & "levelZero"
            Else
                xpathQuery = xpathQuery & "levelOne"
            End If
        End If

        current = doc.SelectSingleNode(xpathQuery)

        ' A missing element leaves the labels as reset above: "Documentation" and empty.
        If IsNothing(current) Then
            Exit Sub
        End If

        Dim items As XmlNodeList = current.ChildNodes

        Dim treeHeading As String = ""
        Dim browserHeading As String = ""


        ' Names are compared case-insensitively. If a heading appears more than once, the last one
        ' wins.
        For Each item As XmlNode In items

            'Not possible to have more than two child
            If item.Name.ToUpper(CultureInfo.InvariantCulture).Equals("TREEHEADING") Then
                treeHeading = item.InnerText
            ElseIf item.Name.ToUpper(CultureInfo.InvariantCulture).Equals("BROWSERHEADING") Then
                browserHeading = item.InnerText
            End If
        Next

        ' At presentation depth 2 the tree heading is the owner class name with "..." removed. For
        ' example, "OrdersTable..." becomes "OrdersTable".
        If (currentLayer = TelescopeLevels.Layers_PresentationLayer) AndAlso (magnificationDepth = 2) Then
            ' Replace the elippse in case it comes from the xml. These will be handled at a diff. level.
            Me.lblTreeView.Text = BaseClasses.Utils.StringUtils.InvariantReplace(owner.Text, "...", "")
        Else
            Me.lblTreeView.Text = treeHeading
        End If

        Me.lblBrowserControl.Text = browserHeading
        '' ******* XML CODE ENDS HERE ************************
    End Sub

    Private Sub UpdateAll()

        Try
            Me.Cursor = Cursors.WaitCursor
            UpdateHeadingsOfTreeAndBrowserControl()

            ' The browser is repopulated only when UpdateWebBrowser is set. Headings are refreshed
            ' regardless.
            If Not IsNothing(TreeView1.SelectedNode) AndAlso Me.Telescope.Settings.UpdateWebBrowser Then
                Dim parentNode As TelescopeTreeNode
                parentNode = CType(TreeView1.SelectedNode, TelescopeTreeNode)
                AxWebBrowser1.SuspendLayout()
                PopulateBrowserControl(AxWebBrowser1, parentNode)
            End If
        Finally
            ' Finally always clears the update flag and shows the tree again, even if a heading or
            ' browser update throws.
            AxWebBrowser1.ResumeLayout()
            _treeUpdateInProgress = False
            TreeView1.Visible = True

            ' Set the focus to the navigation tree.
            TreeView1.Focus()
            ' Cursor set back to default.
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    ' This routine is shared between Zoom in and Zoom Out
    Private Sub MagnificationChanged()
        Try
            ' The tree is hidden while it is rebuilt and _treeUpdateInProgress is held True for
            ' the duration of PopulateTree.
            TreeView1.Visible = False
            _treeUpdateInProgress = True
            ' Repopulate the tree at index
            Me.Telescope.PopulateTree(TreeView1, Nothing, NodeTypes.Invalid)
            _treeUpdateInProgress = False
            ' UpdateAll runs only after the flag is cleared, so it sees the finished tree.
            UpdateAll()
        Finally
            TreeView1.Visible = True
            ' Set the focus to the navigation tree.
            TreeView1.Focus()
        End Try

    End Sub

    Private Sub ZoomOut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The tree is rebuilt only when ZoomOut reports that the depth actually changed.
        If Me.Telescope.Settings.ZoomOut() Then
            MagnificationChanged()
        End If
    End Sub

    Private Sub ZoomIn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '
        ' Reset the flag because this tells the PopulateBrowserControl
        ' whether to display the create/popup the build code dialog.
        '
        Me.Telescope.Settings.BuildPromptDisplayed = False

        ' A selected node that still has children cannot be zoomed into, so the cannot-zoom action
        ' runs instead.
        If (Not IsNothing(TreeView1.SelectedNode)) AndAlso TreeView1.SelectedNode.Nodes.Count > 0 Then
            ActionForCannotZoomIn()
            Return
        End If

        If IsZoomInAllowed() Then
            ' If trying to Zoom In then the node selected at the current level is remembered.
            Me.Telescope.Settings.SetSelectedNodeAtThisLevel(Me.Telescope.Settings.MagnificationDepth, CType(TreeView1.SelectedNode, TelescopeTreeNode))
            If Me.Telescope.Settings.ZoomIn() Then
                MagnificationChanged()
            End If
        Else
            ActionForCannotZoomIn()
        End If
    End Sub
#End Region

#Region "Help Message Handling"

    ''' <summary>
    ''' Determines the type of the item. It can be either code or help.
    ''' </summary>
    ''' <param name="item">XmlNode.</param>
    ''' <returns>The type of the item find.</returns>
    ''' 
    Private Function DetermineTypeOfItem(ByVal item As XmlNode) As String
        ' The first child named exactly "type" (case-sensitive) is used. Nothing is returned if
        ' the item has no such child.
        Dim type As String = Nothing
        If (item.HasChildNodes) Then
            Dim currChild As XmlNode
            Dim children As XmlNodeList = item.ChildNodes
            For Each currChild In children
                If (currChild.Name.Equals("type")) Then
                    type = currChild.InnerText
                    Exit For
                End If
            Next
        End If
        Return type
    End Function

    ''' <summary>
    ''' Gets the help from the given item.
    ''' </summary>
    ''' <param name="item">XmlNode.</param>
    ''' <returns>help from the given item.</returns>
    ''' 
    Private Function GetHelpContentsInItem(ByVal item As XmlNode) As String
        ' The first child named exactly "help" (case-sensitive) is used. Nothing is returned if
        ' the item has no such child.
        Dim help As String = Nothing
        If (item.HasChildNodes) Then
            Dim currChild As XmlNode
            Dim children As XmlNodeList = item.ChildNodes
            For Each currChild In children
                If (currChild.Name.Equals("help")) Then
                    help = currChild.InnerText
                    Exit For
                End If
            Next
        End If
        Return help
    End Function
#End Region

#End Region

End Class

End Namespace
