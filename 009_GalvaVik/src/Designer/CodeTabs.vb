' Drives a code-customization panel for one selected page or control. It lists that item's
' overridable methods in a tree and loads each method's customized code (Section 1, from the
' derived class) and generated code (Section 2, from the base class or a template) through the
' page's code parsers. It shows one method at a time in a syntax editor. Every per-method value
' lives in hashtables keyed by methodName, so each property reads and writes the entry for the
' current method; loops over all nodes switch methodName temporarily and restore it.
' InitializeTabs resets the tables and builds the tree. SetCode fills the editor, TextChanged
' turns edits into Section 1, and SaveUpdatedCode writes changed methods back through the parser
' into the state manager.
Imports System.Text.RegularExpressions
Imports Crownwood.DotNetMagic.Controls
Imports GalvaVik.DesignerUI

Namespace Designer
Partial Friend Class CodeTabs

    Private std16 As Image = Main.MainForm.LoadImageResource("Standard16.gif")
    ''' <summary>
    ''' Shared by every instance, so the method last selected in any panel is reselected when
    ''' InitializeTabs rebuilds the tree for the next control.
    ''' </summary>
    Private Shared recentMethodName As String = ""
    ''' <summary>
    ''' Checked by treeView_AfterSelect, which returns early while it is True; InitializeTabs sets
    ''' it back to False once the tree is built.
    ''' </summary>
    Private populatingMethodsInProgress As Boolean = False
    ''' <summary>
    ''' True only while SetCode assigns Document.Text, so codeEditor_TextChanged can ignore
    ''' programmatic text changes and not record them as user customizations.
    ''' </summary>
    Private initializationCodeTabInProgress As Boolean = False
    Private currentCtrlName As String = ""
    ''' <summary>
    ''' Key into every per-method table below; it holds the display name of a tree node, so two tabs
    ''' with the same display name share one set of entries.
    ''' </summary>
    Private methodName As String = ""
    ''' <summary>
    ''' Component definition handed to InitializeTabs; documentation substitution later uses it to
    ''' look up compositors and self attributes.
    ''' </summary>
    Private cbf As Cdf.ComponentDefinition
    ''' <summary>
    ''' Each table maps a method display name to one piece of state and is recreated in
    ''' InitializeTabs whenever a new control is shown.
    ''' </summary>
    Private _Section1_Method_Code_Table As New System.Collections.Hashtable(15, 0.5F)
    Private _Section2_Method_Code_Table As New System.Collections.Hashtable(15, 0.5F)
    Private _docLink_Table As New System.Collections.Hashtable(15, 0.5F)
    Private _document_Table As New System.Collections.Hashtable(15, 0.5F)
    Private _docContent_Table As New System.Collections.Hashtable(15, 0.5F)
    Private _helpDescription_Table As New System.Collections.Hashtable(15, 0.5F)
    Private _contentBeforeFromLastSaved_Table As New System.Collections.Hashtable(15, 0.5F)
    Private _gotoItem_Table As New System.Collections.Hashtable(15, 0.5F)
    ''' <summary>
    ''' Frees the native icon handle that Bitmap.GetHicon allocates when InitializeTabs builds the
    ''' tab icon.
    ''' </summary>
    Private Declare Auto Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' Creates one editor document per method on first read, sets its language from the
    ''' application's code language, and attaches it to the editor at that moment, so merely reading
    ''' this property for a new method switches the visible document.
    ''' </summary>
    Public ReadOnly Property Document() As ActiproSoftware.SyntaxEditor.Document
        Get
            If Not _document_Table.ContainsKey(methodName) Then
                Dim doc As New ActiproSoftware.SyntaxEditor.Document
                Dim applicationCodeLanguage As System.Management.CodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()
                If applicationCodeLanguage = System.Management.CodeLanguage.VB Then
                    doc.Language = CustomizationTabs.VBLang
                ElseIf applicationCodeLanguage = System.Management.CodeLanguage.CSharp Then
                    doc.Language = CustomizationTabs.CSLang
                End If
                _document_Table.Add(methodName, doc)
                codeEditor.Document = doc
            End If

            Return CType(_document_Table(methodName), ActiproSoftware.SyntaxEditor.Document)
        End Get

    End Property

    ''' <summary>
    ''' Derived-class (customized) code of the current method; a missing entry is first stored as an
    ''' empty string, so the getter returns an empty string rather than Nothing for a method it has
    ''' not seen.
    ''' </summary>
    Public Property Section1_Method_Code() As String
        Get
            If Not _Section1_Method_Code_Table.ContainsKey(methodName) Then
                _Section1_Method_Code_Table.Add(methodName, "")
            End If
            Return CType(_Section1_Method_Code_Table(methodName), String)
        End Get
        Set(ByVal Value As String)
            _Section1_Method_Code_Table(methodName) = Value
        End Set
    End Property

    ''' <summary>
    ''' Generated code of the current method: the base-class version converted to an override for
    ''' controls, or the tab's template for pages.
    ''' </summary>
    Public Property Section2_Method_Code() As String
        Get
            If Not _Section2_Method_Code_Table.ContainsKey(methodName) Then
                _Section2_Method_Code_Table.Add(methodName, "")
            End If

            Return CType(_Section2_Method_Code_Table(methodName), String)
        End Get
        Set(ByVal Value As String)
            _Section2_Method_Code_Table(methodName) = Value
        End Set
    End Property

    ''' <summary>
    ''' Relative path of the documentation template, appended to the code-telescope folder by
    ''' ShowUpdatedDocumentation.
    ''' </summary>
    Public Property DocLink() As String
        Get
            If Not _docLink_Table.ContainsKey(methodName) Then
                _docLink_Table.Add(methodName, "")
            End If

            Return CType(_docLink_Table(methodName), String)
        End Get
        Set(ByVal Value As String)
            _docLink_Table(methodName) = Value
        End Set
    End Property

    ''' <summary>
    ''' HTML last written to the documentation browser for the current method.
    ''' </summary>
    Public Property DocContent() As String
        Get
            If Not _docContent_Table.ContainsKey(methodName) Then
                _docContent_Table.Add(methodName, "")
            End If

            Return CType(_docContent_Table(methodName), String)
        End Get
        Set(ByVal Value As String)
            _docContent_Table(methodName) = Value
        End Set
    End Property

    ''' <summary>
    ''' Help text shown in lblDescription for the current method.
    ''' </summary>
    Public Property HelpDescription() As String
        Get
            If Not _helpDescription_Table.ContainsKey(methodName) Then
                _helpDescription_Table.Add(methodName, "")
            End If

            Return CType(_helpDescription_Table(methodName), String)
        End Get
        Set(ByVal Value As String)
            _helpDescription_Table(methodName) = Value
        End Set
    End Property

    ''' <summary>
    ''' Editor text captured after the method was loaded or last saved; SaveUpdatedCode skips any
    ''' method whose document still equals it.
    ''' </summary>
    Public Property ContentBeforeFromLastSaved() As String
        Get
            If Not _contentBeforeFromLastSaved_Table.ContainsKey(methodName) Then
                _contentBeforeFromLastSaved_Table.Add(methodName, "")
            End If

            Return CType(_contentBeforeFromLastSaved_Table(methodName), String)
        End Get
        Set(ByVal Value As String)
            _contentBeforeFromLastSaved_Table(methodName) = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the string properties, a missing entry is returned as Nothing and not added, so
    ''' callers test for Nothing to find methods with no code item.
    ''' </summary>
    Public Property GotoItem() As DesignAndPreviewPage.GotoItem
        Get
            If Not _gotoItem_Table.ContainsKey(methodName) Then
                Return Nothing
            End If

            Return CType(_gotoItem_Table(methodName), DesignAndPreviewPage.GotoItem)
        End Get
        Set(ByVal Value As DesignAndPreviewPage.GotoItem)
            _gotoItem_Table(methodName) = Value
        End Set
    End Property

    Friend Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Strips a VB "Handles Me.X" or "Handles MyBase.X" clause from the first line of method code
    ''' so a base-class event handler can be shown as an override.
    ''' </summary>
    Friend Shared Function RemoveHandlesKeyword(ByVal code As String) As String
        If code Is Nothing OrElse code.Trim() = "" Then
            Return ""
        End If

        ' Lower-casing makes the search case-insensitive. When no " handles " occurs at all, the
        ' code is returned as given.
        Dim firstParenthesisPosition As Integer = code.ToLowerInvariant().IndexOf(" handles ")
        If (firstParenthesisPosition < 0) Then
            Return code
        End If

        ' IndexOf gives -1 when there is no line break. Code without any LF or CR therefore fails
        ' both tests below and keeps its Handles clause.
        Dim firstEnterKey As Integer = code.ToLowerInvariant.IndexOf(vbLf)
        Dim firstReturnKey As Integer = code.ToLowerInvariant.IndexOf(vbCr)

        'if handles is before enterkey or returnkey, remove the handles clause
        If firstParenthesisPosition < firstEnterKey OrElse firstParenthesisPosition < firstReturnKey Then

            ' Matches " handles", one or more spaces, optional line-continuation groups ("_"
            ' followed by non-alphanumeric, non-quote characters), then me or mybase, a dot and
            ' letters. For example, " Handles MyBase.Load" in "Protected Overrides Sub
            ' Page_Load(...) Handles MyBase.Load" is replaced by a single space.
            Dim removeUtilRegex As String = "( handles)( )+(_([^a-zA-Z0-9'])*)*(me|mybase)\.[a-zA-Z]+"
            Dim removeEventsProvider As Regex
            Dim modifiedText As String
            removeEventsProvider = New Regex(removeUtilRegex, RegexOptions.IgnoreCase)

            ' Count 1 and start index 1 replace only the first match.
            modifiedText = removeEventsProvider.Replace(code, " ", 1, 1)
            Return modifiedText

        Else ' IF Handles is After enter key return key - dont remove
            Return code
        End If
    End Function

    ''' <summary>
    ''' Returns a method's code for one section: Section 1 comes from the item's class and Section 2
    ''' from "Base" plus the class name. It returns Nothing when the tag is not a code item or no
    ''' parser is available, and an empty string for a page's Section 2 or for an unknown section
    ''' label.
    ''' </summary>
    Friend Function GetCode(ByVal tagObject As Object, ByVal SectiontoRetrieve As String) As String
        If (tagObject Is Nothing) Then
            Return Nothing
        End If
        Dim item As DesignAndPreviewPage.GotoItem = Nothing
        ' A failed cast is swallowed and leaves item as Nothing, which the next check turns into a
        ' Nothing result.
        Try
            item = CType(tagObject, DesignAndPreviewPage.GotoItem)
        Catch ex As Exception
        End Try
        If IsNothing(item) Then
            Return Nothing
        End If
        ' Page items read the parsed page class; all other item types read the parsed control
        ' class.
        Dim pageIsSelected As Boolean = item.customizationType = DesignAndPreviewPage.GotoItemType.PageClass
        Dim parser As CodeParser
        If (pageIsSelected) Then
            parser = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedPageClass()
        Else
            parser = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedControlClass()
        End If

        If (parser Is Nothing) Then
            Return Nothing
        End If

        If SectiontoRetrieve.Equals("Section 1") Then
            Dim methodCode As String = parser.GetMethodCode(item.ClassName, item.MethodName, False)
            Return methodCode
        ElseIf SectiontoRetrieve.Equals("Section 2") Then
            If pageIsSelected Then
                Return ""
            End If

            ' For class "ProductsTableControl" this reads method item.MethodName from
            ' "BaseProductsTableControl".
            Dim methodCode As String = parser.GetMethodCode("Base" + item.ClassName, item.MethodName, False)
            Dim modifiedMethodCode As String = methodCode
            Dim appCodeLanguage As System.Management.CodeLanguage = ApplicationFunctions.GetApplicationCodeLanguage()
            ' String.Replace swaps every occurrence in the text, not only the one in the
            ' declaration.
            If appCodeLanguage = System.Management.CodeLanguage.CSharp Then
                modifiedMethodCode = methodCode.Replace("virtual", "override")
            ElseIf appCodeLanguage = System.Management.CodeLanguage.VB Then
                ' In VB, the Handles clause is removed as well, because an Overrides method is
                ' shown without one.
                modifiedMethodCode = methodCode.Replace("Overridable", "Overrides")
                modifiedMethodCode = RemoveHandlesKeyword(modifiedMethodCode)
            End If

            Return modifiedMethodCode
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns False for the listed UI types, and for an ImageButton that has both ControlToUpdate
    ''' and FieldValue properties; every other type may have code.
    ''' </summary>
    Private Shared Function CanItHaveCode(ByVal comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup) As Boolean
        Dim uiType As String = comp.GetAttribute("Type", Nothing)
        Select Case uiType
            Case "Footer"
                Return False
            Case "Header"
                Return False
            Case "Html"
                Return False
            Case "HyperLink"
                Return False
            Case "Image"
                Return False
            Case "Menu"
                Return False
            Case "Pagination"
                Return False
            Case "TabContainer"
                Return False
            Case "TabPanel"
                Return False
            Case "Text"
                Return False
        End Select
        If (uiType.Equals("ImageButton") AndAlso comp.IsPropertyExists("ControlToUpdate", False) AndAlso comp.IsPropertyExists("FieldValue", False)) Then
            Return False
        Else
            Return True
        End If
    End Function

    'ctrlName can be the page name(Page_Load) or the control name(ProductsTable_AddButton)
    Friend Function InitializeTabs(ByVal thisCbf As Cdf.ComponentDefinition, ByVal ctrlName As String) As Boolean
        ' Any exception makes the function return False. The Finally block runs on every exit,
        ' including the early returns, so the documentation browser is written and layout resumed
        ' each time.
        Try
            Dim gotoItemCustomizationType As DesignAndPreviewPage.GotoItemType
            Dim customizationType2 As DesignAndPreviewPage.GotoItemType
            Dim VBTagCode As String
            Dim templateCode As String = Nothing
            Dim CSTagCode As String = Nothing
            Dim tabList As CodeTabType()
            Dim viewType As String
            Dim applicationCodeLanguage As System.Management.CodeLanguage
            Dim comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup
            Dim desiredTreeNode As Node = Nothing
            Dim langFileName As String = Nothing
            Dim langBmp As Bitmap = Nothing
            Dim ctrlClassName As String
            Dim uiType As String
            Dim viewImageButton As String
            Dim isPanelTabName As Integer
            Dim isInsideItemTemplate As Boolean
            Dim tabsTable As Hashtable
            Dim compositor As GalvaVik.Designer.Cdf.ComponentAttributeGroup
            Dim n As Node
            Dim treatAs As String

            ' Layout stays suspended while the tree and panels are rebuilt; both are resumed in
            ' Finally.
            Me.SuspendLayout()
            Me.methodTree.SuspendLayout()

            ' The proforma and no-selection cases only switch panels and return True before the
            ' tables are reset, so per-method state from the previous control stays in place.
            If (Main.MainForm.Instance.CurrentStateManager.IsProforma) Then
                Me.Panel1.Visible = False
                Me.splitter.Visible = False
                Me.toolStrip.Visible = False
                Me.methodTree.Visible = False
                Me.noSelectionPnl.Visible = False
                Me.proformaPnl.Visible = True
                Return True
            ElseIf (ctrlName = "") Then
                Me.Panel1.Visible = False
                Me.splitter.Visible = False
                Me.toolStrip.Visible = False
                Me.methodTree.Visible = False
                Me.noSelectionPnl.Visible = True
                Me.proformaPnl.Visible = False
                Return True
            Else
                Me.Panel1.Visible = True
                Me.splitter.Visible = True
                Me.toolStrip.Visible = True
                Me.methodTree.Visible = True
                Me.noSelectionPnl.Visible = False
                Me.proformaPnl.Visible = False
            End If

            ' Dropping the tree and all tables discards every method's state from the previous
            ' control; each property recreates its entries on first use.
            Me.methodTree.Nodes.Clear()
            Me._Section1_Method_Code_Table = New System.Collections.Hashtable(15, 0.5F)
            Me._Section2_Method_Code_Table = New System.Collections.Hashtable(15, 0.5F)
            Me._docLink_Table = New System.Collections.Hashtable(15, 0.5F)
            Me._document_Table = New System.Collections.Hashtable(15, 0.5F)
            Me._docContent_Table = New System.Collections.Hashtable(15, 0.5F)
            Me._helpDescription_Table = New System.Collections.Hashtable(15, 0.5F)
            Me._contentBeforeFromLastSaved_Table = New System.Collections.Hashtable(15, 0.5F)
            Me._gotoItem_Table = New System.Collections.Hashtable(15, 0.5F)

            Me.currentCtrlName = ctrlName

            applicationCodeLanguage = AppInfoSettings.Current.GetCodeLanguageFromString()

            ' Document is read here under whatever methodName still holds from the last run, which
            ' creates and attaches a fresh document for that key.
            If applicationCodeLanguage = System.Management.CodeLanguage.VB Then
                Me.Document.Language = CustomizationTabs.VBLang
                langFileName = "vb.gif"
            ElseIf applicationCodeLanguage = System.Management.CodeLanguage.CSharp Then
                Me.Document.Language = CustomizationTabs.CSLang
                langFileName = "cs.gif"
            End If

            ' Builds the tab icon from the language bitmap: the bitmap gives a native HICON,
            ' Icon.FromHandle wraps it without owning it, and the clone kept by the tab is
            ' independent of the handle freed below.
            If Not langFileName Is Nothing Then
                Dim langFile As Image = Main.MainForm.LoadImageResource(langFileName)
                langBmp = New Bitmap(langFile)
                Dim hIcon As IntPtr = langBmp.GetHicon()
                Using tmpIcon As Icon = Icon.FromHandle(hIcon)
                    Me.tpgCodeEditorTab.Icon = CType(tmpIcon.Clone(), Icon)
                End Using
                ' DestroyIcon is Windows' own; elsewhere the icon's handle is no system handle.
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcon)
                langBmp.Dispose()
            End If

            Me.cbf = thisCbf

            comp = Nothing

            ' A named compositor is used when one exists. For "PAGE", a group is built whose type
            ' is the definition's own Type attribute, defaulting to "Page".
            If Not Main.MainForm.Instance.CurrentStateManager.CDF Is Nothing Then
                If (Main.MainForm.Instance.CurrentStateManager.CDF.IsCompositorExisting(ctrlName)) Then
                    comp = Main.MainForm.Instance.CurrentStateManager.CDF.GetCompositor(ctrlName, False)
                ElseIf ctrlName = "PAGE" Then
                    ' The page itself (the property sheet's PAGE) is no compositor: its Self names its type.
                    comp = New GalvaVik.Designer.Cdf.ComponentAttributeGroup(ctrlName, Main.MainForm.Instance.CurrentStateManager.CDF.GetSelfAttribute("Type", "Page"))
                End If
            End If

            ' With no component there are no methods to list, so only the help label is updated
            ' and False is returned.
            If comp Is Nothing Then
                'change the Help label to no guidence on this tag
                lblUnbuiltApp.Text = "The Code tab does not apply to this control."
                lnklblBuildNow.Visible = False
                lblDescription.Text = Me.HelpDescription
                Return False
            End If

            tabsTable = New Hashtable()
            ctrlClassName = ""

            compositor = Nothing
            viewType = "Page"
            ' Compared case-insensitively to "true"; a missing attribute counts as "false".
            isInsideItemTemplate = BaseClasses.Utils.StringUtils.InvariantEquals(comp.GetAttribute("InsideItemTemplate", "false"), "true", True)

            desiredTreeNode = Nothing
            treatAs = comp.GetPropertyString("InternalUse:TreatAs", True, "")
            uiType = ""

            If comp.IsAttributePresent("Type") Then
                uiType = comp.GetAttribute("Type", Nothing)

            End If

            ' A control placed inside a table or record takes its class from that container. The
            ' class name is the container's name and the view type is the container's Type. Inside
            ' an item template, "Row" is appended and the record class types are used; for
            ' example, a button in "ProductsTable"'s item template maps to class
            ' "ProductsTableRow".
            If (comp.IsAttributePresent("InsideControl")) AndAlso (Not uiType.Equals("Record")) AndAlso (Not uiType.Equals("Table")) Then

                'ctrlClassName = tableOrGrid(eg theproductstable)
                ctrlClassName = comp.GetAttribute("InsideControl", Nothing)
                compositor = Main.MainForm.Instance.CurrentStateManager.CDF.GetCompositor(ctrlClassName, False)
                viewType = compositor.GetAttribute("Type", Nothing)

                If (comp.IsAttributePresent("InsideItemTemplate")) Then
                    If (isInsideItemTemplate) Then
                        ctrlClassName = ctrlClassName + "Row"
                        gotoItemCustomizationType = DesignAndPreviewPage.GotoItemType.RecordControlClass
                        customizationType2 = DesignAndPreviewPage.GotoItemType.BaseRecordControlClass
                        viewType = "Record"
                    End If
                End If

            ElseIf (uiType.Equals("Record")) OrElse uiType.Equals("Table") Then

                ' A Record or Table component is its own class, named by its Name attribute.
                ctrlClassName = comp.GetAttribute("Name", Nothing)
                viewType = uiType

            End If

            ' Chooses the class kind the code items target from the view type.
            If (viewType.Equals("Table")) Then
                gotoItemCustomizationType = DesignAndPreviewPage.GotoItemType.TableControlClass
                customizationType2 = DesignAndPreviewPage.GotoItemType.BaseTableControlClass

            ElseIf (viewType.Equals("Record")) Then
                gotoItemCustomizationType = DesignAndPreviewPage.GotoItemType.RecordControlClass
                customizationType2 = DesignAndPreviewPage.GotoItemType.BaseRecordControlClass

            ElseIf viewType.Equals("Page") Then
                'ctrlClassName = PageName
                ctrlClassName = IO.Path.GetFileNameWithoutExtension(Main.MainForm.Instance.CurrentStateManager.XMLFilePath)
                ' A page class is named after the XML file with hyphens replaced, so
                ' "Show-Orders.xml" becomes "Show_Orders".
                ctrlClassName = ctrlClassName.Replace("-", "_")
                gotoItemCustomizationType = DesignAndPreviewPage.GotoItemType.PageClass
                customizationType2 = DesignAndPreviewPage.GotoItemType.PageClass
            End If

            ' Takes the first present attribute among FieldValueStyle, FieldDisplayStyle and
            ' ControlClass; any error leaves an empty string. The value narrows the tab list
            ' below.
            viewImageButton = ""
            Try
                If comp.IsAttributePresent("FieldValueStyle") Then
                    viewImageButton = comp.GetAttribute("FieldValueStyle", Nothing)
                ElseIf comp.IsAttributePresent("FieldDisplayStyle") Then
                    viewImageButton = comp.GetAttribute("FieldDisplayStyle", Nothing)
                ElseIf comp.IsAttributePresent("ControlClass") Then
                    viewImageButton = comp.GetAttribute("ControlClass", Nothing)
                End If
            Catch ex As Exception
            End Try

            If (gotoItemCustomizationType = DesignAndPreviewPage.GotoItemType.BaseRecordControlClass) OrElse (gotoItemCustomizationType = DesignAndPreviewPage.GotoItemType.BaseTableControlClass) Then
                ' for Base class, always include the "Base" prefix in the name.
                ctrlClassName = NamingPolicy.GetBaseControlClassName(ctrlClassName)
            End If

            Dim thisClientTabs As CustomizationTabs = New CustomizationTabs
            ' The method tabs offered depend on the UI type, the style value, the item-template
            ' flag and the TreatAs property.
            tabList = thisClientTabs.GetTabList(uiType, viewImageButton, isInsideItemTemplate, treatAs)
            isPanelTabName = 0

            ' Components that cannot have code, or that have no tab list, get the not-applicable
            ' message and a False result.
            If (Not CanItHaveCode(comp)) OrElse (tabList Is Nothing) Then
                lblUnbuiltApp.Text = "The Code tab does not apply to this control."
                lnklblBuildNow.Visible = False
                lblDescription.Text = Me.HelpDescription
                Return False
            Else
                lnklblBuildNow.Visible = True
                ' This text is shown later, in place of the editor, for any method whose document
                ' is empty.
                lblUnbuiltApp.Text = "This function does not exist.  It may not be applicable to this control, or may require the application to be re-built."
                lblDescription.Text = Me.HelpDescription
            End If
            ' methodName is switched first, so every property write in this iteration lands in
            ' this tab's entries. Tag starts False and is later set by SetTabBackColor to mean
            ' "customized".
            For Each tabType As CodeTabType In tabList
                Me.methodName = tabType.DisplayName
                Me.DocLink = tabType.DocLink
                Me.HelpDescription = tabType.Description
                n = New Node(Me.methodName)
                n.Tag = False
                Me.methodTree.Nodes.Add(n)

                ' The first node is the default selection; a node matching the shared recent name
                ' replaces it, so the last match wins.
                If Me.methodTree.Nodes.Count = 1 Or n.Text.Equals(CodeTabs.recentMethodName) Then
                    desiredTreeNode = n
                End If
                If Not Me.tpgCodeEditorTab Is Nothing Then

                    ' For example, "{ControlName}_Click" with control "AddButton" gives the method
                    ' name "AddButton_Click".
                    VBTagCode = tabType.FunctionName.Replace("{ControlName}", ctrlName)

                    ' If page add this check.
                    If ((VBTagCode = "CreateOrderBy")) Then
                        If (Not PanelTemplateManager.IsWorkFlowPanel(comp.GetPropertyString("PanelType", True, "")) _
                            AndAlso (Not comp.Type = "Table")) Then
                            Continue For
                        End If
                    End If

                    ' The code item records class, method and control name; GetCode, SetCode and
                    ' SaveUpdatedCode all read it back through GotoItem.
                    Dim codeItem As New DesignAndPreviewPage.GotoItem(gotoItemCustomizationType, ctrlClassName, VBTagCode, DesignAndPreviewPage.GotoItemAction.Edit, ctrlName, DesignAndPreviewPage.GotoMenuType.GotoCode, "", False)
                    Me.GotoItem = codeItem

                    Me.Section1_Method_Code = GetCode(codeItem, "Section 1")
                    Me.Section2_Method_Code = GetCode(codeItem, "Section 2")
                    ' Trailing whitespace is dropped so that comparisons between the two sections
                    ' ignore trailing blanks and line ends.
                    Me.Section1_Method_Code = Section1_Method_Code.TrimEnd()
                    Me.Section2_Method_Code = Section2_Method_Code.TrimEnd()

                    ' Page classes have no base section, so when derived code exists, Section 2 is
                    ' filled from the tab's language template and compared against it.
                    If Me.Section2_Method_Code.Trim() = "" AndAlso gotoItemCustomizationType = DesignAndPreviewPage.GotoItemType.PageClass Then
                        If applicationCodeLanguage = System.Management.CodeLanguage.VB Then
                            templateCode = tabType.VBCode
                        ElseIf applicationCodeLanguage = System.Management.CodeLanguage.CSharp Then
                            templateCode = tabType.CSCode
                        End If

                        If templateCode IsNot Nothing AndAlso Section1_Method_Code <> "" Then
                            Me.Section2_Method_Code = templateCode.Replace("{ControlName}", ctrlName)
                            ' When the page method matches the template apart from surrounding
                            ' whitespace and CRLF versus LF, Section 2 takes Section 1's exact
                            ' text, so the exact comparisons in SetCode and TextChanged also treat
                            ' it as unmodified.
                            If IsNotPageMethodModified() Then
                                Section2_Method_Code = Section1_Method_Code
                            End If
                        End If
                    End If
                End If

                ' SetCode loads this method into its document, and the snapshot taken right after
                ' lets SaveUpdatedCode detect later edits.
                SetCode()
                ' record the content before any customization change
                ContentBeforeFromLastSaved = Document.Text
            Next

            ' A Record or Table that is not inside a container also lists the page-level methods,
            ' and their code items target the page class. Authorize is offered only when security
            ' is selected.
            If compositor Is Nothing Then
                If viewType.Equals("Record") OrElse viewType.Equals("Table") Then
                    Dim ctrlTabList As CodeTabType() = thisClientTabs.GetTabList("Page", viewImageButton, isInsideItemTemplate, treatAs)
                    If ctrlTabList IsNot Nothing Then
                        For Each tab As CodeTabType In ctrlTabList
                            If tab.Name.Equals("Authorize", StringComparison.InvariantCultureIgnoreCase) _
                                AndAlso Not ApplicationFunctions.IsSecuritySelected() Then
                                Continue For
                            End If
                            Dim customizationCtrl As CodeTabs
                            ' tabsTable holds extra CodeTabs instances keyed 0, 1, 2 and so on,
                            ' one per page tab; only their editor tab page is checked here.
                            If tabsTable.Count > isPanelTabName Then
                                customizationCtrl = CType(tabsTable(isPanelTabName), CodeTabs)
                            Else
                                tabsTable.Add(isPanelTabName, New CodeTabs())
                                customizationCtrl = CType(tabsTable(isPanelTabName), CodeTabs)
                            End If
                            isPanelTabName = isPanelTabName + 1

                            Me.methodName = tab.DisplayName
                            Me.DocLink = tab.DocLink
                            Me.HelpDescription = tab.Description
                            Dim tabNode As Node
                            tabNode = New Node(Me.methodName)
                            tabNode.Tag = False
                            Me.methodTree.Nodes.Add(tabNode)

                            If Me.methodTree.Nodes.Count = 1 Or tabNode.Text.Equals(CodeTabs.recentMethodName) Then
                                desiredTreeNode = tabNode
                            End If
                            If (Not customizationCtrl.tpgCodeEditorTab Is Nothing) Then
                                VBTagCode = tab.FunctionName.Replace("{ControlName}", ctrlName)
                                ' The page class name comes from the definition's own Name
                                ' attribute with hyphens replaced by underscores.
                                Dim codeItem As New DesignAndPreviewPage.GotoItem(DesignAndPreviewPage.GotoItemType.PageClass, Main.MainForm.Instance.CurrentStateManager.CDF.GetSelfAttribute("Name", Nothing).Replace("-", "_"), VBTagCode, DesignAndPreviewPage.GotoItemAction.Edit, Nothing, DesignAndPreviewPage.GotoMenuType.None, "", False)
                                Me.GotoItem = codeItem

                                Me.Section1_Method_Code = GetCode(codeItem, "Section 1")
                                Me.Section2_Method_Code = GetCode(codeItem, "Section 2")
                                ' Unlike the first loop, the template here is not trimmed or
                                ' aligned with Section 1.
                                If Me.Section2_Method_Code.Trim() = "" Then
                                    If applicationCodeLanguage = System.Management.CodeLanguage.VB Then
                                        CSTagCode = tab.VBCode
                                    ElseIf applicationCodeLanguage = System.Management.CodeLanguage.CSharp Then
                                        CSTagCode = tab.CSCode
                                    End If

                                    If CSTagCode IsNot Nothing Then
                                        Me.Section2_Method_Code = CSTagCode.Replace("{ControlName}", ctrlName)
                                    End If
                                End If
                            End If
                            SetCode()
                            ' record the content before any customization change
                            ContentBeforeFromLastSaved = Document.Text
                        Next
                    End If
                End If
            End If

            ' Marks customized nodes before the selection is restored.
            SetTabBackColor()
            Me.populatingMethodsInProgress = False

            ' The chosen node becomes the shared recent name and the current method, so the
            ' SetCode below shows it. With no node, the selection is cleared and SetCode runs for
            ' whatever methodName holds.
            If (Not IsNothing(desiredTreeNode)) Then
                CodeTabs.recentMethodName = desiredTreeNode.Text
                Me.methodName = desiredTreeNode.Text
            End If

            Me.methodTree.SelectedNode = desiredTreeNode
            SetCode()
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' Even when the function fails, the browser receives the current label text in small
            ' type, stored under the current method.
            Me.DocContent = "<span style='font-size:80%'>" + lblUnbuiltApp.Text + "</span>"
            Main.MainForm.WriteToIEDoc(Me.brwDocWindow, Me.DocContent)
            Me.methodTree.ResumeLayout()
            Me.ResumeLayout()
        End Try
    End Function

    ''' <summary>
    ''' The selected node is drawn in white and every other node in black, recursing into child
    ''' nodes.
    ''' </summary>
    Public Sub RestoreTreeNodeColorRecursively(ByVal treeNode As Node)
        If treeNode Is Nothing Then
            Return
        End If

        If Me.methodTree.SelectedNode Is treeNode Then
            treeNode.ForeColor = Color.White
        Else
            treeNode.ForeColor = Color.Black
        End If

        If Not treeNode.Nodes Is Nothing Then

            For Each subNode As Node In treeNode.Nodes
                Me.RestoreTreeNodeColorRecursively(subNode)
            Next

        End If
    End Sub

    ''' <summary>
    ''' Switches the panel to the clicked method. It recolors the nodes, makes the method current
    ''' and shared-recent, loads its document, and enables Reset from the node's customized flag.
    ''' </summary>
    Public Sub treeView_AfterSelect(ByVal tc As TreeControl, ByVal e As NodeEventArgs) Handles methodTree.AfterSelect
        Me.SuspendLayout()
        If (Me.populatingMethodsInProgress) Then
            Return
        End If
        For Each rootNode As Node In Me.methodTree.Nodes
            RestoreTreeNodeColorRecursively(rootNode)
        Next
        Me.methodName = e.Node.Text
        CodeTabs.recentMethodName = e.Node.Text
        SetCode()
        Me.btnReset.Enabled = CBool(e.Node.Tag)

        ' An empty document means the method is not in the generated code, so the build prompt
        ' replaces the editor.
        If Me.Document.Text.Trim() = "" Then
            Me.codeEditor.Visible = False
            Me.lblUnbuiltApp.Visible = True
            Me.lnklblBuildNow.Visible = True
        Else
            Me.codeEditor.Visible = True
            Me.lblUnbuiltApp.Visible = False
            Me.lnklblBuildNow.Visible = False

        End If

        Me.lblDescription.Text = Me.HelpDescription
        ' In documentation mode the browser is refreshed for the newly selected method.
        If Me.btnDoc.Checked Then
            ShowUpdatedDocumentation()
        End If
        Me.lblDescription.Visible = True
        Me.lblDescription.Text = Me.HelpDescription
        Me.lblDescription.Visible = True
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' For each node it switches methodName in turn. A node is marked customized only when its
    ''' Section 1 is non-empty and differs from Section 2 under IsNotPageMethodModified's rules. The
    ''' flag is stored in Tag with a matching tooltip, then the current method is restored and the
    ''' fonts and colors are refreshed.
    ''' </summary>
    Friend Sub SetTabBackColor()
        Dim presentMethodName As String = Me.methodName
        For Each n As Node In Me.methodTree.Nodes
            Me.methodName = n.Text
            If Me.Section1_Method_Code.Trim() <> "" Then
                n.Tag = Not IsNotPageMethodModified()
                n.Tooltip = "Code has already been customized. Click to edit the code."
            Else
                n.Tag = False
                n.Tooltip = "Code has NOT been customized. Click if you wish to customize code."
            End If
        Next n

        Me.methodName = presentMethodName
        UpdateCustomizedIndications()

        If Not Me.methodTree.Nodes Is Nothing Then
            For Each n As Node In Me.methodTree.Nodes
                RestoreTreeNodeColorRecursively(n)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reopens the tab in whichever mode was last used ("Code" or documentation); the tab page is
    ''' hidden while the mode is switched and shown again afterwards.
    ''' </summary>
    Private Sub tpgCodeEditorTab_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles tpgCodeEditorTab.Enter
        Me.tpgCodeEditorTab.SuspendLayout()
        Me.tpgCodeEditorTab.Hide()

        If Main.MainForm.Instance.LastCustomizationItem.Equals("Code") Then
            btnCode_Click(sender, e)
        Else
            btnDoc_Click(sender, e)
        End If
        SetMaximizeRestoreImage()
        Me.tpgCodeEditorTab.Show()
        Me.tpgCodeEditorTab.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Leaving the tab saves pending edits unless the page flagged a code reset; that flag is
    ''' cleared here, so only one Leave is skipped.
    ''' </summary>
    Private Sub tpgCodeEditorTab_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles tpgCodeEditorTab.Leave
        If (Not Main.MainForm.Instance.CurrentDesignAndPreviewPage._WasCodeReset) Then
            SaveUpdatedCode()
        Else
            Main.MainForm.Instance.CurrentDesignAndPreviewPage._WasCodeReset = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the current method in code mode; Reset can be enabled only when Section 1 holds
    ''' customized code.
    ''' </summary>
    Private Sub btnCode_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCode.Click
        SetCode()
        SetCodeRelatedButtons(Not Me.Section1_Method_Code.Trim() = "")
        Main.MainForm.Instance.LastCustomizationItem = "Code"
    End Sub

    Private Sub codeEditor_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles codeEditor.TextChanged
        ' Only user edits on a normal document count. The two leading tabs added by SetCode are
        ' trimmed before comparing, and text equal to Section 2 clears Section 1, so typing the
        ' generated code back counts as uncustomized.
        If Not initializationCodeTabInProgress AndAlso Document.Language IsNot CustomizationTabs.ErrorLang Then
            Dim sb As String = Document.Text.TrimStart(ControlChars.Tab)

            If Section2_Method_Code <> sb Then
                Section1_Method_Code = sb
                btnReset.Enabled = True
            Else
                Section1_Method_Code = ""
                btnReset.Enabled = False
            End If
        End If

        ' Undo, redo and save on the main window follow the editor only while the editor has
        ' focus.
        If codeEditor.Focused Then
            Main.MainForm.Instance.EnableOrDisableRedoButton(Document.UndoRedo.CanRedo)
            Main.MainForm.Instance.EnableOrDisableUndoButton(Document.UndoRedo.CanUndo)
            Main.MainForm.Instance.EnableOrDisableSaveButton(True)
        End If

        ' Customization marks are refreshed after every text change.
        SetTabBackColor()
    End Sub

    ''' <summary>
    ''' Shows Section 1 when it has text, otherwise Section 2, indented by two tabs. When the parsed
    ''' class reports logical errors, a read-only error listing in the error language is shown
    ''' instead. TextChanged and SaveUpdatedCode both ignore documents in that language. Exceptions
    ''' are swallowed.
    ''' </summary>
    Private Sub SetCode()
        Try
            ' Set before the Document.Text assignments below so the TextChanged events they raise
            ' are not taken as user edits.
            initializationCodeTabInProgress = True

            Me.Document.Text = ControlChars.Tab + ControlChars.Tab + Section1_Method_Code
            If Me.Section1_Method_Code.Trim() = "" Then
                Me.Document.Text = ControlChars.Tab + ControlChars.Tab + Section2_Method_Code
            End If

            ' When the method counts as unmodified, Section 2 is replaced by the shown text
            ' without its leading tabs, keeping the stored generated code equal to what the editor
            ' displays.
            If (Me.IsNotPageMethodModified()) Then
                Me.Section2_Method_Code = (Document.Text.TrimStart(ControlChars.Tab))
            End If
            Me.btnReset.Enabled = Not (Me.Section1_Method_Code = Me.Section2_Method_Code)

            Dim item As DesignAndPreviewPage.GotoItem = Me.GotoItem
            If IsNothing(item) Then
                Return
            End If

            Dim pageIsSelected As Boolean = item.customizationType = DesignAndPreviewPage.GotoItemType.PageClass
            Dim parser As CodeParser
            If (pageIsSelected) Then
                parser = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedPageClass()
            Else
                parser = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedControlClass()
            End If

            ' Cleared first so a document left read-only by an earlier error becomes editable once
            ' the errors are gone.
            Me.Document.ReadOnly = False
            ' The error view needs a parser with non-empty contents and at least one logical
            ' error.
            If ((Not parser Is Nothing) AndAlso (Not parser.Contents Is Nothing) AndAlso (Not parser.Contents = "") AndAlso (Not parser.LogicalErrors Is Nothing) AndAlso (parser.LogicalErrors.Count > 0)) Then

                Me.Document.Language = CustomizationTabs.ErrorLang
                Dim errorText As String = ""
                ' Each error goes on its own line, followed by the fixed guidance text.
                For Each line As String In parser.LogicalErrors
                    errorText = errorText + line + vbCrLf
                Next line
                errorText = errorText + "Click Rebuild All to resolve the error" + vbCrLf + "If the error is not resolved, please fix it on Visual Studio"
                Me.Document.Text = errorText
                Me.Document.ReadOnly = True
                btnReset.Enabled = False
            End If
            ' Reassigning the document makes the editor show the current method's document even
            ' when it was created earlier for another key.
            Me.codeEditor.Document = Me.Document
        Catch ex As Exception
        Finally
            initializationCodeTabInProgress = False
        End Try
    End Sub

    ''' <summary>
    ''' Switches to code mode. Reset is enabled only when the caller reports Section 1 code and the
    ''' method counts as modified. The editor is shown only when the document has text; with no tree
    ''' nodes, the prompt is shown without the build link.
    ''' </summary>
    Private Sub SetCodeRelatedButtons(Optional ByVal isFromSection1 As Boolean = False)
        Me.codeEditor.Visible = True
        Me.brwDocWindow.Visible = False
        Me.btnCode.Checked = True
        Me.btnDoc.Checked = False
        Me.btnLaunchDocs.Visible = False
        Me.btnReset.Visible = True

        If isFromSection1 Then
            Me.btnReset.Enabled = True
            If (Me.IsNotPageMethodModified()) Then
                Me.btnReset.Enabled = False
            End If
        Else
            Me.btnReset.Enabled = False
        End If

        codeEditor.LineNumberMarginVisible = DesignerSettings.Current.ShowLineNumbers

        If Me.methodTree.Nodes.Count > 0 Then

            If Me.Document.Text.Trim() = ("") Then
                Me.codeEditor.Visible = False
                Me.lblUnbuiltApp.Visible = True
                Me.lnklblBuildNow.Visible = True
            Else
                Me.codeEditor.Visible = True
                Me.lblUnbuiltApp.Visible = False
                Me.lnklblBuildNow.Visible = False
            End If
        Else
            Me.codeEditor.Visible = False
            Me.lblUnbuiltApp.Visible = True
            Me.lnklblBuildNow.Visible = False
        End If
        Me.lblDescription.Text = Me.HelpDescription
    End Sub


    ''' <summary>
    ''' Saves pending edits first, so switching to the docs cannot lose them. It then builds the
    ''' template path from the item's class kind and the tab's DocLink, and fills the browser.
    ''' </summary>
    Private Sub ShowUpdatedDocumentation()
        SaveUpdatedCode()
        SetDocRelatedButtons()
        Me.DocContent = ""

        Dim pathToDoc As String = ""
        Dim thisTabPage As CustomizationTabs = CustomizationTabs.CustomTabs
        Dim answer As Boolean = False

        Dim item As DesignAndPreviewPage.GotoItem = Me.GotoItem
        If IsNothing(item) Then
            Exit Sub
        End If

        ' Table and record classes each have their own template folder; every other kind uses the
        ' Page folder.
        Select Case item.customizationType
            Case DesignAndPreviewPage.GotoItemType.TableControlClass
                pathToDoc = Lense.CodeTelescopeApplicationFolder + "\DesignerUI\CodeTelescope\MethodsFunctionsProperties\Table Class"
            Case DesignAndPreviewPage.GotoItemType.RecordControlClass
                pathToDoc = Lense.CodeTelescopeApplicationFolder + "\DesignerUI\CodeTelescope\MethodsFunctionsProperties\Record Class"
            Case Else
                pathToDoc = Lense.CodeTelescopeApplicationFolder + "\DesignerUI\CodeTelescope\MethodsFunctionsProperties\Page"
        End Select
        pathToDoc = pathToDoc + Me.DocLink

        'set custom file path
        Dim currentItem As DesignAndPreviewPage.GotoItem = Me.GotoItem
        ' For button-type components, the {FileName} placeholder in the path becomes the
        ' button-specific file, or "Button_Custom_Click.xml" when none is returned.
        If Not cbf Is Nothing AndAlso cbf.IsCompositorExisting(currentItem.ItemName) Then
            Dim comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup = cbf.GetCompositor(currentItem.ItemName, False)
            Dim uiType As String = comp.GetAttribute("Type", Nothing)
            Select Case uiType
                Case "Button", "ImageButton", "LinkButton", "PushButton"
                    Dim docFileName As String = codeTelescopeUserControl.GetButtonFileName(currentItem)
                    If docFileName Is Nothing Then
                        pathToDoc = pathToDoc.Replace("{FileName}", "Button_Custom_Click.xml")
                    Else
                        pathToDoc = pathToDoc.Replace("{FileName}", docFileName)
                    End If
            End Select
        End If

        Me.PopulateDocBrowser(pathToDoc, Me.GotoItem.ItemName)
        Main.MainForm.Instance.LastCustomizationItem = "Docs"

    End Sub

    Private Sub btnDoc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDoc.Click
        ShowUpdatedDocumentation()
    End Sub

    ''' <summary>
    ''' Substitution runs only when the XML path exists; it reads the HTML file beside it. A failed
    ''' substitution is swallowed, leaving DocContent as it was, and a faint footer with the HTML
    ''' path is appended. A missing file shows only the faint path.
    ''' </summary>
    Private Sub PopulateDocBrowser(ByVal filePath As String, ByVal ctrlName As String)
        Dim message As String

        If (Not IsNothing(filePath)) AndAlso (IO.File.Exists(filePath)) Then
            Dim page As String = filePath.Replace(".xml", ".html")
            Try
                Me.DocContent = SubstituteDocContent(filePath, Me.cbf, ctrlName)
            Catch
            End Try

            Me.DocContent = Me.DocContent + "<br>" + "<font color='#EEEEEE' size='1'>" + page + "</font>"
            Main.MainForm.WriteToIEDoc(Me.brwDocWindow, Me.DocContent)
            Me.DocContent() = Me.DocContent
        Else
            message = "<br>" + "<font color='#EEEEEE' size='1'>" & filePath & "</font>"
            Me.DocContent = message

        End If
        Main.MainForm.WriteToIEDoc(Me.brwDocWindow, Me.DocContent)
    End Sub

    ''' <summary>
    ''' Reads the HTML file beside the given XML path and fills its ${...} placeholders from the
    ''' component, its table schema and the page layout. A missing HTML file gives an empty string.
    ''' Each pattern escapes $, { and }, so it matches text such as "${namespace}" literally.
    ''' </summary>
    Friend Shared Function SubstituteDocContent(ByVal contentTemplateXMLPath As String, ByVal cbf As GalvaVik.Designer.Cdf.ComponentDefinition, ByVal ctrlName As String) As String
        Dim comp As GalvaVik.Designer.Cdf.ComponentAttributeGroup = Nothing
        ' When no compositor matches, a name ending in "Row" is retried without those three
        ' characters, so "ProductsTableRow" falls back to "ProductsTable".
        If cbf.IsCompositorExisting(ctrlName) Then
            comp = cbf.GetCompositor(ctrlName, False)
        End If
        Dim page As String = contentTemplateXMLPath.Replace(".xml", ".html")
        Dim messageToEdit As String = ""
        If IO.File.Exists(page) Then
            Dim namespaceString As String = ApplicationFunctions.GetApplicationNamespace()
            messageToEdit = CommonUtils.ReadTextFile(page)
            messageToEdit = Regex.Replace(messageToEdit, "\${namespace\}", namespaceString)
            Dim layoutfile As String = ""
            layoutfile = cbf.GetSelfAttribute("Layout", Nothing)
            ' The layout file's bare name fills both FileName and PageClassName; for example,
            ' layout "ShowOrders.html" gives "ShowOrders". An empty name leaves both placeholders
            ' untouched.
            layoutfile = (New IO.FileInfo(layoutfile)).Name.Replace(".html", "").Replace(".xml", "")
            If layoutfile <> "" Then
                messageToEdit = Regex.Replace(messageToEdit, "\${FileName\}", layoutfile)
                messageToEdit = Regex.Replace(messageToEdit, "\${PageClassName\}", layoutfile)
            End If
            If comp Is Nothing Then
                If ctrlName.EndsWith("Row") Then
                    Dim newCtrlName As String = ctrlName.Substring(0, ctrlName.Length - 3)
                    If cbf.IsCompositorExisting(newCtrlName) Then
                        comp = cbf.GetCompositor(newCtrlName, False)
                    End If
                End If
            End If
            If Not comp Is Nothing Then

                ' A control without its own table uses the table of the container named by
                ' InsideControl.
                Dim tableDisplayName As String = comp.TableName
                If (tableDisplayName Is Nothing) OrElse (tableDisplayName = "") Then
                    If comp.IsAttributePresent("InsideControl") Then
                        Dim compositorInsideControl As GalvaVik.Designer.Cdf.ComponentAttributeGroup = cbf.GetCompositor(comp.GetAttribute("InsideControl", Nothing), False)
                        tableDisplayName = compositorInsideControl.TableName
                    End If
                End If

                ' With no table, the generic "Database Table" is shown; a table unique name is
                ' converted to its plain table name.
                If (tableDisplayName Is Nothing) OrElse (tableDisplayName = "") Then
                    messageToEdit = Regex.Replace(messageToEdit, "\${TableDisplayName\}", "Database Table")
                ElseIf (TableNamingManager.IsTableUniqueName(tableDisplayName)) Then
                    messageToEdit = Regex.Replace(messageToEdit, "\${TableDisplayName\}", _
                                                  TableNamingManager.GetTableNameFromTableUniqueName(tableDisplayName))
                Else
                    messageToEdit = Regex.Replace(messageToEdit, "\${TableDisplayName\}", tableDisplayName)
                End If

                Dim fieldName As String = comp.FieldName
                If (fieldName Is Nothing) OrElse (fieldName = "") Then
                    fieldName = "FieldName"
                End If

                Dim tableDefinition As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = Nothing
                Dim columnDef As GalvaVik.Designer.SchemaManagement.ColumnDefinition = Nothing
                ' Schema lookups may fail; a failure leaves the definitions as Nothing, and the
                ' placeholders then fall back to generic class and field names.
                Try
                    If comp.TableName <> "" Then
                        tableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(comp.TableName)
                        If comp.FieldName <> "" Then
                            columnDef = tableDefinition.GetColumnByAnyName(comp.FieldName)
                        End If
                    End If
                Catch ex As Exception
                End Try

                Dim recordClassName As String = ""
                Dim tableClassName As String = ""
                Dim tableRecordClass As String = ""
                ' Class names follow the table type: a VIEW with code name "Orders" gives
                ' "OrdersView", VIRTUAL gives "OrdersQuery", any other type gives "OrdersTable",
                ' and the record class is "OrdersRecord".
                If Not tableDefinition Is Nothing Then
                    If tableDefinition.TableCodeName <> "" Then
                        If tableDefinition.Type = Definition.TABLETYPES.VIEW Then
                            tableClassName = (tableDefinition.TableCodeName + "View")
                        ElseIf tableDefinition.Type = Definition.TABLETYPES.VIRTUAL Then
                            tableClassName = (tableDefinition.TableCodeName + "Query")
                        Else
                            tableClassName = (tableDefinition.TableCodeName + "Table")
                        End If
                        recordClassName = tableDefinition.TableCodeName + "Record"
                    End If
                End If

                If (recordClassName Is Nothing) OrElse (recordClassName = "") Then
                    messageToEdit = Regex.Replace(messageToEdit, "\${RecordClassName\}", "RecordClass")
                Else
                    messageToEdit = Regex.Replace(messageToEdit, "\${RecordClassName\}", recordClassName)
                End If

                If (tableClassName Is Nothing) OrElse (tableClassName = "") Then
                    messageToEdit = Regex.Replace(messageToEdit, "\${TableClassName\}", "TableClass")
                Else
                    messageToEdit = Regex.Replace(messageToEdit, "\${TableClassName\}", tableClassName)
                End If

                ' The column's display name is preferred; otherwise the component's field name is
                ' used, or the literal "FieldName".
                If Not columnDef Is Nothing Then
                    If (columnDef.DisplayName Is Nothing) OrElse (columnDef.DisplayName = "") Then
                        messageToEdit = Regex.Replace(messageToEdit, "\${FieldName\}", fieldName)
                    Else
                        messageToEdit = Regex.Replace(messageToEdit, "\${FieldName\}", columnDef.DisplayName)
                    End If
                Else
                    messageToEdit = Regex.Replace(messageToEdit, "\${FieldName\}", fieldName)
                End If

                messageToEdit = Regex.Replace(messageToEdit, "\${ControlName\}", ctrlName)
                ' ClassName is "Page" unless the control sits inside a container; inside an item
                ' template, "Row" is appended to the container name.
                Dim className As String = "Page"
                If comp.IsAttributePresent("InsideControl") Then
                    className = comp.GetAttribute("InsideControl", Nothing)
                    If (comp.IsAttributePresent("InsideItemTemplate")) AndAlso _
                        Boolean.Parse(comp.GetAttribute("InsideItemTemplate", Nothing)) Then
                        className = className + "Row"
                    End If
                End If
                messageToEdit = Regex.Replace(messageToEdit, "\${ClassName\}", className)
            End If
        End If
        Return messageToEdit
    End Function

    ''' <summary>
    ''' Documentation mode: the browser and launch button are shown, and the editor and Reset button
    ''' are hidden.
    ''' </summary>
    Private Sub SetDocRelatedButtons()
        Me.brwDocWindow.Visible = True
        Me.codeEditor.Visible = False
        Me.btnDoc.Checked = True
        Me.btnLaunchDocs.Visible = True
        Me.btnLaunchDocs.Enabled = True
        Me.btnCode.Checked = False
        Me.btnReset.Visible = False
    End Sub

    ''' <summary>
    ''' Writes the current documentation, without its print script, to Docs.html in the designer
    ''' folder (UTF-8, replacing any earlier file) and opens it with the system's default handler.
    ''' Any error is ignored.
    ''' </summary>
    Private Sub btnLaunchDocs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLaunchDocs.Click
        If (Not Me.DocContent Is Nothing) AndAlso (Me.DocContent.Trim() <> "") Then
            Try
                Dim docFile As String = SharedUtils.GetDesignerPath("", "") + "\DesignerUI\CodeTelescope\Html\Docs.html"
                If IO.File.Exists(docFile) Then
                    IO.File.Delete(docFile)
                End If

                Dim writer As New IO.StreamWriter(docFile, False, System.Text.Encoding.UTF8)
                Me.DocContent = Main.MainForm.RemovePrintScript(Me.DocContent)
                writer.Write(Me.DocContent)
                writer.Flush()
                writer.Close()
                writer = Nothing

                Process.Start(docFile)

            Catch ex As Exception
            End Try
        End If
    End Sub

    Private Sub btnReset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnReset.Click
        Dim buttonArray As String() = New String(2) {"&Restore", "", "Cancel"}
        Dim buttons As ButtonsForOverwriteMessageBox = New ButtonsForOverwriteMessageBox(buttonArray)
        ' Only Yes changes anything.
        Dim result As DialogResult = MessageBox.Show("Do you want to remove your code customizations and reset this method to its original generated (un-customized) code?", "Confirm Restore", MessageBoxButtons.YesNo, MessageBoxIcon.Question)

        If (result = DialogResult.Yes) Then
            ' Clearing Section 1 makes SetCode show the generated code and makes SaveUpdatedCode
            ' delete the derived method. For a page whose tab page has a Tag,
            ' SetSection1PageMethod first copies Section 2 into Section 1, so the template is
            ' written back instead.
            Me.Section1_Method_Code = ""
            SetSection1PageMethod()
            SetCode()
            SaveUpdatedCode()
            SetTabBackColor()
            SetCodeRelatedButtons(Not Me.Section1_Method_Code.Trim() = "")
        End If

    End Sub

    ''' <summary>
    ''' Enables or disables the doc, code, reset and launch buttons together.
    ''' </summary>
    Private Sub ResetButtons(ByVal showButton As Boolean)
        Me.btnDoc.Enabled = showButton
        Me.btnCode.Enabled = showButton
        Me.btnReset.Enabled = showButton
        Me.btnLaunchDocs.Enabled = showButton
    End Sub

    Private Sub lnklblBuildNow_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnklblBuildNow.Click
        BuildMenuHandler.BuildApplication(False, False, False, False, Nothing, DesignerSettings.Current.UsePreCompilation, Nothing, Nothing, Nothing, False, True, False)
    End Sub

    ''' <summary>
    ''' Continues the page-recreation flow of the current design page.
    ''' </summary>
    Private Sub messageLbl_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles proformaLbl.LinkClicked
        Main.MainForm.Instance.CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
    End Sub

    ''' <summary>
    ''' Maximizes the editor's grid and updates the button image to match; errors are ignored.
    ''' </summary>
    Private Sub btnExpandCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandCollapse.Click
        Try
            Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.MaximizeEditor()
            SetMaximizeRestoreImage()
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' While the grid is maximized the button shows the restore image; otherwise it shows the
    ''' maximize image.
    ''' </summary>
    Private Sub SetMaximizeRestoreImage()
        If (Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1._isMaximized) Then
            btnExpandCollapse.Image = DesignerUI.Main.MainForm.LoadImageResource("CodeEditorRestore.gif")
        Else
            btnExpandCollapse.Image = DesignerUI.Main.MainForm.LoadImageResource("CodeEditorMaximize.gif")
        End If

    End Sub

    Private Sub codeEditor_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles codeEditor.MouseDown
    End Sub

    ''' <summary>
    ''' While the editor has focus, the main toolbar's undo and redo follow the editor's own undo
    ''' history.
    ''' </summary>
    Private Sub codeEditor_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles codeEditor.GotFocus

        Main.MainForm.Instance.EnableOrDisableRedoButton(Document.UndoRedo.CanRedo)
        Main.MainForm.Instance.EnableOrDisableUndoButton(Document.UndoRedo.CanUndo)
        Main.MainForm.Instance.EnableOrDisableSaveButton(True)
    End Sub

    Private Sub codeEditor_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles codeEditor.LostFocus

        ' Undo and redo are handed back to the state manager only while the design tab is selected
        ' and live preview is off.
        If DesignerUI.TabInterface.IsDesignAndPreviewTabSelected(False) Then
            If Not Main.MainForm.Instance.CurrentDesignAndPreviewPage.ShowLivePreview Then
                Main.MainForm.Instance.EnableOrDisableRedoButton(Main.MainForm.Instance.CurrentStateManager.CanRedo)
                Main.MainForm.Instance.EnableOrDisableUndoButton(Main.MainForm.Instance.CurrentStateManager.CanUndo)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes every changed method back, not only the current one. It skips nodes without a code
    ''' item, error documents and documents still equal to their snapshot. Non-empty Section 1 is
    ''' inserted or replaced in the derived class; an empty Section 1 deletes an existing derived
    ''' method. Each change updates the state manager, the parsers, the undo buffer and the
    ''' snapshot. methodName is restored in Finally.
    ''' </summary>
    Friend Sub SaveUpdatedCode()
        Dim n As Node
        Dim presentMethodName As String = methodName
        Try
            For Each n In Me.methodTree.Nodes
                methodName = n.Text

                Dim item As DesignAndPreviewPage.GotoItem = Me.GotoItem

                If IsNothing(item) Then
                    Continue For
                End If

                ' Document is read under the loop's methodName, so this checks that method's own
                ' document.
                If Document.Language Is CustomizationTabs.ErrorLang Then
                    Continue For
                End If
                If Document.Text = ContentBeforeFromLastSaved Then
                    Continue For
                End If

                Dim pageIsSelected As Boolean = (item.customizationType = DesignAndPreviewPage.GotoItemType.PageClass)

                Dim parser As CodeParser
                If (pageIsSelected) Then
                    parser = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedPageClass()
                Else
                    parser = Main.MainForm.Instance.CurrentDesignAndPreviewPage.GetParsedControlClass()
                End If
                If parser Is Nothing Then
                    Continue For
                End If
                Dim changeMade As Boolean = False

                ' The derived class's current code for this method; an empty result means the
                ' method is not defined there yet.
                Dim presentText As String = parser.GetMethodCode(item.ClassName, item.MethodName, False)

                If Not Me.Section1_Method_Code.Trim() = "" Then

                    Dim modifiedText As String = Me.Section1_Method_Code.TrimStart()
                    ' Multi-line code missing its closing line gets one appended. For VB, a first
                    ' line such as "Public Overrides Function Total() As Integer" contains "
                    ' FUNCTION " in upper case, so "End Function" is added when absent. For C#, a
                    ' closing brace is added.
                    If modifiedText.Contains(vbCrLf.ToString) Then

                        Dim firstLine As String = Me.Section1_Method_Code.Substring(0, Me.Section1_Method_Code.IndexOf(vbCrLf))
                        If Document.Language Is CustomizationTabs.VBLang Then
                            If firstLine.ToUpper.Contains(" FUNCTION ") AndAlso Not modifiedText.TrimEnd().EndsWith("END FUNCTION", StringComparison.InvariantCultureIgnoreCase) Then
                                modifiedText += (vbCrLf + ControlChars.Tab + "End Function")
                            ElseIf firstLine.ToUpper.Contains(" SUB ") AndAlso Not modifiedText.TrimEnd().EndsWith("END SUB", StringComparison.InvariantCultureIgnoreCase) Then
                                modifiedText += (vbCrLf + ControlChars.Tab + "End Sub")
                            End If
                        ElseIf Document.Language Is CustomizationTabs.CSLang Then
                            If Not modifiedText.TrimEnd().EndsWith("}") Then
                                modifiedText += (vbCrLf + ControlChars.Tab + "}")
                            End If
                        End If
                    End If

                    ' Absent methods are appended at the class end, indented two tabs and wrapped
                    ' in line breaks. A differing page method is replaced; a differing control
                    ' method is replaced if defined and appended otherwise.
                    If presentText.Trim() = "" Then
                        parser.InsertCodeAtClassEnd(item.ClassName, vbCrLf + ControlChars.Tab + ControlChars.Tab + modifiedText + vbCrLf, False, False, False, False, vbCrLf)
                        changeMade = True
                    ElseIf presentText <> modifiedText Then
                        If pageIsSelected Then
                            parser.ReplaceMethod(item.ClassName, item.MethodName, ControlChars.Tab + ControlChars.Tab + modifiedText + vbCrLf, False, False, False, False)
                        ElseIf parser.IsMethodDefined(item.ClassName, item.MethodName) Then
                            parser.ReplaceMethod(item.ClassName, item.MethodName, ControlChars.Tab + ControlChars.Tab + modifiedText + vbCrLf, False, False, False, False)
                        Else
                            parser.InsertCodeAtClassEnd(item.ClassName, vbCrLf + ControlChars.Tab + ControlChars.Tab + modifiedText + vbCrLf, False, False, False, False, vbCrLf)
                        End If
                        changeMade = True
                    End If
                Else
                    ' An empty Section 1 means no customization, so an existing derived method is
                    ' removed and the base method applies again.
                    If presentText.Trim() <> "" Then
                        parser.DeleteMethod(item.ClassName, item.MethodName, False, False, False, False)
                        changeMade = True
                    End If
                End If

                If changeMade Then
                    SetTabBackColor()
                    If pageIsSelected Then
                        ' Page changes go to the state manager's source code and control changes
                        ' to its control file; the parsers are then refreshed from those.
                        Main.MainForm.Instance.CurrentStateManager.SourceCode = parser.Contents
                    Else
                        Main.MainForm.Instance.CurrentStateManager.ControlFile = parser.Contents
                    End If
                    Main.MainForm.Instance.CurrentDesignAndPreviewPage.SetCodeParser()
                    Dim description As String = "Code Change"
                    ' One "Code Change" undo entry is recorded at the grid's current position, and
                    ' the save context is marked as an edit in progress.
                    Dim actionPosition As CustomDataGrid.Position = New CustomDataGrid.Position(DesignerUI.Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.DataGridEditor1.CurrentGrid.Position)
                    DesignerUI.Main.MainForm.Instance.CurrentStateManager.UpdateUndoBuffer(description, actionPosition, False, False, False)
                    DesignerUI.ContextManager.SaveContext = DesignerUI.ContextManager.SaveState.FileEditInProgress
                    ContentBeforeFromLastSaved = Document.Text
                End If
            Next n
        Finally
            methodName = presentMethodName
        End Try

    End Sub

    ''' <summary>
    ''' Nodes whose Tag is True are drawn in a bold copy of the tree font; all others use the plain
    ''' tree font.
    ''' </summary>
    Private Sub UpdateCustomizedIndications()
        Dim boldFont As Font = New Font(Me.methodTree.Font, FontStyle.Bold)
        For Each n As Node In Me.methodTree.Nodes
            If CBool(n.Tag) Then
                n.NodeFont = boldFont
            Else
                n.NodeFont = Me.methodTree.Font
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes node fonts from each node's Tag through UpdateCustomizedIndications.
    ''' </summary>
    Private Sub SetMethodIsCustomized(ByVal isCustomized As Boolean)
        UpdateCustomizedIndications()
    End Sub

    ''' <summary>
    ''' Returns True when the current method's Section 1 matches Section 2, and False when there is
    ''' no code item. An empty Section 1 against a non-empty Section 2 also gives False. For page
    ''' methods a lenient match is tried first; everything else falls through to the exact
    ''' comparison.
    ''' </summary>
    Friend Function IsNotPageMethodModified() As Boolean
        If Me.GotoItem Is Nothing Then
            Me.SetMethodIsCustomized(False)
            UpdateCustomizedIndications()
            Return False
        End If

        Dim item As DesignAndPreviewPage.GotoItem = Me.GotoItem

        If IsNothing(item) Then
            Me.SetMethodIsCustomized(False)
            UpdateCustomizedIndications()
            Return False
        End If

        If item.customizationType = DesignAndPreviewPage.GotoItemType.PageClass Then
            Dim charIsNull As Boolean = False
            ' The page comparison trims both sections and turns CRLF into LF before comparing
            ' character by character, so "Sub A()\r\nEnd Sub  " matches "Sub A()\nEnd Sub".
            Dim chars1 As Array = Me.Section1_Method_Code.Trim.Replace(vbCrLf, vbLf).ToCharArray
            Dim chars2 As Array = Me.Section2_Method_Code.Trim.Replace(vbCrLf, vbLf).ToCharArray

            If chars1.Length <> chars2.Length Then
                charIsNull = True
            Else
                For n As Integer = 0 To chars1.Length - 1
                    Dim letterChar1 As Char = CType(chars1.GetValue(n), Char)
                    Dim letterChar2 As Char = CType(chars2.GetValue(n), Char)
                    If Not letterChar1.Equals(letterChar2) Then
                        charIsNull = True
                        Exit For
                    End If
                Next

            End If
            If Not charIsNull Then
                Me.SetMethodIsCustomized(True)
                UpdateCustomizedIndications()
                Return True
            End If
        End If

        ' Exact, case-sensitive comparison; a control method differing only in line endings counts
        ' as modified.
        Dim methodModified As Boolean = Me.Section1_Method_Code <> Me.Section2_Method_Code

        Me.SetMethodIsCustomized(methodModified)
        UpdateCustomizedIndications()
        Return Not methodModified
    End Function


    ''' <summary>
    ''' Only for a page method, and only when the editor tab page carries a Tag: Section 1 takes
    ''' Section 2's text, so a reset writes the template back instead of deleting the method.
    ''' </summary>
    Private Sub SetSection1PageMethod()
        If Me.tpgCodeEditorTab.Tag Is Nothing Then
            Exit Sub
        End If
        Dim item As DesignAndPreviewPage.GotoItem = Me.GotoItem

        If IsNothing(item) Then
            Exit Sub
        End If
        Dim pageIsSelected As Boolean = (item.customizationType = DesignAndPreviewPage.GotoItemType.PageClass)
        If pageIsSelected Then
            Me.Section1_Method_Code = Me.Section2_Method_Code
        End If
    End Sub
End Class
End Namespace
