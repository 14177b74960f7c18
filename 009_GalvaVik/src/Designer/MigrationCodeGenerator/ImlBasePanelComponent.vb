' Generates the ASP.NET user-control files of a panel from its layout XML and component
' definition: markup, a merged code-behind, a controls code file and an interface file.
' InitializeState treats a component without cdfAttributes as a page whose own layout is the
' panel, and otherwise as a placed control whose binding file is found from its Layout attribute.
' CreatePanelFiles clears the shared repeater names and runs CreateCodeBehind, which writes each
' file and then evicts its paths from the caches. ShouldRegenerate decides once per instance, from
' file ages and a date, and each creation step returns early when it says no.
#Region " Imports "

Imports System.Text
Imports System.Xml
Imports System.Reflection
Imports BaseClasses
Imports BaseClasses.Web
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports BaseClasses.Utils
Imports BaseClasses.Utils.ConversionUtils
Imports BaseClasses.Resources
Imports System.Globalization
Imports GalvaVik.Scripting.Utils
Imports GalvaVik.DesignerUI
Imports GalvaVik.DesignerUI.PageBuilder

#End Region

Namespace Designer.MigrationCodeGenerator

Friend Class ImlBasePanelComponent
	Inherits ImlComponent

#Region " Declarations "
    ''' <summary>
    ''' Shared by every instance and keyed by the upper-cased control name, so lookups ignore case
    ''' and the first spelling seen wins until the table is cleared; CreatePanelFiles clears it
    ''' before each panel is generated.
    ''' </summary>
    Private Shared UsedRepeaterNames As Hashtable = New Hashtable(10)

    Private _OldGenClasses As ArrayList = New ArrayList
    Private _prevMsg As String
    ''' <summary>
    ''' _ShouldGenerate holds the cached answer of ShouldRegenerate; _ShouldCheckForGenerate starts
    ''' True and is set False after the first evaluation, so the file-age checks run at most once
    ''' per instance.
    ''' </summary>
    Private _ShouldGenerate As Boolean = False
    Private _ShouldCheckForGenerate As Boolean = True
    ''' <summary>
    ''' At Date.MinValue the age comparison in ShouldRegenerate can never be true, because no date
    ''' is earlier than MinValue, so only missing files or the dependency check cause regeneration.
    ''' NumberOfPanelFilesToGenerate and CreatePanelFiles set it before ShouldRegenerate reads it.
    ''' </summary>
    Protected _RegenerateFilesOlderThan As Date = Date.MinValue
    ''' <summary>
    ''' For a page these hold the page's own definition and layout, moved over from the instance
    ''' fields in InitializeState. For a control the definition is loaded from its binding file, and
    ''' it stays unset when the Layout attribute points at an .ascx file.
    ''' </summary>
    Protected _PanelDefinition As Cdf.ComponentDefinition
    Protected _PanelLayout As XmlElement
    ''' <summary>
    ''' Filled on first use by GetTableLoader with the "primary" loader and reused afterwards.
    ''' </summary>
    Private _TableLoader As TableDefinitionLoader = Nothing

	''' <summary>
	''' Region-name prefixes used by the merge routines: regions starting with Section 2 are
	''' replaced with the generated text, while Section 1 members are only added or commented out,
	''' so other edits in Section 1 survive a merge.
	''' </summary>
	Friend Const SECTION1_PREFIX As String = "Section 1"
	Friend Const SECTION2_PREFIX As String = "Section 2"
#End Region

#Region "Private Methods"
	Private ReadOnly Property BaseRegionName() As String
		Get
			Return "Generated Code"
		End Get
	End Property
#End Region

#Region "BaseClassType"

    Private Property OldGenClasses() As ArrayList
		Get
			Return _OldGenClasses
		End Get
		Set(ByVal Value As ArrayList)
			_OldGenClasses = Value
		End Set
	End Property

#End Region

#Region "base"

    ''' <summary>
    ''' Falls back to the panel name whenever the base value is Nothing, empty or only spaces, and
    ''' stores it through the setter so later reads return the stored value;
    ''' GetInterfacePropertyType relies on this default.
    ''' </summary>
    Protected Overrides Property BaseClassType() As String
        Get
            If MyBase.BaseClassType Is Nothing OrElse MyBase.BaseClassType.Trim() = "" Then
                Me.BaseClassType = GetPanelName()
            End If
            Return MyBase.BaseClassType
        End Get
        Set(ByVal Value As String)
            MyBase.BaseClassType = Value
        End Set
    End Property

#End Region

#Region "Repeater Name Generation"

	''' <summary>
	''' Returns one repeater name per control name for the current run. Example: the first call with
	''' "orders" stores key "ORDERS" with "ordersRepeater"; a later call with "Orders" finds that
	''' key and also returns "ordersRepeater", not "OrdersRepeater".
	''' </summary>
	Friend Shared Function GetRepeaterName(ByVal controlName As String) As String
		Dim controlKey As String = StringUtils.InvariantUCase(controlName)
		If UsedRepeaterNames.Contains(controlKey) Then
			Return CStr(UsedRepeaterNames(controlKey))
		Else

			Dim retName As String = controlName & "Repeater"
			UsedRepeaterNames.Add(controlKey, retName)

			Return retName
		End If
	End Function

	''' <summary>
	''' Empties the repeater table shared by all instances; called at the start of each
	''' CreatePanelFiles.
	''' </summary>
	Private Shared Sub ResetSharedVariables()
		UsedRepeaterNames.Clear()
	End Sub

#End Region

#Region "Initialize State"

	''' <summary>
	''' A component without cdfAttributes is a page: its instance layout and definition become the
	''' panel's and the instance fields are cleared, so the panel fields hold the only reference.
	''' Otherwise it is a control placed in another layout and its definition is parsed from the
	''' binding file beside its layout, unless the layout is an .ascx file, where no definition is
	''' loaded and GetPanelName falls back to the file name. Every failure surfaces as an
	''' ArgumentException whose text names the tag, component and file.
	''' </summary>
	Friend Overrides Sub InitializeState(ByVal imlElement As XmlElement, ByVal compDefinition As Cdf.ComponentDefinition)
		' Set the Panel definition, if the current component is a control
		MyBase.InitializeState(imlElement, compDefinition)

		'set these variables based on whether this is PageComponent or ControlComponent
		If IsNothing(cdfAttributes) Then
			'this is a page
			PanelLayout = InstanceLayoutElement
			PanelDefinition = InstanceDefinition
			InstanceDefinition = Nothing
			InstanceLayoutElement = Nothing
		Else
			'this is a control (panel)
			Dim compFileName As String = InstanceDefinition.GetCdfPath.Replace(".xml", ".html")

			Dim layoutPath As String
			Dim defPath As String
			' Any exception from the two path lookups becomes a skip warning; the original
			' exception is not attached to the new one.
			Try
				layoutPath = GetPanelLayoutPathFromCompositor()
				defPath = GetPanelDefinitionPathFromCompositor()
			Catch ex As Exception
				Dim errMessage As String = "Warning:  skipping " & ImlTagPrefix & ":" & ImlTagType & " NAME = " & ComponentName & " in file " & compFileName & ". Insufficient information to generate panel or control."
				Throw New ArgumentException(errMessage)
			End Try

			' Both sides are upper-cased with the invariant culture, so "Menu.ASCX" also counts as
			' .ascx and skips the binding file.
			If StringUtils.InvariantUCase(layoutPath).IndexOf(StringUtils.InvariantUCase(".ascx")) < 0 Then
				' The existence check comes before parsing so the warning can name the exact
				' missing path; a file that exists but fails to parse gets its own message below.
				If Not File.Exists(defPath) Then
					Dim errMessage As String = "Warning:  skipping " & ImlTagPrefix & ":" & ImlTagType & " NAME = " & ComponentName & " in file " & compFileName & ". Could not find the component binding file "
					errMessage = errMessage & defPath
					Throw New ArgumentException(errMessage)
				End If

				Try
					PanelDefinition = CodeGenerator.ComponentDefinitionCache.GetComponentDefinition(defPath, False)
				Catch ex As Exception
					Dim errMessage As String = "Error processing " & ImlTagPrefix & ":" & ImlTagType & " NAME = " & ComponentName & ". Could not parse component binding file " & defPath & "in file " & compFileName & ". Please check version compatibility."

					Throw New ArgumentException(errMessage)
				End Try
			End If
		End If
	End Sub

	''' <summary>
	''' Swaps the layout extension for .xml: "C:\App\Panels\Menu.html" and "C:\App\Panels\Menu.htm"
	''' both give "C:\App\Panels\Menu.xml". EndsWith here is case-sensitive, so "Menu.HTML" or any
	''' other extension comes back unchanged, and StringBuilder.Replace swaps every occurrence of
	''' the text, not only the final one.
	''' </summary>
	Protected Overridable Function GetPanelDefinitionPathFromCompositor() As String
		Dim layoutFilePath As String = GetPanelLayoutPathFromCompositor()
		Dim defFilePath As New StringBuilder(layoutFilePath)

		' Replace the extension
		If layoutFilePath.EndsWith(".html") Then
			defFilePath.Replace(".html", ".xml")
		ElseIf layoutFilePath.EndsWith(".htm") Then
			defFilePath.Replace(".htm", ".xml")
		End If
		Return defFilePath.ToString()
	End Function

	''' <summary>
	''' Returns Nothing for a page, which has no cdfAttributes. For a control, a Layout value
	''' starting with ".." or not starting with "\" is resolved against the instance's binding file;
	''' one starting with "\" is resolved from the application path. Example: "Panels\Menu.html" is
	''' taken relative to the definition file, "\Panels\Menu.html" from the application root.
	''' </summary>
	Protected Overridable Function GetPanelLayoutPathFromCompositor() As String
		If IsBeingUsed() Then
			Dim layoutFilePath As String = cdfAttributes.GetAttribute("Layout", Nothing)

			If layoutFilePath.StartsWith("..") OrElse Not layoutFilePath.StartsWith("\") Then
				layoutFilePath = FileUtils.GetFullPathFromRelativePath(Me.InstanceDefinition.GetCdfPath, layoutFilePath)
			Else
				layoutFilePath = SharedUtils.GetApplicationPath("", layoutFilePath)
			End If
			Return layoutFilePath
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Stores the date before asking ShouldRegenerate because that answer is cached on first use;
	''' returns 3 when regeneration is due and 0 otherwise. Calling this before CreatePanelFiles
	''' fixes the answer with this date even if CreatePanelFiles later passes a different one.
	''' </summary>
	Friend Overridable Function NumberOfPanelFilesToGenerate(ByVal regenerateFilesOlderThan As DateTime) As Integer
		Me._RegenerateFilesOlderThan = regenerateFilesOlderThan

		If Me.ShouldRegenerate Then
			Return 3
		Else
			Return 0
		End If
	End Function

	''' <summary>
	''' Runs the whole generation for one panel and returns the collected messages, which are either
	''' plain error strings or two-element arrays of message level and text.
	''' </summary>
	Friend Overridable Function CreatePanelFiles(ByVal regenerateFilesOlderThan As DateTime, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate) As IList

		' Reset shared variables to prevent possible duplicate names
		ResetSharedVariables()

		Dim messages As IList = New ArrayList
		Me._RegenerateFilesOlderThan = regenerateFilesOlderThan

        CreateCodeBehind(messages, codeBehindGenerator, messageDelegate, incrementDelegate)

		Return messages
	End Function

#End Region

#Region "Render Tags"

	''' <summary>
	''' Renders this panel as a control inside its containing panel: a Register directive goes to
	''' the writer's directive list, then the begin and end tags of an element named prefix:name
	''' carrying id, runat and passthrough attributes. Example: application "Shop" and panel
	''' "Side-Menu" give prefix "Shop", tag name "Side_Menu" and the element Shop:Side_Menu. Src is
	''' the path from the containing panel's markup file to this panel's markup file, with forward
	''' slashes.
	''' </summary>
	Protected Overrides Sub RenderPrimaryTag()
		Dim builder As StringBuilder
		Dim controlPath As String
		Dim controlNameSpace As String = ApplicationFunctions.GetApplicationName
		Dim controlName As String = GetPanelName()
		controlPath = FileUtils.GetRelativePathFromFullPath(GetContainingPanel().GetCodeInFrontFilePath, Me.GetCodeInFrontFilePath).Replace("\", "/")

		' Replace "-" in the control name with "_" to avoid ASP errors
		controlName = controlName.Replace("-"c, "_"c)

		builder = New StringBuilder("<%@ Register Tagprefix=""${TagPrefix}"" TagName=""${TagName}"" Src=""${Src}"" %>" & vbCrLf)

		' Replace the tag prefix, tag name and the source
		builder.Replace("${TagPrefix}", controlNameSpace)
		builder.Replace("${TagName}", controlName)
		builder.Replace("${Src}", controlPath)
		uiWriter.AddDirective(builder.ToString())

		AddIdAndRunat(ControlId)
		ProcessPrimaryTagPassthroughAttributes(Exclusions, Nothing)
		uiWriter.RenderBeginAndEndTags(controlNameSpace & ":" & controlName, True)
	End Sub

#End Region

#Region "Create CodeInFront"

	''' <summary>
	''' Builds the markup in memory and writes it only when it differs from the file on disk.
	''' Directives added while rendering are kept apart from the body and joined with line breaks
	''' above it, so Register directives from child components end up at the top whatever order they
	''' were added in. The shared Pagination.ascx gets page-size buttons, every file gets the print
	''' button, and files that may not be written go to DeploymentTools.ReadOnlyFiles instead.
	''' </summary>
	Protected Overridable Sub CreateCodeInFront(ByVal messages As IList, ByVal messageDelegate As StatusMessageEventHandler _
                                        , ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
		Dim fileName As String = Me.GetCodeInFrontFilePath
		Dim bRegen As Boolean = Me.ShouldRegenerate
		If Not bRegen Then
			Return
		End If

        ' A fresh writer on each call, so output and directives from an earlier render never carry
        ' over; attributes whose value is Nothing or empty are left out.
        uiWriter = New BaseClasses.Web.AspxTextWriter(New StringWriter)
        uiWriter.IgnoreAttributeValueNothing = True
        uiWriter.IgnoreAttributeValueEmpty = True

        RenderCodeInFrontPrologue()

        RenderCodeInFrontBody()

        RenderCodeInFrontEpilogue()

        uiWriter.Flush()
		' The body is read from the inner StringWriter after Flush so that buffered output is
		' included.
		Dim listText As String = (CType(uiWriter.InnerWriter, StringWriter)).ToString
		uiWriter.Close()

		Dim drList As String = String.Join(vbCrLf, uiWriter.GetDirectives)
		listText = drList & vbCrLf & listText

		Dim paginationPath As String = SharedUtils.GetApplicationPath("Shared", "Pagination.ascx")
		' Case-insensitive comparison of full paths, so only the Pagination.ascx in the
		' application's Shared folder receives the increment and decrement buttons built from the
		' PageSize compositor.
		If StringUtils.InvariantUCase(paginationPath).Equals(StringUtils.InvariantUCase(fileName)) Then
			listText = PanelBuilder.addIncrementDecrementButtons(listText, "PageSizeButton", Me.PanelDefinition.GetCompositor("PageSize", False), False)
		End If

		listText = PanelBuilder.addPrintButton(listText)

		Dim exist As Boolean = File.Exists(fileName)
		If exist Then
			Dim existing As String = CommonUtils.ReadTextFile(fileName)
			' Ordinal comparison: any difference, even in case or line endings, counts as a
			' change.
			If String.CompareOrdinal(existing, listText) <> 0 Then
                'Only check if file is writable, since we have already taken care of other cases before
                If Not PageUtils.IsWriteAllowed(fileName, False, False, "saved", False) Then
                    DeploymentTools.ReadOnlyFiles.Add(fileName)
                Else
                    SharedUtils.WriteTextFile(fileName, listText, False, True, "UTF8")
                    If Not IsNothing(incrementDelegate) Then
                        incrementDelegate(BuildStatusDialog.Increment.ASPX)
                    End If
                End If
                ' exist is True in this branch, so IIff picks "Updated "; the message is added
                ' after either outcome of the write check.
                messages.Add(New Object() {StatusMessage.MessageLevel.Information, MiscUtils.IIff(exist, "Updated ", "Created ") & "files in " & Directory.GetParent(fileName).FullName})
			Else
                messages.Add(New Object() {StatusMessage.MessageLevel.Information, "Processed files in " & Directory.GetParent(fileName).FullName})
            End If
        Else
			SharedUtils.WriteTextFile(fileName, listText, False, True, "UTF8")
			If Not IsNothing(incrementDelegate) Then
				incrementDelegate(BuildStatusDialog.Increment.ASPX)
			End If
            ' exist is False in this branch, so the message reads "Created files in" followed by
            ' the parent folder.
            messages.Add(New Object() {StatusMessage.MessageLevel.Information, MiscUtils.IIff(exist, "Updated ", "Created ") & "files in " & Directory.GetParent(fileName).FullName})
        End If
	End Sub

	''' <summary>
	''' Fills the control directive from the panel: "vb" or "C#" from AppCodeLanguage, CodeFile from
	''' the safe code-behind file name, and Inherits as the application namespace plus ".UI." plus
	''' the panel name. Example: namespace "Shop" and panel "Menu" give Inherits="Shop.UI.Menu". Any
	''' other language value leaves ${CodeLanguage} in the text.
	''' </summary>
	Protected Overridable Sub RenderControlDirective()
		Dim builder As StringBuilder

		builder = New StringBuilder(Me.GetControlDirectiveTemplate)

        Select Case Me.AppCodeLanguage
            Case System.Management.CodeLanguage.VB
                builder.Replace("${CodeLanguage}", "vb")
            Case System.Management.CodeLanguage.CSharp
                builder.Replace("${CodeLanguage}", "C#")
        End Select

        builder.Replace("${GenFileName}", Me.GetGenCodeBehindFileName)
        builder.Replace("${CodeBehindFile}", Me.GetSafeCodeBehindFileName)
        builder.Replace("${SafeClassName}", Me.GetSafeClassName)
        builder.Replace("${AppNameSpace}", Me.ApplicationNameSpace & ".UI")

		uiWriter.AddDirective(builder.ToString())
	End Sub

	''' <summary>
	''' Adds the fixed BaseClasses registration and a "Selectors" prefix for the application
	''' namespace. Only when the layout holds a table or record control backed by a compositor is a
	''' third prefix, named after the application, registered for the namespace plus ".UI.Controls."
	''' plus the panel name, e.g. "Shop.UI.Controls.Menu".
	''' </summary>
	Protected Overridable Sub RenderStandardRegisterDirectives()
		Dim builder As StringBuilder
		Dim nameSpaceStr As String
		Dim assemblyStr As String

		nameSpaceStr = Me.ApplicationNameSpace
		assemblyStr = ApplicationFunctions.GetApplicationName

		uiWriter.AddDirective("<" & "%@ Register Tagprefix=""BaseClasses"" Namespace=""BaseClasses.Web.UI.WebControls"" Assembly=""BaseClasses"" %" & ">")

		builder = New StringBuilder(Me.GetAspRegisterDirective)
		builder.Replace("${TagPrefix}", "Selectors")
		builder.Replace("${NameSpace}", nameSpaceStr)
		builder.Replace("${Assembly}", assemblyStr)
		uiWriter.AddDirective(builder.ToString)

		If Me.HasTableOrRecordControls Then
			builder = New StringBuilder(Me.GetAspRegisterDirective)
			builder.Replace("${TagPrefix}", ApplicationFunctions.GetApplicationName)
			builder.Replace("${NameSpace}", nameSpaceStr & ".UI.Controls." & GetSafeClassName)
			builder.Replace("${Assembly}", assemblyStr)
			uiWriter.AddDirective(builder.ToString)
		End If
	End Sub

    Protected Overridable Sub RenderAjaxControlToolKitRegisterDirectives()
        Dim builder As StringBuilder
        builder = New StringBuilder(Me.GetAjaxControlToolKitRegisterDirective)
        If builder IsNot Nothing Then
            uiWriter.AddDirective(builder.ToString)
        End If
    End Sub

	''' <summary>
	''' Looks for a table or record element naming an existing compositor of PanelDefinition, either
	''' among the layout's direct children or directly inside a GEN:UPDATEPANEL; tab containers are
	''' searched recursively by DoesTabContainerHaveTableOrRecord. Element names compare
	''' case-insensitively, and each non-placeholder match must carry GEN:NAME. Example: a top-level
	''' GEN:RECORD named "Customer" counts only if the definition has a compositor "Customer".
	''' </summary>
	Protected Overridable Function HasTableOrRecordControls() As Boolean
		' search partialpage for record and table controls
		For Each child As XmlNode In Me.PanelLayout.ChildNodes

			If child.Name.Equals("GEN:UPDATEPANEL", StringComparison.InvariantCultureIgnoreCase) Then
				For Each updateChild As XmlNode In child.ChildNodes
					If StringUtils.InvariantUCase(updateChild.Name) = "GEN:TABLE" OrElse StringUtils.InvariantUCase(updateChild.Name) = "GEN:RECORD" Then
						' check if it is a record is a regular RecordControl or a derived record mapped to a PlaceHolder on the page
						If Not updateChild.Attributes("GEN:TYPE") Is Nothing _
								 AndAlso StringUtils.InvariantUCase(updateChild.Attributes("GEN:TYPE").Value) = StringUtils.InvariantUCase("PlaceHolder") Then

						Else
							Dim compositorName As String = updateChild.Attributes("GEN:NAME").Value
							If Me.PanelDefinition.IsCompositorExisting(compositorName) Then
								Return True
							End If
						End If
					End If

					If StringUtils.InvariantUCase(updateChild.Name) = "GEN:TABCONTAINER" Then
						' Go through each TabPanel, looking for controls
						Dim bTableOrRecordFound As Boolean = Me.DoesTabContainerHaveTableOrRecord(updateChild)
						If bTableOrRecordFound Then
							Return True
						End If
					End If
				Next
			Else
				If child.Name.Equals("GEN:TABLE", StringComparison.InvariantCultureIgnoreCase) _
				 OrElse child.Name.Equals("GEN:RECORD", StringComparison.InvariantCultureIgnoreCase) Then
					' check if it is a record is a regular RecordControl or a derived record mapped to a PlaceHolder on the page
					If IsNothing(child.Attributes("GEN:TYPE")) OrElse Not child.Attributes("GEN:TYPE").Value.Equals("PlaceHolder", StringComparison.InvariantCultureIgnoreCase) Then
						Dim compositorName As String = child.Attributes("GEN:NAME").Value
						If Me.PanelDefinition.IsCompositorExisting(compositorName) Then
							Return True
						End If
					End If
				End If

				If StringUtils.InvariantUCase(child.Name) = "GEN:TABCONTAINER" Then
					' Go through each TabPanel, looking for controls
					Dim bTableOrRecordFound As Boolean = Me.DoesTabContainerHaveTableOrRecord(child)
					If bTableOrRecordFound Then
						Return True
					End If
				End If
			End If
		Next

		Return False
	End Function

	''' <summary>
	''' Walks a tab container's children: tab panels and nested tab containers recurse, tables and
	''' records are tested as in HasTableOrRecordControls. The flag is reassigned for each child,
	''' but the loop returns at the first True, so a later miss never clears an earlier hit.
	''' Example: container, then panel, then GEN:TABLE "Orders" with an "Orders" compositor returns
	''' True from the inner call and then from each outer loop.
	''' </summary>
	Protected Overridable Function DoesTabContainerHaveTableOrRecord(ByVal tabNode As XmlNode) As Boolean
		Dim bTableOrRecordFound As Boolean = False
		For Each tabChild As XmlNode In tabNode.ChildNodes
			If StringUtils.InvariantUCase(tabChild.Name) = "GEN:TABPANEL" Then
				bTableOrRecordFound = DoesTabContainerHaveTableOrRecord(tabChild)
			ElseIf StringUtils.InvariantUCase(tabChild.Name) = "GEN:TABLE" OrElse StringUtils.InvariantUCase(tabChild.Name) = "GEN:RECORD" Then
				' check if it is a record is a regular RecordControl or a derived record mapped to a PlaceHolder on the page
				If Not tabChild.Attributes("GEN:TYPE") Is Nothing _
						 AndAlso StringUtils.InvariantUCase(tabChild.Attributes("GEN:TYPE").Value) = StringUtils.InvariantUCase("PlaceHolder") Then

				Else
					Dim compositorName As String = tabChild.Attributes("GEN:NAME").Value
					If Me.PanelDefinition.IsCompositorExisting(compositorName) Then
						bTableOrRecordFound = True
					End If
				End If
			ElseIf StringUtils.InvariantUCase(tabChild.Name) = "GEN:TABCONTAINER" Then
				bTableOrRecordFound = DoesTabContainerHaveTableOrRecord(tabChild)
			End If

			If bTableOrRecordFound Then
				Return True
			End If
		Next

		Return False
	End Function

	''' <summary>
	''' The Control directive is added before the Register directives, and CreateCodeInFront writes
	''' the directive list in that order above the body.
	''' </summary>
	Protected Overridable Sub RenderCodeInFrontPrologue()
		Me.RenderControlDirective()

		Me.RenderStandardRegisterDirectives()

        Me.RenderAjaxControlToolKitRegisterDirectives()
    End Sub

	''' <summary>
	''' The postback button list is emptied so nothing from an earlier render of this panel remains.
	''' Only the layout's direct children are walked: text is copied through, each element is
	''' rendered by the component the cache builds for it against PanelDefinition, and elements
	''' without a component, comments and other node types produce no output.
	''' </summary>
	Protected Overridable Sub RenderCodeInFrontBody()
		Me.ButtonsWithPostBackTrueArrayList.Clear()

		Dim isScriptManagerAdded As Boolean = False
		For Each render As XmlNode In Me.PanelLayout.ChildNodes
			If TypeOf render Is XmlText Then
				Dim text As XmlText = CType(render, XmlText)
				Me.RenderPassthroughText(text, isScriptManagerAdded)
			ElseIf TypeOf render Is XmlElement Then
				Dim element As XmlElement = CType(render, XmlElement)
                Dim cmp As ImlComponent = ImlComponentCache.GetImlComponent(element, Me.PanelDefinition, False)
				If Not IsNothing(cmp) Then
					cmp.RenderTags(uiWriter)
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' Writes the text as is and leaves the by-reference flag untouched; RenderCodeInFrontBody
	''' passes one flag through all text nodes of a render, so an overriding version can carry state
	''' from one node to the next.
	''' </summary>
	Protected Overridable Sub RenderPassthroughText(ByVal passthroughText As XmlText _
                                        , Optional ByRef isScriptManagerAdded As Boolean = False)

		uiWriter.Write(passthroughText.Value)
	End Sub

	''' <summary>
	''' Empty hook called after the body has been rendered.
	''' </summary>
	Protected Overridable Sub RenderCodeInFrontEpilogue()

	End Sub

	''' <summary>
	''' Example: "${AppNameSpace}.UI.${ControlSafeClassName}" with "Shop" and "Menu" gives
	''' "Shop.UI.Menu"; text without the placeholders is returned unchanged.
	''' </summary>
	Private Function ReplaceNamespacePlaceHolders(ByVal nameSpaceStr As String, ByVal appNameSpace As String, ByVal safeClassName As String) As String

		Dim retStr As String = nameSpaceStr.Replace("${AppNameSpace}", appNameSpace)
		retStr = retStr.Replace("${ControlSafeClassName}", safeClassName)

		Return retStr
	End Function

#End Region

#Region "Create CodeBehind"

    ''' <summary>
    ''' UIFile is set first because the generator receives it and the cache cleanup below derives
    ''' its paths from it. Files are produced in a fixed order: safe code-behind, controls code
    ''' file, interface file, then markup; each step checks ShouldRegenerate itself and adds its own
    ''' messages. The caches are cleared afterwards so later reads load the new content. Example:
    ''' UIFile "C:\App\Panels\Menu.ascx" in a C# application gives the code-behind path
    ''' "C:\App\Panels\Menu.ascx.cs".
    ''' </summary>
    Protected Sub CreateCodeBehind(ByVal messages As IList, ByVal codeBehindGenerator As XSLTGenerator, ByVal messageDelegate As StatusMessageEventHandler, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
        codeBehindGenerator.UIFile = Me.GetCodeInFrontFilePath

        CreateOrUpdate20CodeBehind(messages, codeBehindGenerator, messageDelegate, incrementDelegate)

        Create20ControlsCodeBehind(messages, codeBehindGenerator, messageDelegate, incrementDelegate)

        Create20ControlsInterfaces(messages, codeBehindGenerator, messageDelegate, incrementDelegate)

        CreateCodeInFront(messages, messageDelegate, incrementDelegate)

        Dim codeBehindControlPath As String = CommonUtils.GetCodeBehindControlPath(codeBehindGenerator.UIFile)

        Dim codeBehindPath As String
        If AppInfoSettings.Current.GetCodeLanguageFromString = System.Management.CodeLanguage.CSharp Then
            codeBehindPath = codeBehindGenerator.UIFile & ".cs"
        Else
            codeBehindPath = codeBehindGenerator.UIFile & ".vb"
        End If

        ' Both paths cut UIFile at its last dot, the extension dot. Example:
        ' C:\App\Panels\Menu.ascx gives C:\App\Panels\Menu.xml and C:\App\Panels\Menu.html.
        Dim xmlPath As String = codeBehindGenerator.UIFile.Substring(0, codeBehindGenerator.UIFile.LastIndexOf(".")) & ".xml"

        Dim layoutPath As String = codeBehindGenerator.UIFile.Substring(0, codeBehindGenerator.UIFile.LastIndexOf(".")) & ".html"

        CacheUtils.RemoveComponentDefinition(xmlPath)
        CacheUtils.RemoveFile(xmlPath)
        CacheUtils.RemoveFile(codeBehindPath)
        CacheUtils.RemoveFile(codeBehindControlPath)
        CacheUtils.RemoveLayoutDefinition(layoutPath)
    End Sub

    ''' <summary>
    ''' Generates the panel code-behind from PanelDefinition and merges it into the existing file. A
    ''' failure does not stop the later steps: the exception message and each inner message are
    ''' joined into one string. Example: outer message "A" with inner "B" for file F gives "Failed
    ''' to generate the file F.A", a line break, then "B".
    ''' </summary>
    Protected Overridable Sub CreateOrUpdate20CodeBehind(ByVal messages As IList _
                                                        , ByVal codeBehindGenerator As XSLTGenerator _
                                                        , ByVal messageDelegate As StatusMessageEventHandler _
                                                        , ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
		Dim bRegen As Boolean = Me.ShouldRegenerate
		If Not bRegen Then
			Return
		End If

		Dim codeBehindFile As String = Me.GetSafeCodeBehindFilePath
		Try
            Dim codeBehindContent As String = codeBehindGenerator.GenerateUserControlCodeBehind(Me.PanelDefinition)
            Me.UpdatePageCodeBehindFile(codeBehindFile, codeBehindContent, True, incrementDelegate)
		Catch ex As Exception
			Dim exMsg As String = "Failed to generate the file " & codeBehindFile & "." & ex.Message
			While Not IsNothing(ex.InnerException)
				ex = ex.InnerException
				exMsg = exMsg & vbCrLf & ex.Message
			End While
			messages.Add(exMsg)
		End Try
	End Sub

	Protected Overridable Sub Create20ControlsCodeBehind(ByVal messages As IList _
                                                            , ByVal codeBehindGenerator As XSLTGenerator _
                                                            , ByVal messageDelegate As StatusMessageEventHandler _
                                                            , ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

		' The path is taken outside the Try so the catch can name it in the error message.
		Dim controlCodeBehindFile As String = Me.GetCodeBehindControlsFile()

		Dim bRegen As Boolean = Me.ShouldRegenerate
		If Not bRegen Then
			Return
		End If
		Try
            Dim controlCodeBehindContent As String = codeBehindGenerator.GenerateUserControlAllControls(Me.PanelDefinition)
            ' Merged class by class, so hand-written classes in Section 1 of the controls file are
            ' kept.
            Me.UpdateControlsCodeBehindFile(controlCodeBehindFile, controlCodeBehindContent, True, incrementDelegate)
		Catch ex As Exception
			Dim exMsg As String = "Failed to generate the file " & controlCodeBehindFile & "." & ex.Message
			While Not IsNothing(ex.InnerException)
				ex = ex.InnerException
				exMsg = exMsg & vbCrLf & ex.Message
			End While
			messages.Add(exMsg)
		End Try
	End Sub

	''' <summary>
	''' The interface file is not merged: the generated text replaces the file whenever it differs
	''' ordinally. A read-only file is recorded in DeploymentTools.ReadOnlyFiles and the step ends
	''' without a message; an unchanged file adds a "Processed files in" message, while a successful
	''' write adds none and only bumps the counter.
	''' </summary>
	Protected Overridable Sub Create20ControlsInterfaces(ByVal messages As IList _
                                                            , ByVal codeBehindGenerator As XSLTGenerator _
                                                            , ByVal messageDelegate As StatusMessageEventHandler _
                                                            , ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)

        Dim controlCodeBehindInterfaceFile As String = Me.GetControlsInterfaceFile
		Dim bRegen As Boolean = Me.ShouldRegenerate
		If Not bRegen Then
			Return
		End If
		Try
            Dim controlCodeBehindInterfaceContent As String = codeBehindGenerator.GenerateUserControlInterface(Me.PanelDefinition)
            Dim exist As Boolean = File.Exists(controlCodeBehindInterfaceFile)
			If exist Then
				Dim existing As String = CommonUtils.ReadTextFile(controlCodeBehindInterfaceFile)
                If String.CompareOrdinal(existing, controlCodeBehindInterfaceContent) <> 0 Then
                    'Only check if file is writable, since we have already taken care of other cases before
                    If Not PageUtils.IsWriteAllowed(controlCodeBehindInterfaceFile, False, False, "saved", False) Then
                        DeploymentTools.ReadOnlyFiles.Add(controlCodeBehindInterfaceFile)
                        Return
                    End If

                    SharedUtils.WriteTextFile(controlCodeBehindInterfaceFile, controlCodeBehindInterfaceContent, False, True, "UTF8")
                    If Not IsNothing(incrementDelegate) Then
                        incrementDelegate(BuildStatusDialog.Increment.CodeFile)
                    End If
                Else
                    messages.Add(New Object() {StatusMessage.MessageLevel.Information, "Processed files in " & Directory.GetParent(controlCodeBehindInterfaceFile).FullName})
                End If
            Else
                SharedUtils.WriteTextFile(controlCodeBehindInterfaceFile, controlCodeBehindInterfaceContent, False, True, "UTF8")
                If Not IsNothing(incrementDelegate) Then
                    incrementDelegate(BuildStatusDialog.Increment.CodeFile)
                End If
            End If
        Catch ex As Exception
            Dim exMsg As String = "Failed to generate the file " & controlCodeBehindInterfaceFile & "." & ex.Message
            While Not IsNothing(ex.InnerException)
                ex = ex.InnerException
                exMsg = exMsg & vbCrLf & ex.Message
            End While
            messages.Add(exMsg)
        End Try
	End Sub

#End Region

#Region "CodeFile"

	''' <summary>
	''' Decides once per instance whether any of the panel's files is due. A file is due when it is
	''' missing, or when _RegenerateFilesOlderThan is later than both its last write time and the
	''' "RegenerateFilesOlderThan" option; failing that, when IsAnyPathOlder reports it against the
	''' binding and layout files. The result and the done flag are stored, so later calls ignore any
	''' changed date.
	''' </summary>
	Protected Function ShouldRegenerate() As Boolean
		If Me._ShouldCheckForGenerate Then
			Dim bShouldRegenCodeInFrontFile As Boolean = False
			Dim bShouldRegenGenCodeBehindFile As Boolean = False
			Dim bShouldRegen20CodeBehindControlsFile As Boolean = False
			Dim bShouldRegen20CodeBehindControlsInterfaceFile As Boolean = False
			Dim bShouldRegenCodeBehindFile As Boolean = False
			' Date.MinValue is the fallback, so an unset option never raises the comparison
			' threshold.
			Dim regenFilesOlderThan As Date = AppInfoSettings.Current.GetOptionDate("RegenerateFilesOlderThan", Nothing, Date.MinValue)

			Dim codeBehindControlsFileName As String = Me.GetCodeBehindControlsFile()
            ' Taking the Max means a file written before the option date counts as written at that
            ' date. Example: if the file was written after the option date, the run's date must be
            ' later than the file's write time; if before, it must be later than the option date.
            bShouldRegen20CodeBehindControlsFile = (Not File.Exists(codeBehindControlsFileName) OrElse Me._RegenerateFilesOlderThan > BaseClasses.Utils.MiscUtils.Max(BaseClasses.Utils.FileUtils.GetLastWriteTime(codeBehindControlsFileName, Nothing), regenFilesOlderThan))
			If Not bShouldRegen20CodeBehindControlsFile Then
				Dim codeBehindControlsDependencies As IList = New ArrayList
				codeBehindControlsDependencies.Add(Me.PanelDefinition.GetCdfPath)
				codeBehindControlsDependencies.Add(Me.PanelDefinition.GetLayoutPath)
				bShouldRegen20CodeBehindControlsFile = CommonRoutines.IsAnyPathOlder(codeBehindControlsFileName, codeBehindControlsDependencies)

            Else
                'Only regen controls if they have tables or records on the page
                Dim panelDef As Cdf.ComponentDefinition = CacheUtils.GetComponentDefinition(Me.PanelDefinition.GetCdfPath)
                ' Reached only when the file is missing or too old: a definition without record or
                ' table controls needs no controls file, so the flag is cleared. The definition is
                ' fetched through CacheUtils by its binding path; the dependency result in the
                ' other branch is not filtered this way.
                If Not panelDef.HasRecordControl AndAlso Not panelDef.HasTableControl Then
                    bShouldRegen20CodeBehindControlsFile = False
                End If
            End If

			Dim codeBehindControlsInterFaceFileName As String = Me.GetControlsInterfaceFile
			' An empty interface path skips this check and leaves its flag False.
			If codeBehindControlsInterFaceFileName <> "" Then
				bShouldRegen20CodeBehindControlsInterfaceFile = (Not File.Exists(codeBehindControlsInterFaceFileName) OrElse Me._RegenerateFilesOlderThan > BaseClasses.Utils.MiscUtils.Max(BaseClasses.Utils.FileUtils.GetLastWriteTime(codeBehindControlsInterFaceFileName, Nothing), regenFilesOlderThan))
				If Not bShouldRegen20CodeBehindControlsInterfaceFile Then
					Dim codeBehindControlsInterfaceDependencies As IList = New ArrayList
					codeBehindControlsInterfaceDependencies.Add(Me.PanelDefinition.GetCdfPath)
					codeBehindControlsInterfaceDependencies.Add(Me.PanelDefinition.GetLayoutPath)
					bShouldRegen20CodeBehindControlsInterfaceFile = CommonRoutines.IsAnyPathOlder(codeBehindControlsInterFaceFileName, codeBehindControlsInterfaceDependencies)
				End If
			End If

			Dim codeBehindFileName As String = Me.GetSafeCodeBehindFilePath
			bShouldRegenCodeBehindFile = (Not File.Exists(codeBehindFileName) OrElse Me._RegenerateFilesOlderThan > BaseClasses.Utils.MiscUtils.Max(BaseClasses.Utils.FileUtils.GetLastWriteTime(codeBehindFileName, Nothing), regenFilesOlderThan))
			If Not bShouldRegenCodeBehindFile Then
				Dim codeBehindDependencies As IList = New ArrayList
				codeBehindDependencies.Add(Me.PanelDefinition.GetLayoutPath)
				codeBehindDependencies.Add(Me.PanelDefinition.GetCdfPath)
				bShouldRegenCodeBehindFile = CommonRoutines.IsAnyPathOlder(codeBehindFileName, codeBehindDependencies)
			End If

			Dim codeInFrontFileName As String = Me.GetCodeInFrontFilePath
			bShouldRegenCodeInFrontFile = (Not File.Exists(codeInFrontFileName) OrElse Me._RegenerateFilesOlderThan > BaseClasses.Utils.MiscUtils.Max(BaseClasses.Utils.FileUtils.GetLastWriteTime(codeInFrontFileName, Nothing), regenFilesOlderThan))
			If Not bShouldRegenCodeInFrontFile Then
				Dim codeInFrontDependencies As IList = New ArrayList
				codeInFrontDependencies.Add(Me.PanelDefinition.GetLayoutPath)
				codeInFrontDependencies.Add(Me.PanelDefinition.GetCdfPath)
				bShouldRegenCodeInFrontFile = CommonRoutines.IsAnyPathOlder(codeInFrontFileName, codeInFrontDependencies)
			End If

			' True when any flag is True; one stale file makes every creation step run, and each
			' step then compares or merges content on its own.
			Me._ShouldGenerate = (bShouldRegenGenCodeBehindFile OrElse bShouldRegenCodeBehindFile OrElse bShouldRegenCodeInFrontFile OrElse bShouldRegen20CodeBehindControlsInterfaceFile OrElse bShouldRegen20CodeBehindControlsFile)
			Me._ShouldCheckForGenerate = False
		End If

		Return Me._ShouldGenerate
	End Function

    ''' <summary>
    ''' Builds extra lines for the generated class constructor. Controls with a LoginRequired value
    ''' get a RequiredRoles assignment; doubling each quote is the escape in both a VB string and a
    ''' C# verbatim string. Example: roles Admin"X give Me.RequiredRoles = "Admin""X" in VB and
    ''' this.RequiredRoles = @"Admin""X"; in C#. Pages get no roles line, the event hookup line is
    ''' added for C# only, and GenClassConstructorCode text is appended as is between line breaks.
    ''' </summary>
    Protected Overridable Function GetGenClassConstructorInitializations(ByVal bIsApplicationEventConnector As Boolean) As String
        Dim retStr As New Text.StringBuilder
        If TypeOf Me Is ImlPageComponent Then

        Else
            Dim rolesStr As String = Me.GetRequiredRoles
            If Len(rolesStr) > 0 Then
                ' Replace all double quote characters (") with two subsequent " characters to make a valid string
                Dim compositeRoleString As String = rolesStr.Replace("""", """""")
                retStr.Append(vbCrLf)
                Select Case Me.AppCodeLanguage
                    Case System.Management.CodeLanguage.VB
                        retStr.AppendFormat("Me.RequiredRoles = ""{0}""", compositeRoleString)
                    Case System.Management.CodeLanguage.CSharp
                        retStr.AppendFormat("this.RequiredRoles = @""{0}"";", compositeRoleString)
                End Select
            End If
        End If
        If bIsApplicationEventConnector Then
            Select Case Me.AppCodeLanguage
                Case System.Management.CodeLanguage.VB
                Case System.Management.CodeLanguage.CSharp
                    retStr.Append(vbCrLf)
                    retStr.Append("base.Init += new System.EventHandler(this.MyBaseEventHookups);")
            End Select
        End If

        Dim attrStr As String = ""
        If Me.PanelDefinition.IsSelfAttributeExisting("GenClassConstructorCode") Then
            attrStr = Me.PanelDefinition.GetSelfAttribute("GenClassConstructorCode", Nothing)
            If Len(attrStr) > 0 Then
                retStr.Append(vbCrLf)
                retStr.Append(attrStr)
                retStr.Append(vbCrLf)
            End If
        End If

        Return retStr.ToString
    End Function

#End Region

#Region "GetCompositorBy methods"

    ''' <summary>
    ''' Returns Nothing when no layout element carries that GEN:NAME; otherwise the component the
    ''' cache builds for the first match.
    ''' </summary>
    Friend Overridable Function GetCompositorByName(ByVal name As String) As ImlComponent
        Dim compositorNode As XmlElement
        compositorNode = Me.GetCompositorLayoutElement(name)
        If IsNothing(compositorNode) Then
            Return Nothing
        End If

        Dim retCmp As ImlComponent = Me.GetCompositorByLayoutElement(compositorNode)
        Return retCmp
    End Function

    Protected Friend Overridable Function GetCompositorByLayoutElement(ByVal compositorNode As XmlElement) As ImlComponent
        Dim cmp As ImlComponent = ImlComponentCache.GetImlComponent(compositorNode, Me.PanelDefinition, False)
        Return cmp
    End Function

    Protected Friend Overridable Function GetCompositorLayoutElement(ByVal compositorName As String) As XmlElement
        Dim root As XmlElement
        root = Me.PanelLayout

        ' The GEN prefix must be bound to the serializer's namespace URI for the XPath to match
        ' GEN:NAME attributes. The leading "//" searches the whole document that owns the layout,
        ' not only below the layout element, and SelectSingleNode returns the first match in
        ' document order.
        Dim selectNamespace As New XmlNamespaceManager(root.OwnerDocument.NameTable)
        selectNamespace.AddNamespace("GEN", GalvaVik.Designer.ImlParser.LanrodexXmlSerializer.NameSpaceUri)

        Dim compositorNode As XmlNode = root.SelectSingleNode("//*[@GEN:NAME='" & compositorName & "']", selectNamespace)

        Return CType(compositorNode, XmlElement)
    End Function

    ''' <summary>
    ''' Gets the variable name for the given compositor component name.
    ''' </summary>
    ''' <param name="qualifiedName">Name of the component</param>
    ''' <returns>
    ''' Returns the variable name if it is a two-dimensional name representing a compositor only,
    ''' otherwise returns null.
    ''' </returns>
    Friend Overridable Function GetObjectReferenceFromQualifiedComponentName(ByVal qualifiedName As String) As String
        ' Len of Nothing is 0, so Nothing and "" both return Nothing. Example: "Menu.Grid" splits
        ' into "Menu" and "Grid"; only the first token is turned into a control id through
        ' NamingPolicy, later tokens are passed on unchanged.
        If Len(qualifiedName) < 1 Then
            Return Nothing
        End If

        ' Split the name into an array of names
        Dim tokens() As String = qualifiedName.Split(".".ToCharArray())
        Dim controlIds As ArrayList = New ArrayList(tokens.Length)

        ' If this is a compositor name, first token should be the page component
        Dim iToken As Integer

        For iToken = 0 To tokens.Length - 1
            If iToken = 0 Then
                controlIds.Add(NamingPolicy.GetControlIdFromComponentName(tokens(iToken)))
            Else
                controlIds.Add(tokens(iToken))
            End If
        Next

        ' Get the object reference
        Return GetObjectReferenceFromControlIds(controlIds)
    End Function

    ''' <summary>
    ''' Resolves a chain of ids one level at a time. "Self" or "Page" is valid only on its own. Any
    ''' other first id must name a compositor with a binding that is not inside a template; if more
    ''' ids follow, that compositor must be a panel, which resolves the rest, and the parts are
    ''' joined with ".". Example: the control id of Menu followed by "Grid", where Grid is a bound
    ''' compositor inside panel Menu, gives that id plus ".Grid". A failure at any level makes the
    ''' whole result Nothing.
    ''' </summary>
    Protected Overridable Function GetObjectReferenceFromControlIds(ByVal controlIds As ArrayList) As String
        ' The first control Id represents Page or any composition
        Dim controlName As String = NamingPolicy.GetComponentNameFromControlId(CStr(controlIds(0)))
        Select Case controlName
            Case "Self", "Page"
                If controlIds.Count = 1 Then
                    Return CStr(controlIds(0))
                Else
                    Return Nothing
                End If
            Case Else
                'Get the compositor name
                Dim cmp As ImlComponent = Me.GetCompositorByName(controlName)
                If Not IsNothing(cmp) AndAlso cmp.IsBindingExisting AndAlso Not cmp.IsInsideTemplate Then
                    If controlIds.Count > 1 AndAlso TypeOf cmp Is ImlBasePanelComponent Then
                        Dim panelCmp As ImlBasePanelComponent = CType(cmp, ImlBasePanelComponent)
                        ' Intially get the name of the component
                        Dim objName As String = CStr(controlIds(0))

                        ' Remove the first token and re-enter the function
                        If controlIds.Count > 1 Then
                            Dim newControlIds As ArrayList = New ArrayList(controlIds.Count - 1)
                            newControlIds.AddRange(controlIds)
                            newControlIds.RemoveAt(0)
                            Dim remString As String = panelCmp.GetObjectReferenceFromControlIds(newControlIds)
                            If Len(remString) < 1 Then
                                Return Nothing
                            Else
                                ' Append to the earlier name
                                objName = objName & "." & remString
                            End If
                        End If

                        Return objName

                    ElseIf controlIds.Count = 1 Then
                        'If the control is not inside a compositor, use the id for the control
						Return CStr(controlIds(0))
					End If
                End If
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' A component has cdfAttributes only when it is placed as a control inside another layout; a
    ''' page has none, so this is False for pages.
    ''' </summary>
    Protected Overridable Function IsBeingUsed() As Boolean
        ' Ascx and aspx differ!
        If IsNothing(Me.cdfAttributes) Then
            Return False
        Else
            Return True
        End If
    End Function

    Protected Overridable Property PanelDefinition() As Cdf.ComponentDefinition
        Get
            Return _PanelDefinition
        End Get
        Set(ByVal Value As Cdf.ComponentDefinition)
            _PanelDefinition = Value
        End Set
    End Property

    Protected Overridable Property PanelLayout() As XmlElement
        Get
            Return _PanelLayout
        End Get
        Set(ByVal Value As XmlElement)
            _PanelLayout = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' For an .ascx control without a definition the layout file itself is the markup path;
    ''' otherwise the markup file is the panel name with the component extension, in the application
    ''' folder named by the GenerateDirectory attribute.
    ''' </summary>
    Friend Overridable Function GetCodeInFrontFilePath() As String
        If IsNothing(Me.PanelDefinition) Then
            Return GetPanelLayoutPathFromCompositor()
        Else
            Dim sPath As String = SharedUtils.GetApplicationPath(Me.PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), GetCodeInFrontFileName())
            Return sPath
        End If
    End Function

    Friend Overridable Function GetGenCodeBehindFilePath() As String
        If IsNothing(Me.PanelDefinition) Then
            Return ""
        Else
            Dim sPath As String = SharedUtils.GetApplicationPath(Me.PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), GetGenCodeBehindFileName())
            Return sPath
        End If
    End Function

    Friend Overridable Function GetFramework20CodeBehindFilePath() As String
        If IsNothing(Me.PanelDefinition) Then
            Return ""
        Else
            Dim sPath As String = SharedUtils.GetApplicationPath(Me.PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), GetFramework20CodeBehindFileName())
            Return sPath
        End If
    End Function

    ''' <summary>
    ''' Unlike the neighbouring path methods, this one and GetControlsInterfaceFile do not test for
    ''' a missing PanelDefinition, so a definition must be loaded before they are called.
    ''' </summary>
    Friend Overridable Function GetSafeCodeBehindFilePath() As String
        Dim sPath As String = SharedUtils.GetApplicationPath(PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), GetSafeCodeBehindFileName())
        Return sPath
    End Function

    ''' <summary>
    ''' The controls code file lives under App_Code: with GenerateDirectory "Panels" and panel
    ''' "Menu" the file is App_Code\Panels\Menu.Controls followed by the language's code extension.
    ''' </summary>
    Friend Overridable Function GetCodeBehindControlsFile() As String
        If IsNothing(Me.PanelDefinition) Then
            Return ""
        Else
            Dim sPath As String = ""
            sPath = SharedUtils.GetApplicationPath("App_Code\" & PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), GetCodeBehindControlsFileName())
            Return sPath
        End If
    End Function

    Friend Overridable Function GetControlsInterfaceFile() As String
        Dim sPath As String = SharedUtils.GetApplicationPath("App_Code\" & PanelDefinition.GetSelfAttribute("GenerateDirectory", Nothing), GetControlsInterfaceFileName())
        Return sPath
    End Function

    ''' <summary>
    ''' Example: panel "Menu" gives interface "IMenu" and the file name "IMenu." plus the code
    ''' extension for AppCodeLanguage.
    ''' </summary>
    Friend Overridable Function GetControlsInterfaceFileName() As String
        Dim fileName As String = GetInterfaceName() & "." & CommonUtils.GetCodeFileExtension(AppCodeLanguage)
        Return fileName
    End Function
    Friend Overridable Function GetCodeInFrontFileName() As String
        Dim fileName As String = GetPanelName() & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Component, AppCodeLanguage)
        Return fileName
    End Function

    Friend Overridable Function GetGenCodeBehindFileName() As String
        Dim fileName As String = NamingPolicy.GetGenCodeBehindClassName(GetPanelName()) & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentGeneratedClass, AppCodeLanguage)
        Return fileName
    End Function

    Friend Overridable Function GetSafeCodeBehindFileName() As String
        Dim safeClassFileExtension As String = NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentSafeClass, AppCodeLanguage)
        Dim fileName As String = GetPanelName() & "." & safeClassFileExtension

        Return fileName
    End Function

    Friend Overridable Function GetCodeInFrontFileExtn() As NamingPolicy.GeneratedFileType
        Return NamingPolicy.GeneratedFileType.Component
    End Function

    Friend Overridable Function GetGenCodeBehindFileExtn() As NamingPolicy.GeneratedFileType
        Return NamingPolicy.GeneratedFileType.ComponentGeneratedClass
    End Function
    Friend Overridable Function GetSafeCodeBehindFileExtn() As NamingPolicy.GeneratedFileType
        Return NamingPolicy.GeneratedFileType.ComponentSafeClass
    End Function

    Friend Overridable Function GetCodeBehindControlsFileName() As String
        Dim fileName As String = GetPanelName() & ".Controls" & "." & CommonUtils.GetCodeFileExtension(AppCodeLanguage)
        Return fileName
    End Function

    Friend Overridable Function GetFramework20CodeBehindFileName() As String
        Dim fileName As String = GetPanelName() & "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.ComponentSafeClass, AppCodeLanguage)
        Return fileName
    End Function

    ''' <summary>
    ''' Used while drawing a control in ASPX
    ''' </summary>
    Friend Overridable Function GetGenClassName() As String
        Dim genClassName As String = NamingPolicy.GetGenCodeBehindClassName(GetPanelName())
        Return genClassName
    End Function

    Friend Overridable Function GetSafeClassName() As String
        Dim safeClassName As String = GetPanelName()
        Return safeClassName
    End Function

    Friend Overridable Function GetInterfaceName() As String
        Dim safeClassName As String = GetSafeClassName()
        Dim interfaceName As String = "I" & safeClassName
        Return interfaceName
    End Function

    ''' <summary>
    ''' An .ascx control without a definition is named after its layout file, e.g.
    ''' "C:\App\Menu.ascx" gives "Menu"; otherwise the "Name" self attribute is used. For a page
    ''' PanelDefinition is set, so AndAlso skips the extension test on its Nothing layout path.
    ''' </summary>
    Friend Overridable Function GetPanelName() As String
        Dim layoutfile As String = GetPanelLayoutPathFromCompositor()
        If IsNothing(PanelDefinition) AndAlso StringUtils.InvariantUCase(layoutfile).IndexOf(StringUtils.InvariantUCase(".ascx")) >= 0 Then
            Return System.IO.Path.GetFileNameWithoutExtension(layoutfile)
        End If

        Dim panelName As String = Me.PanelDefinition.GetSelfAttribute("Name", Nothing)
        Return panelName
    End Function

    Friend Overridable Function GetPanelDescription() As String
        Dim desc As String = Me.PanelDefinition.GetSelfAttribute("Description", Nothing)
        Return desc
    End Function

    ''' <summary>
    ''' The LoginRequired text is used as the roles list by GetGenClassConstructorInitializations;
    ''' Nothing when the attribute is absent.
    ''' </summary>
    Friend Overridable Function GetRequiredRoles() As String
        If Me.PanelDefinition.IsSelfAttributeExisting("LoginRequired") Then
            Return Me.PanelDefinition.GetSelfAttribute("LoginRequired", Nothing)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Placeholders in ${...} form are filled by RenderControlDirective through
    ''' StringBuilder.Replace; a placeholder without a matching Replace stays in the output text.
    ''' </summary>
    Friend Overridable Function GetControlDirectiveTemplate() As String
        Return "<" & "%@ Control Language=""${CodeLanguage}"" AutoEventWireup=""false"" CodeFile=""${CodeBehindFile}"" Inherits=""${AppNameSpace}.${SafeClassName}"" %" & ">"
    End Function

    Friend Overridable Function GetPageDirectiveTemplate() As String
        Return "<" & "%@ Page Language=""${CodeLanguage}"" EnableEventValidation=""false"" AutoEventWireup=""false"" CodeFile=""${CodeBehindFile}"" Culture=""${CultureName}"" Inherits=""${AppNameSpace}.${SafeClassName}"" %" & ">"
    End Function

    Friend Overridable Function GetAspRegisterDirective() As String
        Return "<" & "%@ Register Tagprefix=""${TagPrefix}"" Namespace=""${NameSpace}"" %" & ">" & vbCrLf
    End Function

    Friend Overridable Function GetAjaxControlToolKitRegisterDirective() As String
        Return "<" & "%@ Register Assembly=""AjaxControlToolkit"" Namespace=""AjaxControlToolkit"" TagPrefix=""asp"" %" & ">"
    End Function

    ''' <summary>
    ''' A placed control defers to the base lookup; a page or unplaced panel is its own current
    ''' panel.
    ''' </summary>
    Friend Overrides Function GetCurrentPanel() As ImlBasePanelComponent
        If IsBeingUsed() Then
            Return MyBase.GetCurrentPanel
        Else
            Return Me
        End If
    End Function

    ''' <summary>
    ''' BaseClassType defaults to the panel name, so the interface type follows the panel name
    ''' unless set explicitly.
    ''' </summary>
    Friend Overrides Function GetInterfacePropertyType() As String
        Return GetControlInterfaceName(BaseClassType)
    End Function

    ''' <summary>
    ''' One loader per instance, fetched from CacheUtils on the first call.
    ''' </summary>
    Friend Overrides Function GetTableLoader() As TableDefinitionLoader
        If IsNothing(_TableLoader) Then
            _TableLoader = CacheUtils.GetTableDefinitionLoader("primary")
        End If
        Return _TableLoader
    End Function

    Friend Function GetName() As String
        Return PanelDefinition.GetSelfAttribute("Name", Nothing)
    End Function

    ''' <summary>
    ''' Does nothing when no handler is given; the event is raised with a Nothing sender.
    ''' </summary>
    Private Sub ShowMessage(ByVal messageDelegate As StatusMessageEventHandler, _
                        ByVal message As String, _
                        ByVal level As StatusMessage.MessageLevel, _
                        ByVal priority As StatusMessage.MessagePriority)
        If messageDelegate IsNot Nothing Then
            messageDelegate.Invoke(Nothing, New StatusMessageEventArgs(message, level, priority))
        End If
    End Sub

    ''' <summary>
    ''' Writes or merges a generated code-behind file. A file that cannot be deleted or written is
    ''' recorded in DeploymentTools.ReadOnlyFiles rather than failing the run. A missing file is
    ''' written whole, and with bMerge False an existing file is overwritten when allowed. With
    ''' bMerge True the file is saved only when the merge changed something, so unchanged files keep
    ''' their timestamps.
    ''' </summary>
    Protected Sub UpdatePageCodeBehindFile(ByVal filename As String, ByVal newFileContent As String, ByVal bMerge As Boolean, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
        Try
            Dim bUpdated As Boolean = False

            ' If new content is empty, don't create any new file. But delete existing file.
            If newFileContent.Trim.Length <= 0 Then
                If File.Exists(filename) Then
                    If Not PageUtils.DeleteFileConditionally(filename, False, False) Then
                        DeploymentTools.ReadOnlyFiles.Add(filename)
                    End If
                End If
                Return
            End If

            If Not File.Exists(filename) Then
                SharedUtils.WriteTextFile(filename, newFileContent, False, True, "UTF8")
                If Not IsNothing(incrementDelegate) Then
                    incrementDelegate.Invoke(BuildStatusDialog.Increment.CodeFile)
                End If
            Else
                If Not bMerge Then
                    If Not PageUtils.IsWriteAllowed(filename, False, False, "saved", False) Then
                        DeploymentTools.ReadOnlyFiles.Add(filename)
                        Return
                    End If

                    SharedUtils.WriteTextFile(filename, newFileContent, False, True, "UTF8")
                    If Not IsNothing(incrementDelegate) Then
                        incrementDelegate.Invoke(BuildStatusDialog.Increment.CodeFile)
                    End If
                Else
                    Dim existing As String = ""
                    If File.Exists(filename) Then
                        existing = CommonUtils.ReadTextFile(filename)
                        ' Text that already matches exactly is left alone before any parsing
                        ' happens.
                        If String.CompareOrdinal(existing, newFileContent) = 0 Then
                            Return
                        End If
                    End If

                    ' Both texts are parsed so members can be compared by name. The three lists
                    ' are taken before any edit: the file's Section 2 methods, the file's Section
                    ' 1 methods and the generated Section 1 methods.
                    Dim generatedParsedFileClass As CodeParser = CodeManager.GetParsedString(newFileContent)
                    Dim parsedFileClass As CodeParser = CodeManager.GetParsedFile(filename, True)
                    Dim section2Methods As SortedList = parsedFileClass.GetSectionMethods(SECTION2_PREFIX, True, False)
                    Dim section1Methods As SortedList = parsedFileClass.GetSectionMethods(SECTION1_PREFIX, False, False)
                    Dim generatedSection1Methods As SortedList = generatedParsedFileClass.GetSectionMethods(SECTION1_PREFIX, False, False)

                    ' New Section 1 code goes at the end of the inner block of the first region
                    ' whose name starts with "Section 1"; with no such region the position stays
                    ' 0.
                    Dim sec1InsertPos As Integer = 0
                    For Each region As CodeParser.RegionInfo In parsedFileClass.Regions
                        If sec1InsertPos <= 0 AndAlso region.Name.StartsWith(SECTION1_PREFIX) Then
                            sec1InsertPos = region.innerBlock.EndPosition
                        End If
                    Next

                    ' Each Section 2 region of the file is replaced by the generated region of the
                    ' same name when their texts differ. Once one replacement has happened, every
                    ' later Section 2 region is replaced without comparing. The counter starts at
                    ' 1, grows by one per Section 2 region, and the same value goes to both
                    ' GetRegionCode calls.
                    Dim regionEndPosition As Integer = 1
                    For Each region As CodeParser.RegionInfo In parsedFileClass.Regions
                        If region.Name.StartsWith(SECTION2_PREFIX) Then
                            Dim regioncode1 As String = generatedParsedFileClass.GetRegionCode(region.Name, False, regionEndPosition)
                            Dim regioncode2 As String = parsedFileClass.GetRegionCode(region.Name, False, regionEndPosition)
                            If bUpdated OrElse String.CompareOrdinal(regioncode1, regioncode2) <> 0 Then
                                parsedFileClass.ReplaceRegion(region.Name, "", regioncode1, False, False, False, False)
                                bUpdated = True
                            End If
                            regionEndPosition += 1
                        End If
                    Next

                    'Insert the methods from the new file
                    Dim c As CodeParser.ClassInfo
                    ' Adds each generated Section 1 method missing from the file's Section 1 at
                    ' sec1InsertPos; a method already present under the same name is left as it
                    ' is, including any hand edits.
                    For Each c In generatedParsedFileClass.Classes("")
                        Dim m As CodeParser.MethodInfo
                        For Each m In c.Methods
                            If generatedParsedFileClass.IsMethodInSection(SECTION1_PREFIX, m) Then
                                If Not section1Methods.Contains(m.Name) Then
                                    parsedFileClass.InsertCodeAtCursor(sec1InsertPos, generatedParsedFileClass.GetMethodCode(c.Name, m.Name, False), False, False, False, False, "")
                                    bUpdated = True
                                End If
                            End If
                        Next
                    Next

                    ' Comments out methods that sit in Section 1 of the file, were in the file's
                    ' Section 2 before the merge, and are not generated in Section 1. Classes are
                    ' sorted, then both classes and their methods are walked from last to first.
                    parsedFileClass.SortClasses()
                    Dim classes As ArrayList = parsedFileClass.Classes("")
                    classes.Reverse()
                    For Each c In classes
                        Dim methods As ArrayList = c.Methods
                        ' Reverse the order of removal of events
                        methods.Reverse()
                        For Each m As CodeParser.MethodInfo In methods
                            If parsedFileClass.IsMethodInSection(SECTION1_PREFIX, m) Then
                                If section2Methods.Contains(m.Name) AndAlso Not generatedSection1Methods.Contains(m.Name) Then
                                    parsedFileClass.CommentOutMethod(c.Name, m.Name, False, False, False, False)
                                    bUpdated = True
                                End If
                            End If
                        Next
                    Next

                    ' SaveToDisk receives the counter delegate and the main form's setting on
                    ' overwriting read-only files.
                    If bUpdated Then
                        parsedFileClass.SaveToDisk(incrementDelegate, Main.MainForm.Instance.CanOverwriteReadOnlyFiles)
                    End If

                End If

            End If
        Catch ex As Exception
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Same procedure as UpdatePageCodeBehindFile at class level: Section 2 regions are replaced,
    ''' generated Section 1 classes missing from the file are inserted whole, and Section 1 classes
    ''' that were in the file's Section 2 but are not generated in Section 1 are commented out.
    ''' </summary>
    Protected Sub UpdateControlsCodeBehindFile(ByVal filename As String, ByVal newFileContent As String _
                                                , ByVal bMerge As Boolean, ByVal incrementDelegate As BuildStatusDialog.IncrementCounterDelegate)
        Try
            Dim bUpdated As Boolean = False

            ' If new content is empty, don't create any new file. But delete existing file.
            If newFileContent.Trim.Length <= 0 Then
                If File.Exists(filename) Then
                    If Not PageUtils.DeleteFileConditionally(filename, False, False) Then
                        DeploymentTools.ReadOnlyFiles.Add(filename)
                    End If
                End If
                Return
            End If

            If Not File.Exists(filename) Then
                SharedUtils.WriteTextFile(filename, newFileContent, False, True, "UTF8")
                If Not IsNothing(incrementDelegate) Then
                    incrementDelegate.Invoke(BuildStatusDialog.Increment.CodeFile)
                End If
            Else
                If Not bMerge Then
                    If Not PageUtils.IsWriteAllowed(filename, False, False, "saved", False) Then
                        DeploymentTools.ReadOnlyFiles.Add(filename)
                        Return
                    End If

                    SharedUtils.WriteTextFile(filename, newFileContent, False, True, "UTF8")
                    If Not IsNothing(incrementDelegate) Then
                        incrementDelegate.Invoke(BuildStatusDialog.Increment.CodeFile)
                    End If
                Else
                    Dim existing As String = ""
                    If File.Exists(filename) Then
                        existing = CommonUtils.ReadTextFile(filename)
                        If String.CompareOrdinal(existing, newFileContent) = 0 Then
                            Return
                        End If
                    End If

                    Dim generatedParsedFileClass As CodeParser = CodeManager.GetParsedString(newFileContent)
                    Dim parsedFileClass As CodeParser = CodeManager.GetParsedFile(filename, True)
                    Dim section2Classes As SortedList = parsedFileClass.GetSectionClasses(SECTION2_PREFIX, True, False)
                    Dim section1Classes As SortedList = parsedFileClass.GetSectionClasses(SECTION1_PREFIX, False, False)
                    Dim generatedSection1Classes As SortedList = generatedParsedFileClass.GetSectionClasses(SECTION1_PREFIX, False, False)

                    Dim sec1InsertPos As Integer = 0
                    For Each region As CodeParser.RegionInfo In parsedFileClass.Regions
                        If sec1InsertPos <= 0 AndAlso region.Name.StartsWith(SECTION1_PREFIX) Then
                            sec1InsertPos = region.innerBlock.EndPosition
                        End If
                    Next

                    Dim regionEndPosition As Integer = 1
                    For Each region As CodeParser.RegionInfo In parsedFileClass.Regions
                        If region.Name.StartsWith(SECTION2_PREFIX) Then
                            Dim regioncode1 As String = generatedParsedFileClass.GetRegionCode(region.Name, False, regionEndPosition)
                            Dim regioncode2 As String = parsedFileClass.GetRegionCode(region.Name, False, regionEndPosition)
                            If bUpdated OrElse String.CompareOrdinal(regioncode1, regioncode2) <> 0 Then
                                parsedFileClass.ReplaceRegion(region.Name, "", regioncode1, False, False, False, False)
                                bUpdated = True
                            End If
                            regionEndPosition += 1
                        End If
                    Next

                    'Insert the classes from the new file
                    Dim c As CodeParser.ClassInfo
                    ' Example: a generated Section 1 class X that the file's Section 1 lacks has
                    ' its full code inserted at sec1InsertPos and marks the file for saving; a
                    ' class X already present is kept unchanged.
                    For Each c In generatedParsedFileClass.Classes("")
                        If generatedParsedFileClass.IsClassInSection(SECTION1_PREFIX, c) Then
                            If Not section1Classes.Contains(c.Name) Then
                                bUpdated = True
                                parsedFileClass.InsertCodeAtCursor(sec1InsertPos, generatedParsedFileClass.GetClassCode(c.Name, False), False, False, False, False, "")
                            End If
                        End If
                    Next

                    ' Classes are walked in parsed order here, without the sorting and reversing
                    ' used for methods.
                    For Each c In parsedFileClass.Classes("")
                        If parsedFileClass.IsClassInSection(SECTION1_PREFIX, c) Then
                            If section2Classes.Contains(c.Name) AndAlso Not generatedSection1Classes.Contains(c.Name) Then
                                bUpdated = True
                                parsedFileClass.CommentOutClass(c.Name, False, False, False)
                            End If
                        End If
                    Next

                    If bUpdated Then
                        parsedFileClass.SaveToDisk(incrementDelegate, Main.MainForm.Instance.CanOverwriteReadOnlyFiles)
                    End If
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try

    End Sub
End Class

End Namespace
