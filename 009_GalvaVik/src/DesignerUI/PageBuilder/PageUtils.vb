' Shared helpers for the page designer. They keep page and panel definitions in step with
' component definition (CBF) data, hand out unique control names, migrate older page definitions,
' and check read-only files before file operations. Names are reserved through Hashtables of
' upper-cased keys: layouts and panels are scanned into a master dictionary of names already
' taken, and GetUniqueCustomName and AddToCustomNames read and extend that table. Migration runs
' in a fixed order: ProcessPageDefinition_Before_6_2_0 calls ProcessPanelControl for older
' component definitions, then UpdatePanelfromCBF for each panel, which prunes, refreshes and
' appends that panel's children from the compositors. Every copy, move or delete goes through
' IsWriteAllowed or IsWriteAllowedWithCancel, which weigh IgnoreFile, the main form's overwrite
' setting and, if needed, an overwrite dialog. The class's own shared state is the lazily built
' panel style table and two fixed ignore lists.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports System.IO
Imports System.Text
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions
Imports System.Management
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Web.UI
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Definition
Imports GalvaVik.Designer.Cdf.Generated
Imports GalvaVik.Designer.Cdf.ComponentDefinitionTypes
Imports GalvaVik.Designer.CommonUtils
Imports GalvaVik.Designer.PanelTemplateManager
Imports GalvaVik.Designer.SchemaManagement
Imports BaseClasses.Utils
Imports BaseClasses.Utils.StringUtils
Imports GalvaVik.Designer.Cdf
Imports ComponentDefinition = GalvaVik.Designer.Cdf.ComponentDefinition
Imports QueryDefinitionType = GalvaVik.Designer.QueryDefinitionType
Imports WhereClauseType = GalvaVik.Designer.WhereClauseType
Imports AliasType = GalvaVik.Designer.AliasType
Imports AttributeType = GalvaVik.Parser.AttributeType

Namespace DesignerUI.PageBuilder
    ''' <summary>
    ''' Every member is Shared, so the class is never instantiated. Callers reach the helpers
    ''' through the class name, and the only state that survives between calls is the style table
    ''' and the two ignore lists declared near the end.
    ''' </summary>
    Class PageUtils

        Friend Const EmailableHeader As String = "EmailHeader"
        Friend Const PrintableHeader As String = "PrintHeader"

        ''' <summary>
        ''' Cache of panel prototypes keyed by upper-cased style name, shared by all callers once
        ''' GetPanelProtoTypeForStyle has filled it. It is created once and never rebuilt, so a
        ''' style file that reads back as Nothing or with no panels leaves it empty for the rest of
        ''' the process. If reading the file throws before the table exists, it stays Nothing and
        ''' the next lookup tries the file again.
        ''' </summary>
        Friend Shared globalStyleList As Hashtable

        ''' <summary>
        ''' Ten is also the default cap that GetTextForReadOnlyWarningMultipleFiles applies when it
        ''' lists file names in its message.
        ''' </summary>
        Friend Const MAXIMUM_FILES_IN_DIALOG As Integer = 10

        'Get the prototype of the panel based on the style of the panel.
        Friend Shared Function GetPanelProtoTypeForStyle(ByVal styleName As StyleNameEnum) As PanelControl
            ' The enum overload uses the member's name as text, so both overloads reach the same
            ' case-insensitive lookup in the string overload.
            Return GetPanelProtoTypeForStyle(styleName.ToString())
        End Function

        'Get the prototype of the panel based on the style of the panel.
        Friend Shared Function GetPanelProtoTypeForStyle(ByVal styleNameAsString As String) As PanelControl
            ' Looks up a panel prototype by style name, ignoring case. Any exception, whether from
            ' reading the style file or from the lookup, is swallowed and reported as Nothing,
            ' which is also the result for an unknown style, so callers can't tell the two cases
            ' apart.
            Try

                'Load the panelstyles.xml as a Pagedefinition object for the first time
                If PageUtils.globalStyleList Is Nothing Then
                    ' PanelStyles.xml in the designer folder is parsed as an ordinary page
                    ' definition, and its panels become the prototypes.
                    Dim xmlFileInfo As FileInfo = New FileInfo(SharedUtils.GetDesignerPath("", "PanelStyles.xml"))
                    Dim panelStylepageDef As PageDefinition = PageDefinition.GetFromXML(xmlFileInfo)

                    ' The table is assigned before it is filled. A definition that comes back as
                    ' Nothing or with no panels therefore still leaves an empty table, and later
                    ' calls skip the file read.
                    PageUtils.globalStyleList = New Hashtable

                    If panelStylepageDef Is Nothing Then
                    ElseIf panelStylepageDef.Panels.Length = 0 Then
                    Else
                        ' When two panels share a style name, the first one read wins. The
                        ' Contains test skips later duplicates, so Hashtable.Add never throws on a
                        ' repeated key.
                        For Each panelDef As PanelControl In panelStylepageDef.Panels
                            If Not PageUtils.globalStyleList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(panelDef.StyleName.ToString())) Then
                                'we will shared this globalStyleList across all ViewGenerator objects.
                                PageUtils.globalStyleList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelDef.StyleName.ToString()), panelDef)
                            End If
                        Next
                    End If
                End If

                ' The stored keys and the probe both go through InvariantUCase, so grid, Grid and
                ' GRID all find the same entry.
                If PageUtils.globalStyleList.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(styleNameAsString)) Then

                    Dim style As PanelControl = CType(PageUtils.globalStyleList.Item(BaseClasses.Utils.StringUtils.InvariantUCase(styleNameAsString)), PanelControl)
                    Return style 'we find the panel style
                End If
            Catch e As Exception

            End Try
            Return Nothing 'if not, we will return nothing
        End Function

        ''' <summary>
        ''' Checks for presence of the paths to the corresponding aspx/ascx/masterpage files.
        ''' If these paths exist, it implies the corresponding html/xml file has been finalized.
        ''' </summary>
        ''' <param name="layoutPath">ALWAYS pass the ".xml" or ".html" file ending version of the file.</param>
        ''' <returns> Boolean value</returns>
        ''' <remarks></remarks>
        Friend Shared Function IsPageBuilt(ByVal layoutPath As String) As Boolean
            ' A layout counts as built when generated code-behind or master files sit beside it;
            ' the code-behind suffix depends on the application's code language. Worked example
            ' for a VB application: Orders.xml counts as built when Orders.aspx.vb, Orders.ascx.vb
            ' or Orders.master exists in the same folder. Orders.html counts as built only through
            ' Orders.aspx.vb or Orders.ascx.vb.
            If File.Exists(layoutPath) Then
                ' The suffix stays empty for a language other than C# or VB. In that case the
                ' checks below look for bare .aspx and .ascx siblings.
                Dim extension As String = ""
                Select Case AppInfoSettings.Current().GetCodeLanguageFromString()
                    Case CodeLanguage.CSharp
                        extension = ".cs"
                    Case CodeLanguage.VB
                        extension = ".vb"
                End Select

                ' A path with any other extension is redirected to its layout file through
                ' FileManager: the CBF path is tried first, then the layout path.
                If Not layoutPath.ToLowerInvariant.EndsWith(".html") AndAlso Not layoutPath.ToLowerInvariant.EndsWith(".xml") Then
                    ' If the caller passes us other extension than .html, lets see if we can find .html file 
                    ' if not .xml file.
                    Dim LocalLayoutPath As String = FileManager.GetCBFFilePath(layoutPath, True)
                    If LocalLayoutPath Is Nothing Then
                        LocalLayoutPath = FileManager.GetLayoutFilePath(layoutPath, True)
                    End If

                    ' if its not there, don't bother checking.
                    If LocalLayoutPath Is Nothing Then
                        ' With no layout file to compare against, the page is reported as built,
                        ' so callers treat it as nothing to do.
                        Return True
                    End If

                    ' We found the appropriate layout file, let's take from here.
                    layoutPath = LocalLayoutPath
                End If
                'Check for the 10+ versions of implementing by considering page format and language as /<format><.cs/.vb>
                If layoutPath.ToLowerInvariant.EndsWith(".html") Then
                    ' Only .xml layouts can count as built through a .master sibling. For .html
                    ' layouts, only page or user-control code-behinds count.
                    If (File.Exists(layoutPath.Replace(".html", ".aspx" & extension))) Then
                        Return True
                    End If
                    If (File.Exists(layoutPath.Replace(".html", ".ascx" & extension))) Then
                        Return True
                    End If
                ElseIf layoutPath.ToLowerInvariant.EndsWith(".xml") Then
                    If (File.Exists(layoutPath.Replace(".xml", ".aspx" & extension))) Then
                        Return True
                    End If
                    If (File.Exists(layoutPath.Replace(".xml", ".ascx" & extension))) Then
                        Return True
                    End If

                    If (File.Exists(layoutPath.Replace(".xml", ".master"))) Then
                        Return True
                    End If
                End If

                ' The layout exists but none of the generated siblings do, so the page still needs
                ' building.
                Return False
            ElseIf (layoutPath.ToLowerInvariant().EndsWith(".xml") OrElse layoutPath.ToLowerInvariant().EndsWith(".html")) Then
                Return True
            End If

            Return False
        End Function

#Region " Bind Properties Main Code "

        ' Purpose: This function parses the attributes in the third party control and creates a code block from the information.
        Friend Shared Function PanelCodeForthirdPartyControl(ByVal pt As PanelTemplate, ByVal MasterDictionary As Hashtable, _
                                    ByVal ComponentBinding As ComponentDefinition) As CodeBlock

            ' Turns a third-party control's XML panel template into one CodeBlock. It reserves
            ' unique names in MasterDictionary for the template's UniqueId substitutions and for
            ' the block itself, then renders the template through PanelBuilder. It returns Nothing
            ' when the path can't be read, when the extension isn't exactly .xml, or when the
            ' customization has no Customizations.
            Dim codeSubstitutions As ArrayList
            Dim isCodeFromTemplate As Boolean
            Dim fileInfo As FileInfo
            Dim relativeFilePath As String
            Dim codeFragments As ArrayList
            Dim customName As String
            Dim group As String
            Dim codeFragment As CodeFragment

            Try
                ' The FileInfo constructor throws on a malformed path; that case and any other
                ' extension both yield Nothing. The extension test is case-sensitive, so a file
                ' ending in .XML is turned away here.
                fileInfo = New FileInfo(pt.FilePath)
                If fileInfo.Extension <> ".xml" Then
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try

            Dim LookupNewCustomName As New Hashtable
            ' The CodeCustomization built from the template file supplies ControlName,
            ' Substitutions and the HTML fragments that drive the rest of the method.
            Dim CS As New CodeCustomization(fileInfo)

            If IsNothing(CS.Customizations) Then
                Return Nothing
            End If

            customName = CS.ControlName
            If IsNothing(customName) Then
                ' A template without its own control name gets a default from the naming policy.
                ' That name is written back onto the customization, so it carries the name from
                ' here on.
                customName = NamingPolicy.GetCustomDefaultName(fileInfo)
                CS.ControlName = customName
            End If

            codeSubstitutions = CS.Substitutions

            ' This assigns the caller's MasterDictionary itself, not a copy, because Hashtable is
            ' a reference type. Every name reserved below therefore stays reserved for the
            ' caller's later calls.
            LookupNewCustomName = MasterDictionary

            ' Create New Substitutions for data that will be shared between the design time and run time code.
            Dim masterSubstitutions As Hashtable
            masterSubstitutions = New Hashtable
            '68590 - Need to rethink duplicate substitutions logic. Should we allow duplicate substitions across different scopes?
            '        For eg: all Literals append in the aspx code irrespective of the scope. If multiple panels include Literals,
            '        We at the moment only one substitution is allowed for the name. Which I feel is a incorrect approach.
            Dim alreadyFoundSubstitutions As Hashtable
            ' Maps each substitution's default value to its new unique name, and this map is
            ' handed to the CodeBlock. A second substitution with the same default value is
            ' reported to the user and left out of both maps.
            alreadyFoundSubstitutions = New Hashtable

            For Each cSubstitution As CodeSubstitution In codeSubstitutions 'we will now go through each of the substitution
                ' Only substitutions typed UniqueId are renamed; other substitution types are
                ' skipped and get no entry in either map.
                If cSubstitution.TypeParam = "UniqueId" Then 'we will assume that all the substitution will be with unique id from now on

                    Dim oldName As String
                    Dim defaultValue As String
                    oldName = cSubstitution.NameParam
                    defaultValue = cSubstitution.DefaultValue
                    If defaultValue Is Nothing OrElse defaultValue = "" Then
                        ' With no default value, the substitution's own name becomes the base for
                        ' its unique name.
                        defaultValue = oldName
                    End If

                    Dim newName As String

                    ' Example: with DEFAULT and DEFAULT2 already in the dictionary, a default
                    ' value of Default first hits DEFAULT, then Default2 hits DEFAULT2, and the
                    ' result is Default3.
                    newName = GetUniqueCustomName(1, defaultValue, LookupNewCustomName)

                    ' The name is reserved before the duplicate check. A substitution rejected as
                    ' a duplicate therefore still uses up its unique name.
                    AddToCustomNames(newName, LookupNewCustomName)

                    If alreadyFoundSubstitutions.Contains(defaultValue) Then
                        ' MsgBox shows a modal message in the middle of generation. After the user
                        ' closes it, the loop carries on with the next substitution.
                        MsgBox(defaultValue & " is a duplicate substitution in the code, which is not allowed.")
                    Else
                        alreadyFoundSubstitutions.Add(defaultValue, newName)

                        ' Add these substitutions to the masterSubstitutions to be shared between design time and run time code
                        If Not masterSubstitutions.Contains(newName) Then
                            ' masterSubstitutions maps each new name to itself, and
                            ' PanelBuilder.GetHTML receives it as the set of shared substitution
                            ' names.
                            masterSubstitutions.Add(newName, newName)
                        End If
                    End If
                End If
            Next

            ' The template's path relative to the designer folder is stored on the CodeBlock.
            relativeFilePath = FileUtils.GetRelativePathFromFullPath(SharedUtils.GetDesignerPath("", ""), pt.FilePath)
            group = Nothing

            codeFragments = New ArrayList

            isCodeFromTemplate = False   ' false = can parse code from end-user code; 
            'true = must parse code form the XSL template

            codeFragments = CS.HTML

            ' PanelProperties is built on the same MasterDictionary that the reservations above
            ' went into.
            Dim PnlProps As New PanelProperties(MasterDictionary)

            For Each codeFragment In codeFragments
                ' Each fragment's block gets a fresh unique name based on the control name,
                ' reserved in MasterDictionary straight away. For example, Grid becomes Grid2 when
                ' GRID is taken.
                Dim block As CodeBlock

                'create a new codeBlock and take the content out of the code fragment
                customName = GetUniqueCustomName(1, customName, MasterDictionary)
                AddToCustomNames(customName, MasterDictionary)

                ' group starts as Nothing and is then set to whatever group the new block reports.
                ' The substitution map passed in is the default-value-to-new-name table built
                ' above.
                block = New CodeBlock(customName, group, relativeFilePath, alreadyFoundSubstitutions, True)

                group = block.Group

                ' While PanelBuilder runs, the template's Content is set to the empty fragment
                ' text, and right after rendering it is set to Nothing. The rendered HTML lives
                ' only on the fragment and the block.
                codeFragment.UpdatedCode = ""
                pt.Content = codeFragment.UpdatedCode
                PnlProps.PanelTemplateObj = pt

                Dim pb As New PanelBuilder(PnlProps, ComponentBinding)
                ' Rendering uses the unique substitution names and the template's own device size.
                codeFragment.UpdatedCode = pb.GetHTML(masterSubstitutions, PnlProps.PanelTemplateObj.DeviceSize)
                pt.Content = Nothing

                block.Content = codeFragment.UpdatedCode
                ' The Return sits inside the loop, so only the first HTML fragment is rendered. An
                ' empty fragment list falls through to Nothing.
                Return block

            Next
            Return Nothing
        End Function

#End Region

#Region " Create New Unique Custom Names "

        ''' <summary>
        ''' Finds the first free name by recursion. It tries the plain name first, then the name
        ''' followed by 2, 3 and so on, each checked against upper-cased keys. index is the last
        ''' suffix tried, so callers pass 1 and the first suffix is 2. Example: Button with BUTTON
        ''' and BUTTON2 taken returns Button3. The lookup is only read here; AddToCustomNames
        ''' reserves the result.
        ''' </summary>
        Friend Shared Function GetUniqueCustomName(ByVal index As Integer, ByVal name As String, _
                ByRef lookup As Hashtable, Optional ByVal trialname As String = "") As String
            ' An empty trial name means this is the first call, so the bare name is tried first.
            If trialname = "" Then
                trialname = name
            End If

            If (lookup.Contains(BaseClasses.Utils.StringUtils.InvariantUCase(trialname))) Then
                index = index + 1
                ' Suffixes are added to the original name, not to the previous trial, so the names
                ' go Button2, Button3 rather than Button23.
                trialname = GetUniqueCustomName(index, name, lookup, name & index)
            End If

            Return trialname
        End Function

        ''' <summary>
        ''' Marks a name as taken by storing its upper-cased form with the value 1. Assigning
        ''' through the indexer instead of Add means a name that is already there is overwritten
        ''' rather than throwing.
        ''' </summary>
        Friend Shared Sub AddToCustomNames(ByVal name As String, ByRef lookup As Hashtable)
            Dim key As String
            key = BaseClasses.Utils.StringUtils.InvariantUCase(name)
            lookup(key) = 1
        End Sub

#End Region

#Region " Bind Properties "

        ''' <summary>
        ''' Opens the binding wizard on the last used tab, with no starting node, and returns
        ''' whether the user applied a binding. Exceptions go to the shared handler and give False.
        ''' </summary>
        Friend Shared Function Properties() As Boolean
            Try

                Dim BindApplied As Boolean = False

                If BindApplied = False Then
                    Return Bind(Nothing, True, BindingWizard.StartingTab.ControlType, BindingWizard.BindingMode.DefaultMode, False)
                End If

                Return BindApplied
            Catch ex As Exception
                PagePropertiesPageUtils.HandleException(ex)
                Return False
            Finally

            End Try

        End Function

        ''' <summary>
        ''' Shows the binding wizard modally for the current page and returns True only when the
        ''' user closes it with OK. On OK, the Finally block saves the state manager's files after
        ''' the return value is already set. On an exception, the handler reports it and False is
        ''' returned without saving.
        ''' </summary>
        Friend Shared Function Bind(Optional ByVal InitialNode As String = Nothing, Optional ByVal UseLastTab As Boolean = True, _
            Optional ByVal StartingTab As BindingWizard.StartingTab = BindingWizard.StartingTab.ControlType, Optional ByVal bindMode As BindingWizard.BindingMode = BindingWizard.BindingMode.DefaultMode, Optional ByVal expandSelectedBinderTreeNode As Boolean = False) As Boolean
            Dim appliedBind As Boolean = False 'No bind yet
            Try
                Dim wizard As BindingWizard
                Dim _mode As BindingWizard.BindingMode
                Dim tab As BindingWizard.StartingTab
                ' InitialNode picks the wizard's starting tree node; Nothing opens without a
                ' preselected node.
                Dim node As String = InitialNode
                wizard = New BindingWizard
                _mode = BindingWizard.BindingMode.Advanced
                ' With UseLastTab, the tab comes from the tab the main form remembers, falling
                ' back to Bindings when none is stored. Otherwise StartingTab is used as given.
                If Not UseLastTab Then
                    tab = StartingTab
                Else
                    If (Not IsNothing(DesignerUI.Main.MainForm.Instance.LastBinderTab)) Then
                        tab = DesignerUI.Main.MainForm.Instance.LastBinderTab
                    Else
                        tab = BindingWizard.StartingTab.Bindings
                    End If
                End If

                If DesignerUI.Main.MainForm.Instance.CurrentStateManager.CDF IsNot Nothing Then
                    ' The wizard opens on the state manager's XML file, starting at InitialNode if
                    ' one was given. expandSelectedBinderTreeNode is passed straight through.
                    wizard.Open(DesignerUI.Main.MainForm.Instance.CurrentStateManager.XMLFilePath, 650, node, _mode, tab, expandSelectedBinderTreeNode)
                Else
                    wizard.Open(DesignerUI.Main.MainForm.Instance.CurrentStateManager.XMLFilePath, 650, node, _mode, tab, expandSelectedBinderTreeNode)
                End If

                'Save the component binder info only if the user clicks on the OK button
                If (wizard.DialogResult = DialogResult.OK) Then
                    appliedBind = True
                End If

                Return appliedBind

            Catch ex As Exception
                PagePropertiesPageUtils.HandleException(ex)
                Return False
            Finally
                If appliedBind Then
                    ' Saving in Finally makes it run after Return has set the result. An exception
                    ' thrown by the save isn't handled by the Catch above and reaches the caller.
                    DesignerUI.Main.MainForm.Instance.CurrentStateManager.StoreStateToFiles(True, "")
                End If

            End Try
        End Function


#End Region

        'internal stub to populate a arraylist of components for a specific page/pagepanel/panel
        ''' <summary>
        ''' Collects the panel and all components inside it, including those of nested tables and records.
        ''' </summary>
        ''' <param name="panelName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function SelectAllPanelComponents(ByVal panelName As String, ByVal cbf As ComponentDefinition) As ArrayList
            ' Returns Nothing, not an empty list, when the panel has no compositor.
            If Not cbf.IsCompositorExisting(panelName) Then Return Nothing

            ' Walks the panel's component tree breadth first. Each pass adds one container, then
            ' every component whose InsideControl names it; Record and Table children are queued
            ' and become containers in later passes. Example: panel P with child A and table T,
            ' where T holds B, yields P, A, T, B.
            Dim group As ComponentAttributeGroup = cbf.GetCompositor(panelName, False)
            Dim ret As New ArrayList

            ' Queue of Record and Table groups still to expand. They go into the result only when
            ' their own pass begins, which keeps each container ahead of its children.
            Dim TableRecord As New ArrayList

            Do
                'Add to ret and remove from TableRecord
                If TableRecord.Count > 0 Then
                    ' Takes the oldest queued container. ArrayList.Remove drops the first matching
                    ' entry, which is this one.
                    group = CType(TableRecord(0), ComponentAttributeGroup)
                    TableRecord.Remove(group)
                End If

                ret.Add(group)

                Dim al As ArrayList = New ArrayList
                ' Children are found through an InsideControl attribute equal to the container's
                ' Name attribute.
                al.Add(New NameValuePair("InsideControl", group.GetAttribute("Name", Nothing)))
                Dim l As IList = cbf.SelectCompositors(al)
                For Each g As ComponentAttributeGroup In l
                    ' Groups already collected are skipped, so a group reached twice isn't listed
                    ' twice in the result.
                    If Not ret.Contains(g) Then
                        Dim t As String
                        t = g.GetAttribute("Type", Nothing)
                        If t = "Record" OrElse t = "Table" Then
                            TableRecord.Add(g)
                        Else
                            ret.Add(g)
                        End If
                    End If
                Next
            Loop While TableRecord.Count > 0

            Return ret
        End Function

        ''' <summary>
        ''' Tells us if ordersort is required or not. It return matching control type on the basis of control name passed.
        ''' </summary>
        ''' <param name="panelStyle"></param>
        ''' <returns>Matching OrderSort Control type</returns>
        ''' <remarks></remarks>
        Friend Shared Function ShouldGenerateOrderSort(ByVal panelStyle As String) As Boolean
            ' Delegates to AppWizardUtils. UpdatePanelfromCBF combines it with the modern-family
            ' flag to choose between sortable headers and hyperlink headers for FieldSort labels.
            Return AppWizardUtils.ShouldGenerateOrderSort(panelStyle)
        End Function

        '13632, update component information to matching panel as it was in GalvaVik 5.0 universe.
        Friend Shared Sub UpdatePanelfromCBF(ByVal pageDef As PageDefinition, ByVal panel As PanelControl, ByVal ComponentDef As ComponentDefinition)
            ' Syncs the page definition and one panel with the component definition in a fixed
            ' order: page attributes, the panel list, the panel's own properties and query,
            ' removal or refresh of its existing children, and finally addition of children found
            ' only in the CBF. A missing page or component definition makes this a no-op. Any
            ' later exception goes to the shared handler, and every update made before it stays in
            ' place.
            If pageDef Is Nothing Then
                Return
            End If

            If ComponentDef Is Nothing Then
                Return
            End If

            ' Read once up front; later it decides whether FieldSort labels become OrderSort
            ' headers.
            Dim isModernFamily As Boolean = SharedUtils.IsModernFamily()
            Dim cbf As ComponentDefinition = ComponentDef

            Try
                'Migrate page settings here.
                If (pageDef.Self IsNot Nothing) Then
                    'Description
                    If (ComponentDef.IsSelfAttributeExisting("Description")) Then
                        ' Each page attribute is copied only when the CBF has it, so an absent
                        ' attribute leaves the page definition's current value alone.
                        pageDef.Self.Description = ComponentDef.GetSelfAttribute("Description", Nothing)
                    End If
                    'DisplayName
                    If (ComponentDef.IsSelfAttributeExisting("DisplayName")) Then
                        pageDef.Self.DisplayName = ComponentDef.GetSelfAttribute("DisplayName", Nothing)
                    End If
                    'GenerateDirectory
                    If (ComponentDef.IsSelfAttributeExisting("GenerateDirectory")) Then
                        pageDef.Self.GenerateDirectory = ComponentDef.GetSelfAttribute("GenerateDirectory", Nothing)
                    End If
                    'DeviceSize
                    If (ComponentDef.IsSelfAttributeExisting("DeviceSize")) Then
                        pageDef.Self.DeviceSize = ComponentDef.GetSelfAttribute("DeviceSize", Nothing)
                    End If
                    'Layout
                    If (ComponentDef.IsSelfAttributeExisting("Layout")) Then
                        pageDef.Self.Layout = ComponentDef.GetSelfAttribute("Layout", Nothing)
                    End If
                    'Name
                    If (ComponentDef.IsSelfAttributeExisting("Name")) Then
                        pageDef.Self.Name = ComponentDef.GetSelfAttribute("Name", Nothing)
                    End If
                    'Type
                    If (ComponentDef.IsSelfAttributeExisting("Type")) Then
                        pageDef.Self.Type = ComponentDef.GetSelfAttribute("Type", Nothing)
                    End If
                End If

                ' A panel survives if the CBF has a compositor of the same name, or if it is a
                ' placeholder or a blank panel. All other panels are dropped from the page.
                Dim validPanels As New ArrayList
                'when we load from CBF, we may find more panel in pageDef than we have cbf, so update the Page definition.
                If pageDef.Panels IsNot Nothing AndAlso pageDef.Panels.Length <> 0 Then
                    For Each eachPanelDef As PanelControl In pageDef.Panels
                        If cbf.IsCompositorExisting(eachPanelDef.Name) Then
                            validPanels.Add(eachPanelDef)
                            '13632, placeholder and blank panels are kept: there is no way to figure out whether
                            '       the panel was added by the user or is a leftover of a bug
                        ElseIf eachPanelDef.IsPlaceHolder Then
                            validPanels.Add(eachPanelDef)
                        ElseIf PanelTemplateManager.IsBlankPanel(eachPanelDef.PanelType) Then
                            validPanels.Add(eachPanelDef)
                        End If
                    Next

                    ' ArrayList.ToArray with the element type builds a typed array, which
                    ' DirectCast can then turn into the PanelControl array the property needs.
                    pageDef.Panels = DirectCast(validPanels.ToArray(GetType(PanelControl)), PanelControl())
                Else
                    ' A page with no panels ends the sync here, before any panel-level work, so
                    ' the panel argument is left untouched.
                    Exit Sub
                End If

                'compair pageDef.panels with cdf to synchronize panel-properly.
                If pageDef.Panels.Length = 0 OrElse panel Is Nothing Then
                    ' The panel argument is updated only when the page still has panels after
                    ' pruning and the panel isn't Nothing.
                    Exit Sub
                End If

                ' Panel properties are refreshed only when the CBF has a compositor named after
                ' the panel. The children are reconciled below either way.
                If cbf.IsCompositorExisting(panel.Name) Then
                    Dim compositor As ComponentAttributeGroup = cbf.GetCompositor(panel.Name, False)

                    'page size
                    If compositor.IsPropertyExists("PageSize", False) Then
                        ' PageSize is stored as text in the CBF and converted to an unsigned
                        ' integer. A non-numeric or negative value throws and ends the whole sync
                        ' through the handler.
                        panel.PageSize = Convert.ToUInt32(compositor.GetPropertyString("PageSize", False, Nothing))
                    End If

                    'default sort
                    If compositor.IsPropertyExists("DataReaderSortBy", False) Then
                        ' When absent, the sort orders, data source and data source argument are
                        ' reset to an empty string. PageSize and HideDataUntilSearched instead
                        ' keep their old values.
                        panel.DefaultSortOrder = compositor.GetPropertyString("DataReaderSortBy", False, Nothing)
                    Else
                        panel.DefaultSortOrder = ""
                    End If

                    If compositor.IsPropertyExists("DataReaderAlwaysSortBy", False) Then
                        panel.SecondarySortOrder = compositor.GetPropertyString("DataReaderAlwaysSortBy", False, Nothing)
                    Else
                        panel.SecondarySortOrder = ""
                    End If

                    'HideDataUntilSearched
                    If compositor.IsPropertyExists("HideDataUntilSearched", False) Then
                        ' Convert.ToBoolean accepts True or False text in any case; any other text
                        ' throws and ends the sync.
                        panel.HideDataUntilSearched = Convert.ToBoolean(compositor.GetPropertyString("HideDataUntilSearched", False, Nothing))
                    End If

                    If compositor.IsPropertyExists("InternalUse:DataSource", False) Then
                        panel.DataSource = compositor.GetPropertyString("InternalUse:DataSource", False, Nothing)
                    Else
                        panel.DataSource = ""
                    End If

                    If compositor.IsPropertyExists("InternalUse:DataSourceArg", False) Then
                        panel.DataSourceArg = compositor.GetPropertyString("InternalUse:DataSourceArg", False, Nothing)
                    Else
                        panel.DataSourceArg = ""
                    End If

                    ' Child and parent links are cleared, and the queries are replaced wholesale
                    ' with the compositor's queries.
                    panel.RemoveChild()
                    panel.RemoveParent()
                    panel.SetQuery(compositor.GetQuerys())
                    ' A query definition is copied only when it maps to at least one where clause
                    ' or table alias. Otherwise HasQueryDefinition and QueryDefinition keep their
                    ' earlier values.
                    If compositor.HasQueryDefinition() Then
                        Dim qdef As QueryDefinition = compositor.GetQueryDefinition()

                        Dim whereClauseList As New ArrayList
                        Dim tableAliaseList As New ArrayList

                        whereClauseList = QueryStep.MapWhereClauseFromCBF(qdef)
                        tableAliaseList = QueryStep.MapTableAliasFromCBF(qdef)

                        If (whereClauseList.Count > 0) OrElse (tableAliaseList.Count > 0) Then
                            panel.HasQueryDefinition = True
                            ' A fresh QueryDefinitionType replaces any earlier one, and only
                            ' non-empty lists are assigned. An empty list therefore leaves that
                            ' array as Nothing on the new definition.
                            panel.QueryDefinition = New QueryDefinitionType

                            If whereClauseList.Count <> 0 Then
                                panel.QueryDefinition.WhereClause = DirectCast(whereClauseList.ToArray(GetType(WhereClauseType)), WhereClauseType())
                            End If

                            If tableAliaseList.Count <> 0 Then
                                panel.QueryDefinition.TableAliases = DirectCast(tableAliaseList.ToArray(GetType(AliasType)), AliasType())
                            End If
                        End If
                    End If
                End If

                '------------------------------------------------------------
                '2.FieldValues (The order of the resetting is: 
                'FieldValueStyle(like icon and hyperlink),PopupDisplayName, MaxLength-----Do we need to set "VisibleAsPopup"?
                'FieldValues may be not in order of "order" in cdf file(He need to adjust the order in cdf)
                If Not panel.FieldValues Is Nothing Then
                    'there's no written order for field Values in cdf.So we need to reset all the field values.
                    For Each fieldValue As FieldValueControl In panel.FieldValues
                        ' A field value stays only while the CBF has a compositor of that name.
                        ' Its style, popup display and maximum length are refreshed only when that
                        ' compositor is a FieldValue inside this panel; otherwise it is kept
                        ' unchanged.
                        If cbf.IsCompositorExisting(fieldValue.Name) Then
                            'this FieldValue exist and we have to reset the FieldValueStyle and MaxLength 
                            Dim compositor As ComponentAttributeGroup = cbf.GetCompositor(fieldValue.Name, False)

                            If compositor.IsAttributePresent("InsideControl") AndAlso compositor.IsAttributePresent("Type") _
                            AndAlso compositor.GetAttribute("InsideControl", Nothing).Equals(panel.Name) _
                            AndAlso compositor.GetAttribute("Type", Nothing).Equals("FieldValue") Then
                                If compositor.IsAttributePresent("FieldValueStyle") Then
                                    fieldValue.FieldValueStyle = compositor.GetAttribute("FieldValueStyle", Nothing)
                                End If
                                If compositor.IsAttributePresent("PopupDisplay") Then
                                    fieldValue.PopupDisplay = compositor.GetAttribute("PopupDisplay", Nothing)
                                End If
                                If compositor.IsAttributePresent("FieldMaxLength") Then
                                    fieldValue.FieldMaxLength = compositor.GetAttribute("FieldMaxLength", Nothing)
                                End If
                            End If
                        Else
                            'we have to delete this fieldValue
                            Dim fieldValues As New ArrayList
                            Dim Index As Integer
                            ' The loop walks the array captured when it started, while each
                            ' removal builds a new array from the current property. Because
                            ' IndexOf searches the current array, it still finds the item after
                            ' earlier removals have shifted positions.
                            Index = Array.IndexOf(Of FieldValueControl)(panel.FieldValues, fieldValue)
                            fieldValues.AddRange(panel.FieldValues)
                            fieldValues.RemoveAt(Index)
                            panel.FieldValues = DirectCast(fieldValues.ToArray(GetType(FieldValueControl)), FieldValueControl())
                        End If
                    Next
                End If

                '------------------------------------------------------------
                '3.FieldLabels(OrderSort or Hyperlink)
                If Not panel.FieldLabels Is Nothing Then
                    For Each fieldLabel As FieldLabelControl In panel.FieldLabels
                        If cbf.IsCompositorExisting(fieldLabel.Name) Then
                            ' A label stays only while the CBF has its compositor; labels whose
                            ' compositor lies in another panel are kept unchanged.
                            Dim compositor As ComponentAttributeGroup = cbf.GetCompositor(fieldLabel.Name, False)

                            If compositor.IsAttributePresent("InsideControl") Then
                                If compositor.GetAttribute("InsideControl", Nothing).Equals(panel.Name) _
                                AndAlso compositor.IsAttributePresent("Type") Then
                                    ' The compositor's Type sets the header behaviour. FieldSort
                                    ' gives an OrderSort header only when the style supports order
                                    ' sorting and the family is modern, and a hyperlink otherwise.
                                    ' Label and Literal give plain text. Any other type leaves
                                    ' both flags as they were.
                                    Dim type As String = compositor.GetAttribute("Type", Nothing)
                                    If InvariantUCase(type).Equals(InvariantUCase("FieldSort")) Then
                                        If ShouldGenerateOrderSort(panel.StyleName.ToString()) AndAlso isModernFamily Then
                                            fieldLabel.OrderSort = True
                                            fieldLabel.Hyperlink = False
                                        Else
                                            fieldLabel.Hyperlink = True
                                            fieldLabel.OrderSort = False
                                        End If
                                    ElseIf InvariantUCase(type).Equals(InvariantUCase("Label")) _
                                    OrElse InvariantUCase(type).Equals(InvariantUCase("Literal")) Then 'Text fields are treated as labels at run time
                                        fieldLabel.OrderSort = False
                                        fieldLabel.Hyperlink = False
                                    End If
                                End If
                            End If
                        Else
                            'we have to delete this FieldLabel

                            'its a label arraylist of labels
                            Dim fieldLabels As New ArrayList

                            Dim Index As Integer
                            ' Same removal pattern as for field values: the index is looked up in
                            ' the current array, so earlier removals don't misplace it.
                            Index = Array.IndexOf(Of FieldLabelControl)(panel.FieldLabels, fieldLabel)

                            'copy the current list of labels before removing currentControl
                            fieldLabels.AddRange(panel.FieldLabels)
                            fieldLabels.RemoveAt(Index)

                            panel.FieldLabels = DirectCast(fieldLabels.ToArray(GetType(FieldLabelControl)), FieldLabelControl())

                        End If
                    Next
                End If

                '------------------------------------------------------------
                '4. filters 
                'we keep filter in cdf earlier but now in psd. maybe in need update it for rebind operation
                'Filters may not be in cdf file
                If Not panel.Filters Is Nothing Then
                    For Each filter As FilterControl In panel.Filters

                        ' Range filters are left out of this pass, so they are never refreshed or
                        ' removed here, even without a compositor.
                        If filter.IsRangeFilter Then Continue For

                        ' A filter inside this panel takes its style from FieldValueStyle and its
                        ' operator from FilterOperator; a filter without a compositor is removed.
                        If cbf.IsCompositorExisting(filter.Name) Then
                            Dim compositor As ComponentAttributeGroup = cbf.GetCompositor(filter.Name, False)

                            If compositor.IsAttributePresent("InsideControl") Then
                                If compositor.GetAttribute("InsideControl", Nothing).Equals(panel.Name) Then
                                    If compositor.IsAttributePresent("FieldValueStyle") Then
                                        filter.FilterStyle = compositor.GetAttribute("FieldValueStyle", Nothing)
                                    End If
                                    'FilterOperation
                                    If compositor.IsAttributePresent("FilterOperator") Then
                                        filter.Operator = compositor.GetAttribute("FilterOperator", Nothing)
                                    End If
                                End If
                            End If
                        Else
                            'we have to delete this filter
                            Dim filters As New ArrayList 'creates the list of filters
                            Dim Index As Integer
                            ' Same removal pattern as above, applied to the filter array.
                            Index = Array.IndexOf(Of FilterControl)(panel.Filters, filter)
                            'copy the current list of filters before removing current filter
                            filters.AddRange(panel.Filters)
                            filters.RemoveAt(Index)
                            panel.Filters = DirectCast(filters.ToArray(GetType(FilterControl)), FilterControl())
                        End If
                    Next
                End If

                '------------------------------------------------------------
                '5.SearchControls(Search for and search in two fields may have been reset. FilterOperator may have been reset) 
                If Not panel.SearchControls Is Nothing Then
                    For Each control As PageSearchControl In panel.SearchControls
                        ' Search controls are matched by name; one inside this panel takes its
                        ' fields, operator and case sensitivity from compositor properties rather
                        ' than attributes.
                        If cbf.IsCompositorExisting(control.Name) Then
                            Dim compositor As ComponentAttributeGroup = cbf.GetCompositor(control.Name, False)
                            If compositor.IsAttributePresent("InsideControl") Then
                                If compositor.GetAttribute("InsideControl", Nothing).Equals(panel.Name) Then
                                    If compositor.IsPropertyExists("Fields", False) Then
                                        Dim searchFields As String = compositor.GetPropertyString("Fields", False, Nothing)
                                        ' The Fields property is a comma-separated list split as
                                        ' it is. For example, Name,City gives two entries, and
                                        ' spaces around commas stay part of the names.
                                        control.Fields = searchFields.Split(","c)
                                    End If
                                    'FilterOperation
                                    If compositor.IsPropertyExists("FilterOperator", False) Then
                                        control.Operator = compositor.GetPropertyString("FilterOperator", False, Nothing)
                                    End If
                                    If compositor.IsPropertyExists("CaseSensitive", False) Then
                                        control.IsCaseSensitive = Convert.ToBoolean(compositor.GetPropertyString("CaseSensitive", False, Nothing))
                                    End If
                                End If
                            End If
                        Else
                            'we have to delete this search control
                            Dim searchControls As New ArrayList
                            Dim Index As Integer
                            ' Same removal pattern as for field values, applied to the search
                            ' controls.
                            Index = Array.IndexOf(Of PageSearchControl)(panel.SearchControls, control)
                            searchControls.AddRange(panel.SearchControls)
                            searchControls.RemoveAt(Index)
                            panel.SearchControls = DirectCast(searchControls.ToArray(GetType(PageSearchControl)), PageSearchControl())
                        End If
                    Next
                End If

                '------------------------------------------------------------
                '6.Buttons panel.Button is set to false while processing other buttons later.
                If Not panel.Buttons Is Nothing Then

                    ' Buttons are never removed, only hidden. A button is shown only when its
                    ' compositor exists and sits inside this panel. A compositor without
                    ' InsideControl leaves IsShown as it was.
                    For Each control As ButtonControl In panel.Buttons
                        If cbf.IsCompositorExisting(control.Name) Then
                            Dim compositor As ComponentAttributeGroup = cbf.GetCompositor(control.Name, False)
                            If compositor.IsAttributePresent("InsideControl") Then
                                If compositor.GetAttribute("InsideControl", Nothing).Equals(panel.Name) Then
                                    control.IsShown = True
                                Else
                                    control.IsShown = False
                                End If
                            End If
                        Else
                            control.IsShown = False
                        End If
                    Next
                End If

                '------------------------------------------------------------
                '7.GrandTotals
                If Not panel.GrandTotals Is Nothing Then
                    ' A grand total whose compositor is missing, or lies in another panel, is
                    ' blanked to the &nbsp; marker with an empty field name. The loop stops at the
                    ' first total that does belong to this panel, so totals after it aren't
                    ' checked in this pass.
                    For Each control As GrandTotalControl In panel.GrandTotals
                        ' "&nbsp;" marks an emptied total slot; those slots are skipped.
                        If control.Name.Equals("&nbsp;") Then
                            Continue For
                        End If
                        If cbf.IsCompositorExisting(control.Name) Then
                            Dim compositor As ComponentAttributeGroup = cbf.GetCompositor(control.Name, False)
                            If compositor.IsAttributePresent("InsideControl") Then
                                If compositor.GetAttribute("InsideControl", Nothing).Equals(panel.Name) Then
                                    Exit For
                                Else
                                    control.Name = "&nbsp;"
                                    control.FieldName = ""
                                End If
                            End If
                        Else
                            control.Name = "&nbsp;"
                            control.FieldName = ""
                        End If
                    Next
                End If

                '------------------------------------------------------------
                '8.PageTotals
                If Not panel.PageTotals Is Nothing Then
                    ' Page totals follow the same blanking rule and also stop at the first total
                    ' found inside this panel.
                    For Each control As PageTotalControl In panel.PageTotals
                        If control.Name.Equals("&nbsp;") Then
                            Continue For
                        End If
                        If cbf.IsCompositorExisting(control.Name) Then
                            Dim compositor As ComponentAttributeGroup = cbf.GetCompositor(control.Name, False)
                            If compositor.IsAttributePresent("InsideControl") Then
                                If compositor.GetAttribute("InsideControl", Nothing).Equals(panel.Name) Then
                                    Exit For
                                Else
                                    control.Name = "&nbsp;"
                                    control.FieldName = ""
                                End If
                            End If
                        Else
                            control.Name = "&nbsp;"
                            control.FieldName = ""
                        End If
                    Next
                End If

                ' Working variables for the additions below. Each Found flag is reset before its
                ' own search, so a value left from an earlier component doesn't carry over.
                Dim fldStatCompGrps() As FieldValueControl
                Dim newfld As FieldValueControl
                Dim FieldValueFound As Boolean
                Dim FilterFound As Boolean
                Dim PageTotalFound As Boolean
                Dim GrandTotalFound As Boolean
                Dim newGroup As ComponentAttributeGroup

                '------------------------------------------------------------
                '9.Fields
                For Each newGroup In cbf.GetCompositors("")

                    'Each component has a Type and an InsideControl attribute;
                    'the ones that don't include the two attributes (like all the panels, page headers and menus) are skipped.

                    If newGroup.IsAttributePresent("Type") AndAlso newGroup.IsAttributePresent("InsideControl") Then
                        ' Only components with a Field, as attribute or property, are candidates.
                        ' The four blocks below add field values, filters, page totals and grand
                        ' totals that belong to this panel and that the panel doesn't have yet.
                        If newGroup.IsAttributePresent("Field") OrElse newGroup.IsPropertyExists("Field", False) Then

                            If newGroup.IsAttributePresent("Name") Then 'exclude PanelControl={Name, Table, Type='UpdatePanel'}

                                'FieldValues 
                                'Format:  <gen:Component InsideControl="ViewRecord" Name="OrderRes_cb" Type="Calendar" DataReaderAware="False" DataReaderProperty="TextBox.Text" DataReaderType="content" Table="Order" Field="OrderDate" />

                                'Remember, newGroup.GetAttribute("InsideControl") returns a component name, i.e. Name="x" of the PanelControl, and
                                'panel.Name returns compoent name but many times it ends in "_rg", "_v" or something
                                'So, you actually have to compare newGroup.GetAttribute("InsideControl") eith panel.Name

                                ' If Type is not specified or is anything other than FieldValue, don't do this.
                                If newGroup.GetAttribute("InsideControl", Nothing).Equals(panel.Name) AndAlso newGroup.GetAttribute("Type", Nothing).Equals("FieldValue") Then
                                    ' An existing field value matches when its field name equals
                                    ' the component's Field, or when Table.Field does. Example: a
                                    ' field value with table Orders and field OrderDate matches
                                    ' Field OrderDate and also Orders.OrderDate.
                                    If Not panel.FieldValues Is Nothing Then
                                        FieldValueFound = False

                                        For Each fieldvalue As FieldValueControl In panel.FieldValues
                                            If fieldvalue.FieldName.Equals(newGroup.GetAttribute("Field", Nothing)) Then
                                                FieldValueFound = True
                                                Exit For
                                            ElseIf ((fieldvalue.TableName & "." & fieldvalue.FieldName).Equals(newGroup.GetAttribute("Field", Nothing))) Then
                                                FieldValueFound = True
                                                Exit For
                                            End If
                                        Next

                                        If FieldValueFound = False Then
                                            ' A new field value takes its name, field and optional
                                            ' table from the component. Its style comes from
                                            ' FieldValueStyle, or from FieldDisplayStyle when the
                                            ' first is absent.
                                            newfld = New FieldValueControl

                                            newfld.Name = newGroup.GetAttribute("Name", Nothing)
                                            newfld.FieldName = newGroup.GetAttribute("Field", Nothing)
                                            If newGroup.IsAttributePresent("Table") Then 'take care of table attribute
                                                newfld.TableName = newGroup.GetAttribute("Table", Nothing)
                                            End If

                                            If newGroup.IsAttributePresent("FieldValueStyle") Then
                                                newfld.FieldValueStyle = newGroup.GetAttribute("FieldValueStyle", Nothing)
                                            ElseIf newGroup.IsAttributePresent("FieldDisplayStyle") Then
                                                newfld.FieldValueStyle = newGroup.GetAttribute("FieldDisplayStyle", Nothing)
                                            End If

                                            If newGroup.IsAttributePresent("PopupDisplay") Then
                                                newfld.PopupDisplay = newGroup.GetAttribute("PopupDisplay", Nothing)
                                            ElseIf newGroup.IsAttributePresent("PopupDisplay") Then
                                                newfld.PopupDisplay = newGroup.GetAttribute("PopupDisplay", Nothing)
                                            End If

                                            If newGroup.IsAttributePresent("FieldMaxLength") Then
                                                newfld.FieldMaxLength = newGroup.GetAttribute("FieldMaxLength", Nothing)
                                            ElseIf newGroup.IsAttributePresent("FieldMaxLength") Then
                                                newfld.FieldMaxLength = newGroup.GetAttribute("FieldMaxLength", Nothing)
                                            End If

                                            ' ReDim to the old length leaves one spare slot,
                                            ' because VB array bounds are inclusive. With 3
                                            ' existing values the new array has 4 elements and the
                                            ' new one lands at index 3.
                                            ReDim fldStatCompGrps(panel.FieldValues.Length)
                                            Array.ConstrainedCopy(panel.FieldValues, 0, fldStatCompGrps, 0, panel.FieldValues.Length)
                                            fldStatCompGrps(fldStatCompGrps.Length - 1) = newfld
                                            panel.FieldValues = fldStatCompGrps
                                        End If
                                    Else
                                        'we specify the new location id panel does not have fieldstatComGrps
                                        newfld = New FieldValueControl

                                        newfld.Name = newGroup.GetAttribute("Name", Nothing)
                                        newfld.FieldName = newGroup.GetAttribute("Field", Nothing)
                                        If newGroup.IsAttributePresent("Table") Then 'take care of table attribute
                                            newfld.TableName = newGroup.GetAttribute("Table", Nothing)
                                        End If

                                        ' A panel with no field values gets a one-element array.
                                        ' This path copies only name, field and table, not the
                                        ' style, popup display or maximum length used above.
                                        ReDim fldStatCompGrps(0)

                                        panel.FieldValues = fldStatCompGrps
                                        panel.FieldValues(0) = newfld
                                    End If
                                End If

                                ' Filters (Dev 11)
                                If newGroup.GetAttribute("InsideControl", Nothing).Equals(panel.Name) Then
                                    ' FieldFilter and DateFilter components become above-table
                                    ' filters. Here Field is read as a property, not as the
                                    ' attribute that was checked for field values.
                                    If newGroup.GetAttribute("Type", Nothing).Equals("FieldFilter") OrElse newGroup.GetAttribute("Type", Nothing).Equals("DateFilter") Then
                                        If Not panel.Filters Is Nothing Then
                                            FilterFound = False

                                            For Each existingFilter As FilterControl In panel.Filters
                                                ' Filters match on field name alone; unlike field
                                                ' values, there is no table-qualified form.
                                                If existingFilter.FieldName.Equals(newGroup.GetPropertyString("Field", False, Nothing)) Then
                                                    FilterFound = True
                                                    Exit For
                                                End If
                                            Next

                                            If FilterFound = False Then
                                                Dim newFilter As FilterControl = New FilterControl

                                                newFilter.Name = newGroup.GetAttribute("Name", Nothing)
                                                newFilter.FieldName = newGroup.GetPropertyString("Field", False, Nothing)
                                                newFilter.Format = FilterFormatType.AboveTable

                                                If newGroup.IsPropertyExists("InternalUse:Table", False) Then
                                                    newFilter.TableName = newGroup.GetPropertyString("InternalUse:Table", False, Nothing)
                                                End If

                                                ' Same grow-by-one copy as for field values: the new
                                                ' filter takes the extra last slot.
                                                Dim filters(panel.Filters.Length) As FilterControl
                                                Array.ConstrainedCopy(panel.Filters, 0, filters, 0, panel.Filters.Length)
                                                filters(filters.Length - 1) = newFilter
                                                panel.Filters = filters
                                            End If
                                        Else
                                            Dim newFilter As FilterControl = New FilterControl

                                            newFilter.Name = newGroup.GetAttribute("Name", Nothing)
                                            newFilter.FieldName = newGroup.GetPropertyString("Field", False, Nothing)
                                            newFilter.Format = FilterFormatType.AboveTable

                                            If newGroup.IsPropertyExists("InternalUse:Table", False) Then
                                                newFilter.TableName = newGroup.GetPropertyString("InternalUse:Table", False, Nothing)
                                            End If

                                            ' A panel without filters gets a one-element array
                                            ' holding the new filter.
                                            Dim filters(0) As FilterControl
                                            panel.Filters = filters
                                            panel.Filters(0) = newFilter
                                        End If
                                    End If
                                End If

                                '-------------------------------------
                                'pageTotals
                                If newGroup.GetAttribute("InsideControl", Nothing).Equals(panel.Name) AndAlso newGroup.GetAttribute("Type", Nothing).Equals("FieldStatistic") _
                                AndAlso newGroup.GetAttribute("FieldStatisticScope", Nothing).Equals("CurrentPage") Then
                                    ' CurrentPage statistics become page totals and AllPages
                                    ' statistics become grand totals. Both are matched against
                                    ' existing totals by the Field property alone.
                                    If Not panel.PageTotals Is Nothing Then
                                        PageTotalFound = False

                                        For Each pageTotal As PageTotalControl In panel.PageTotals
                                            If pageTotal.FieldName.Equals(newGroup.GetPropertyString("Field", False, Nothing)) Then
                                                PageTotalFound = True
                                                Exit For
                                            End If
                                        Next

                                        If PageTotalFound = False Then
                                            Dim newPageTot As PageTotalControl = New PageTotalControl

                                            newPageTot.Name = newGroup.GetAttribute("Name", Nothing)
                                            newPageTot.FieldName = newGroup.GetPropertyString("Field", False, Nothing)
                                            ' The table comes from a Table property here, while
                                            ' field values read a Table attribute.
                                            If newGroup.IsPropertyExists("Table", False) Then
                                                newPageTot.TableName = newGroup.GetPropertyString("Table", False, Nothing)
                                            End If

                                            ' Grow-by-one copy: the new page total goes in the
                                            ' extra last slot.
                                            Dim PageTots(panel.PageTotals.Length) As PageTotalControl
                                            Array.ConstrainedCopy(panel.PageTotals, 0, PageTots, 0, panel.PageTotals.Length)
                                            PageTots(PageTots.Length - 1) = newPageTot
                                            panel.PageTotals = PageTots
                                        End If
                                    Else
                                        Dim newPageTot As PageTotalControl = New PageTotalControl

                                        newPageTot.Name = newGroup.GetAttribute("Name", Nothing)
                                        newPageTot.FieldName = newGroup.GetPropertyString("Field", False, Nothing)
                                        If newGroup.IsPropertyExists("Table", False) Then
                                            newPageTot.TableName = newGroup.GetPropertyString("Table", False, Nothing)
                                        End If

                                        Dim PageTots(0) As PageTotalControl
                                        panel.PageTotals = PageTots
                                        panel.PageTotals(0) = newPageTot
                                    End If
                                End If

                                '---------------------------------
                                'Grand Totals
                                If newGroup.GetAttribute("InsideControl", Nothing).Equals(panel.Name) AndAlso newGroup.GetAttribute("Type", Nothing).Equals("FieldStatistic") _
                                AndAlso newGroup.GetAttribute("FieldStatisticScope", Nothing).Equals("AllPages") Then
                                    ' Grand totals mirror the page-total logic: matched by field,
                                    ' appended in a spare slot, or started as a one-element array.
                                    If Not panel.GrandTotals Is Nothing Then
                                        GrandTotalFound = False

                                        For Each grandTotal As GrandTotalControl In panel.GrandTotals
                                            If grandTotal.FieldName.Equals(newGroup.GetPropertyString("Field", False, Nothing)) Then
                                                GrandTotalFound = True
                                                Exit For
                                            End If
                                        Next

                                        If GrandTotalFound = False Then
                                            Dim newGrandTot As GrandTotalControl = New GrandTotalControl

                                            newGrandTot.Name = newGroup.GetAttribute("Name", Nothing)
                                            newGrandTot.FieldName = newGroup.GetPropertyString("Field", False, Nothing)
                                            If newGroup.IsPropertyExists("Table", False) Then
                                                newGrandTot.TableName = newGroup.GetPropertyString("Table", False, Nothing)
                                            End If

                                            Dim GrandTots(panel.GrandTotals.Length) As GrandTotalControl
                                            Array.ConstrainedCopy(panel.GrandTotals, 0, GrandTots, 0, panel.GrandTotals.Length)
                                            GrandTots(GrandTots.Length - 1) = newGrandTot
                                            panel.GrandTotals = GrandTots
                                        End If
                                    Else
                                        Dim newGrandTot As GrandTotalControl = New GrandTotalControl

                                        newGrandTot.Name = newGroup.GetAttribute("Name", Nothing)
                                        newGrandTot.FieldName = newGroup.GetPropertyString("Field", False, Nothing)
                                        If newGroup.IsPropertyExists("Table", False) Then
                                            newGrandTot.TableName = newGroup.GetPropertyString("Table", False, Nothing)
                                        End If

                                        Dim GrandTots(0) As GrandTotalControl
                                        panel.GrandTotals = GrandTots

                                        panel.GrandTotals(0) = newGrandTot
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next


            Catch ex As Exception
                ' Errors are reported and swallowed. The page and panel keep every change made
                ' before the failure, so a partial sync is possible.
                PagePropertiesPageUtils.HandleException(ex)
            End Try
        End Sub

        '13632, collects the names used in the layout definition so that CBF and master dictionary stay consistent after migration.
        Friend Shared Function GetMasterDictionary(ByVal layoutDef As LayoutDefinition) As Hashtable
            ' Collects the control and element names that a layout definition uses, as keys of a
            ' Hashtable with empty-string values. For each section it parses prolog and epilog as
            ' one fragment, adds upper-cased table, row and cell ids, then parses each non-empty
            ' cell's markup. A Nothing layout returns Nothing, and a name found several times is
            ' stored once.
            If (layoutDef Is Nothing) Then
                Return Nothing
            End If

            ' A single parser instance serves the whole layout and is fed each fragment in turn;
            ' its dictionary is read after each parse.
            Dim ASPXParser As New Parser.ASPXParser
            Dim MasterDictionary As New Hashtable

            For Each layoutdef_section As DataLayout In layoutDef.Layout
                Dim codeFragment As String

                Dim prologValue As String = ""
                Dim epilogValue As String = ""

                If (layoutdef_section.Prolog IsNot Nothing) AndAlso (layoutdef_section.Prolog.Value IsNot Nothing) Then
                    prologValue = layoutdef_section.Prolog.Value
                End If
                If (layoutdef_section.Epilog IsNot Nothing) AndAlso (layoutdef_section.Epilog.Value IsNot Nothing) Then
                    epilogValue = layoutdef_section.Epilog.Value
                End If
                ' The fixed divider keeps prolog and epilog apart within one parse input. A
                ' missing prolog or epilog contributes an empty string on its side of the divider.
                codeFragment = prologValue & "{LANRODEX_PROLOG_EPILOG_DIVIDER}" & epilogValue

                ASPXParser.Parse(codeFragment)
                '' get master dictionary to change old name to new name 
                Dim toOldMasterDictionary As Hashtable = ASPXParser.GetMasterDictionary()

                ' Only new keys are added, so names seen in earlier sections aren't added twice
                ' and Hashtable.Add doesn't throw.
                For Each Strkey As String In toOldMasterDictionary.Keys
                    If Not MasterDictionary.ContainsKey(Strkey) Then
                        MasterDictionary.Add(Strkey, "")
                    End If
                Next

                ' Ids on table, row and cell tags are upper-cased through InvariantUCase. Keys
                ' from the parser are added exactly as the parser returns them.
                If (AttributeType.HasAttribute(layoutdef_section.TableAttributes, "id")) Then
                    'Add Id for table tag to masterDictionary
                    Dim TableId As String = InvariantUCase(AttributeType.GetAttributeValue(layoutdef_section.TableAttributes, "id"))
                    If Not MasterDictionary.ContainsKey(TableId) Then
                        MasterDictionary.Add(TableId, "")
                    End If
                End If

                If (layoutdef_section.Row IsNot Nothing) Then
                    For Each layoutdef_row As RowControl In layoutdef_section.Row
                        ' Null rows are skipped. A Nothing Row array skips the whole row scan for
                        ' that section.
                        If (layoutdef_row Is Nothing) Then
                            Continue For
                        End If

                        If (AttributeType.HasAttribute(layoutdef_row.RowAttributes, "id")) Then
                            'Add Id for table row tag to masterDictionary
                            Dim TableRowId As String = InvariantUCase(AttributeType.GetAttributeValue(layoutdef_row.RowAttributes, "id"))
                            If Not MasterDictionary.ContainsKey(TableRowId) Then
                                MasterDictionary.Add(TableRowId, "")
                            End If
                        End If


                        For Each layoutdef_cell As ColumnControl In layoutdef_row.Cell
                            ' bIsEmtpy ends True only when the cell has content and parsing
                            ' succeeded. An empty cell, or an exception, leaves out the cell's
                            ' markup names but keeps any id added before the failure.
                            Dim bIsEmtpy As Boolean = True
                            Try
                                If (AttributeType.HasAttribute(layoutdef_cell.CellAttributes, "id")) Then
                                    'Add Id for table cell tag to masterDictionary
                                    Dim TableRowId As String = InvariantUCase(AttributeType.GetAttributeValue(layoutdef_cell.CellAttributes, "id"))
                                    If Not MasterDictionary.ContainsKey(TableRowId) Then
                                        MasterDictionary.Add(TableRowId, "")
                                    End If
                                End If
                                ' In VB a Nothing value compares equal to an empty string, so a
                                ' cell with no value takes the empty branch.
                                If layoutdef_cell.Value <> "" Then
                                    ASPXParser.Parse(layoutdef_cell.Value)
                                Else
                                    bIsEmtpy = False
                                End If
                            Catch ex As Exception
                                bIsEmtpy = False
                            End Try

                            If bIsEmtpy Then
                                toOldMasterDictionary = ASPXParser.GetMasterDictionary()
                                For Each Strkey As String In toOldMasterDictionary.Keys
                                    If Not MasterDictionary.ContainsKey(Strkey) Then
                                        MasterDictionary.Add(Strkey, "")
                                    End If
                                Next
                            End If
                        Next
                    Next
                End If
            Next

            Return MasterDictionary
        End Function

        '17373 To Support Partial page Postback. MSAJAX now enforces a rule that any smapjs and js file should be within updatepanel if partial postback support is there.
        'This function wraps the given content within UpdatePanel Div.

        Friend Shared Function AddWithinUpdatePanel(ByVal srcContent As String) As String
            ' Nothing passes through as Nothing. Any other content, even empty, is wrapped in a
            ' GEN:UPDATEPANEL element named UpdatePanel1; for example <p/> becomes
            ' <GEN:UPDATEPANEL NAME="UpdatePanel1"><p/></GEN:UPDATEPANEL>.
            If (srcContent Is Nothing) Then
                Return Nothing
            End If

            Dim formatedContent As String
            formatedContent = "<GEN:UPDATEPANEL NAME=""UpdatePanel1"">" & srcContent & "</GEN:UPDATEPANEL>"
            Return formatedContent
        End Function

        'Purpose: gets current pageDefinition object that is built by Generation process
        Friend Shared Function GetCurrentpageDefinition(ByVal componentDef As ComponentDefinition) As PageDefinition
            ' Rebuilds a PageDefinition from the XML text the component definition holds. A
            ' missing component, empty text or any parse error returns Nothing. The serializer
            ' creates a new object, so changes to the result don't alter the stored text.
            Try
                If componentDef Is Nothing Then
                    Return Nothing
                End If
                'For method use, return CBF reference directly, rather than clone object.
                Dim pageDefStr As String = componentDef.GetPageDefinition()
                If (pageDefStr Is Nothing OrElse pageDefStr = "") Then
                    Return Nothing
                End If
                Dim sr As New System.IO.StringReader(pageDefStr)
                Dim xtr As Xml.XmlTextReader = New Xml.XmlTextReader(sr)
                ' With no resolver set, the reader doesn't fetch external resources such as DTDs
                ' that the text refers to.
                xtr.XmlResolver = Nothing
                Dim serializer As Xml.Serialization.XmlSerializer = New Xml.Serialization.XmlSerializer(GetType(PageDefinition))
                Dim ret As PageDefinition = CType(serializer.Deserialize(xtr), PageDefinition)
                Return ret
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#Region "Panel Control design change"


        Friend Shared Sub RenameComponentInPanelControl(ByRef pageDef As PageDefinition, ByVal oldName As String, ByVal newName As String, ByVal compType As String, ByVal currPanel As PanelControl)
            ' Renames a component within one panel. It first renames in every non-empty layout
            ' cell's markup, then in the first matching panel member within the categories chosen
            ' by compType; an empty compType searches every category. Name matches ignore case.
            ' Most categories end the method at their first match, so later categories aren't
            ' searched; pagination, selection, labels and the filter button carry on. Any
            ' exception is swallowed and leaves the rename partly done.
            Try
                Dim pageparser As New Parser.ASPXParser
                Dim layoutDef As LayoutDefinition = currPanel.LayoutDef
                Dim currentcontrolList As ArrayList = layoutDef.GetAllCell()

                'we will update the layoutDef information to the content contained in it.
                For Each currentControl As ColumnControl In currentcontrolList
                    'we will parse content only if it's modified after creation
                    If currentControl.Value <> "" Then
                        ' Each non-empty cell is parsed, renamed from oldName to newName, and its
                        ' Value replaced by the parser's text output.
                        pageparser.Parse(currentControl.Value)
                        pageparser.Rename(oldName, newName)
                        currentControl.Value = pageparser.ToString
                    End If
                Next
                'after updating content in layoutdef, we will also have to update it in Panel Control
                'The above list does not contain the title, pager etc. so we will search those explicitly

                'check if header
                If compType = "" OrElse compType.Equals("Html", StringComparison.InvariantCultureIgnoreCase) Then
                    ' A header title rename ends the method, so a later member carrying the same
                    ' old name keeps it.
                    If Not currPanel.PanelHeader Is Nothing _
                    AndAlso currPanel.PanelHeader.PanelTitle.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                        currPanel.PanelHeader.PanelTitle = newName
                        Exit Sub
                    End If
                End If

                'check if pagination
                If compType = "" OrElse compType.Equals("Pagination", StringComparison.InvariantCultureIgnoreCase) Then
                    ' String.Equals copes with a Nothing pagination name, which simply doesn't
                    ' match.
                    If String.Equals(currPanel.Pagination, oldName, StringComparison.InvariantCultureIgnoreCase) Then
                        currPanel.Pagination = newName
                    End If
                End If

                'check if selection
                If compType = "" OrElse compType.Equals("Selection", StringComparison.InvariantCultureIgnoreCase) Then
                    ' At most one of the checkbox name and the toggle-all name is renamed per
                    ' call; when both match, the checkbox wins.
                    If currPanel.SelectRowCheckBoxName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                        currPanel.SelectRowCheckBoxName = newName
                    ElseIf currPanel.ToggleAllName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                        currPanel.ToggleAllName = newName
                    End If
                End If

                If compType = "" OrElse compType.Equals("Label", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The grand total label is checked first, and the page total label is renamed
                    ' only when the grand total label didn't match.
                    If currPanel.GrandTotalLabel.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                        currPanel.GrandTotalLabel = newName
                    ElseIf currPanel.PageTotalLabel.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                        currPanel.PageTotalLabel = newName
                    End If
                End If

                ' ImageButton covers the panel's button list, while Button covers the above-table
                ' filter button, search controls and filters below.
                If (compType = "" _
                OrElse compType.Equals("ImageButton", StringComparison.InvariantCultureIgnoreCase)) AndAlso currPanel.Buttons IsNot Nothing Then
                    For Each ButtonGrp As ButtonControl In currPanel.Buttons
                        If ButtonGrp.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            ButtonGrp.Name = newName
                            Exit Sub
                        End If
                    Next
                End If

                'check above table filter button
                If compType = "" OrElse compType.Equals("Button", StringComparison.InvariantCultureIgnoreCase) Then
                    ' The above-table filter button doesn't end the method, so a search control or
                    ' filter with the same old name is renamed as well.
                    If currPanel.AboveTableFilterButtonName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                        currPanel.AboveTableFilterButtonName = newName
                    End If
                End If

                ' Within each search control, the control name, its search text and its button
                ' name are tried in that order, and the first match ends the method.
                If (compType = "" _
                OrElse (compType.Equals("SearchFilter", StringComparison.InvariantCultureIgnoreCase) OrElse _
                    compType.Equals("Text", StringComparison.InvariantCultureIgnoreCase) OrElse _
                    compType.Equals("Button", StringComparison.InvariantCultureIgnoreCase))) _
                AndAlso currPanel.SearchControls IsNot Nothing Then
                    For Each searchControl As PageSearchControl In currPanel.SearchControls
                        If searchControl.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            searchControl.Name = newName
                            Exit Sub
                        ElseIf searchControl.SearchForText.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            searchControl.SearchForText = newName
                            Exit Sub
                        ElseIf searchControl.SearchButtonName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            searchControl.SearchButtonName = newName
                            Exit Sub
                        End If
                    Next
                End If


                If (compType = "" _
                OrElse compType.Equals("FieldValue", StringComparison.InvariantCultureIgnoreCase)) AndAlso currPanel.FieldValues IsNot Nothing Then
                    ' Field values match only on Name. Their field and table names are data
                    ' bindings, not component names, and stay as they are.
                    For Each fieldValCotNtrl As FieldValueControl In currPanel.FieldValues
                        If fieldValCotNtrl.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            fieldValCotNtrl.Name = newName
                            Exit Sub
                        End If
                    Next


                End If

                If (compType = "" _
                OrElse (compType.Equals("FieldFilter", StringComparison.InvariantCultureIgnoreCase) OrElse _
                    compType.Equals("DateFilter", StringComparison.InvariantCultureIgnoreCase) OrElse _
                    compType.Equals("Literal", StringComparison.InvariantCultureIgnoreCase) OrElse _
                    compType.Equals("Button", StringComparison.InvariantCultureIgnoreCase) OrElse _
                    compType.Equals("Selection", StringComparison.InvariantCultureIgnoreCase))) _
                AndAlso currPanel.Filters IsNot Nothing Then
                    ' A filter can match on its own name, its range from and to names, its label,
                    ' its above-column button name or its sort-by name. The first match, in that
                    ' order, ends the method.
                    For Each filterCtrl As FilterControl In currPanel.Filters
                        If filterCtrl.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            filterCtrl.Name = newName
                            Exit Sub

                        ElseIf filterCtrl.FromFilterName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            filterCtrl.FromFilterName = newName
                            Exit Sub

                        ElseIf filterCtrl.ToFilterName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            filterCtrl.ToFilterName = newName
                            Exit Sub

                        ElseIf filterCtrl.FilterLabel.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            filterCtrl.FilterLabel = newName
                            Exit Sub
                        ElseIf filterCtrl.AboveColumnFilterButtonName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            filterCtrl.AboveColumnFilterButtonName = newName
                            Exit Sub
                        ElseIf filterCtrl.SortByName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            filterCtrl.SortByName = newName
                            Exit Sub

                        End If
                    Next
                End If


                If (compType = "" _
                OrElse (compType.Equals("FieldSort", StringComparison.InvariantCultureIgnoreCase) OrElse _
                     compType.Equals("Literal", StringComparison.InvariantCultureIgnoreCase))) AndAlso currPanel.FieldLabels IsNot Nothing Then
                    ' FieldSort and Literal types both search field labels, since header labels
                    ' can be either kind.
                    For Each fieldLbl As FieldLabelControl In currPanel.FieldLabels
                        If fieldLbl.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            fieldLbl.Name = newName
                            Exit Sub
                        End If
                    Next
                End If

                If (compType = "" _
                OrElse compType.Equals("FieldStatistic", StringComparison.InvariantCultureIgnoreCase)) AndAlso currPanel.GrandTotals IsNot Nothing Then
                    ' FieldStatistic searches grand totals before page totals, and a grand-total
                    ' match ends the method before page totals are looked at.
                    For Each grndTotal As GrandTotalControl In currPanel.GrandTotals
                        If grndTotal.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            grndTotal.Name = newName
                            Exit Sub
                        End If
                    Next
                End If

                If (compType = "" _
                OrElse compType.Equals("FieldStatistic", StringComparison.InvariantCultureIgnoreCase)) AndAlso currPanel.PageTotals IsNot Nothing Then

                    For Each pagTotal As PageTotalControl In currPanel.PageTotals
                        If pagTotal.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            pagTotal.Name = newName
                            Exit Sub
                        End If
                    Next

                End If

                If (compType = "" _
                OrElse compType.Equals("TabContainer", StringComparison.InvariantCultureIgnoreCase)) AndAlso currPanel.TabContainersList IsNot Nothing Then
                    For Each tabCont As TabContainer In currPanel.TabContainersList
                        ' Renaming a tab container also repoints tab panels whose parent was the
                        ' old name, and the panel's own container name if it matched.
                        If tabCont.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            tabCont.Name = newName
                            If currPanel.TabPanelsList IsNot Nothing Then
                                For Each tabPnl As TabPanel In currPanel.TabPanelsList
                                    If tabPnl.ParentContainerName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                                        tabPnl.ParentContainerName = newName
                                    End If
                                Next
                            End If
                            If currPanel.TabContainerName IsNot Nothing AndAlso currPanel.TabContainerName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                                currPanel.TabContainerName = newName
                            End If
                            Exit Sub
                        End If
                    Next

                End If

                If (compType = "" _
                OrElse compType.Equals("TabPanel", StringComparison.InvariantCultureIgnoreCase)) AndAlso currPanel.TabPanelsList IsNot Nothing Then
                    For Each tabPnl As TabPanel In currPanel.TabPanelsList
                        ' Renaming a tab panel also updates the panel's recorded tab panel name
                        ' when it held the old name.
                        If tabPnl.Name.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                            tabPnl.Name = newName
                            If currPanel.TabPanelName IsNot Nothing AndAlso currPanel.TabPanelName.Equals(oldName, StringComparison.InvariantCultureIgnoreCase) Then
                                currPanel.TabPanelName = newName
                            End If
                            Exit Sub
                        End If
                    Next
                End If

            Catch ex As Exception
            End Try

        End Sub

        Private Shared Function ShouldBeAdded2RenameList(ByVal Component As ComponentAttributeGroup, Optional ByVal Type As String = Nothing, Optional ByVal PanelName As String = Nothing) As Boolean
            ' Decides whether a component takes part in a rename. The component needs a non-blank
            ' Name, and Type chooses the rule. With no Type, anything except an UpdatePanel is
            ' accepted. Header, Menu and Footer accept only components of that exact Type.
            ' PanelControl accepts the panel itself and the components inside it, except some
            ' toggle ImageButtons. ThirdPartyControl and unlisted types are refused.
            If Component Is Nothing Then
                Return False
            End If

            ' Every component must have a name
            If Not Component.IsAttributePresent("Name") Then
                Return False
            End If

            Dim Name As String = Component.GetAttribute("Name", Nothing)

            ' A name that is only spaces counts as missing.
            If Name.Trim() = "" Then
                Return False
            End If

            Dim CompType As String

            ' In VB, a string compared with Nothing in Select Case also matches an empty string,
            ' so a Type of "" takes the same branch as Nothing.
            Select Case Type
                'No Checking for type attribute. It happens for a normal control created on the panel
                Case Nothing
                    If Not Component.IsAttributePresent("Type") Then
                        Return True
                    Else
                        ' A component of type UpdatePanel falls out of this branch to the final
                        ' Return False.
                        If Not Component.GetAttribute("Type", Nothing).Equals("UpdatePanel") Then
                            Return True
                        End If
                    End If
                Case Else
                    ' Every named Type rule needs the component to carry a Type attribute.
                    If Not Component.IsAttributePresent("Type") Then
                        Return False
                    End If
                    CompType = Component.GetAttribute("Type", Nothing)

                    Select Case Type
                        'Check the Header component
                        Case "Header"
                            If CompType.Equals("Header") Then
                                Return True
                            End If
                            'Check the Menu component
                        Case "Menu"
                            If CompType.Equals("Menu") Then
                                Return True
                            End If
                            'Handling Panel Types
                        Case "PanelControl"
                            If PanelName Is Nothing Then
                                Return False
                            End If
                            ' The panel's own compositor matches by name, ignoring case.
                            If Name.Equals(PanelName, StringComparison.InvariantCultureIgnoreCase) Then
                                Return True
                            Else
                                If Component.IsAttributePresent("InsideControl") _
                                AndAlso Component.GetAttribute("InsideControl", Nothing).Equals(PanelName, StringComparison.InvariantCultureIgnoreCase) Then
                                    ' Example: an ImageButton named OrdersToggleIcon inside the
                                    ' panel is refused. One named exactly ToggleIcon has the text
                                    ' at index 0, which isn't greater than 0, so it is accepted.
                                    If Component.IsAttributePresent("Type") _
                                    AndAlso Component.GetAttribute("Type", Nothing).Equals("ImageButton", StringComparison.InvariantCultureIgnoreCase) _
                                    AndAlso Component.GetAttribute("Name", Nothing).IndexOf("ToggleIcon") > 0 Then
                                        Return False
                                    Else
                                        Return True
                                    End If
                                End If
                            End If
                        Case "Footer"
                            If CompType.Equals("Footer") Then
                                Return True
                            End If
                        ' ThirdPartyControl has no rule, so such components fall through to the
                        ' final Return False.
                        Case "ThirdPartyControl"
                    End Select
            End Select

            'all other cases and default case, do not add
            Return False
        End Function

        Friend Shared Function CreateMasterDictionary(ByVal htmlPath As String) As Hashtable
            ' Runs the ASPX parser over htmlPath and returns the master dictionary it built,
            ' disposing the parser afterwards. The table returned is the one GetMasterDictionary
            ' handed back before Dispose.
            Dim lookup As Hashtable
            lookup = Nothing

            Dim myASPXParser As Parser.ASPXParser
            myASPXParser = New Parser.ASPXParser
            myASPXParser.Parse(htmlPath)
            lookup = myASPXParser.GetMasterDictionary()
            myASPXParser.Dispose()

            Return lookup
        End Function

#End Region

#Region "Change Theme"
        '10747: change family
        'According to Fcs-Proto pageDef design, The panel should be refreshed accordingly.

        'before 6.2.0
        ' 1.Update page disgin control position according to panel cbf
        ' 2.Refresh panel control (13632)
        ' 3.Update content layoutdef using above new dictionary
        ' 4.Update page definition uniqueName 
        Friend Shared Sub ProcessPageDefinition_Before_6_2_0(ByRef pageDef As PageDefinition, ByVal compDef As ComponentDefinition)

            'verify the new family by comparing the solutionVesrion with 6.0.0
            Dim newFamilyVersion As New Version("6.0.0")
            ' The application's Version option, read for the large device size, is compared with
            ' 6.0.0 below.
            Dim solutionVesrion As New Version(AppInfoSettings.Current().GetOptionString("Version", Nothing, "", Cdf.Constants.DeviceSizeEnum.Large))

            ' The open HTML editor provides the file for a page that has no definition yet; it may
            ' be Nothing when no editor is open.
            Dim editor As HTMLEditor = DesignerUI.Main.MainForm.Instance.CurrentStateManager.currentHTMLEditor

            'The pagedef will be null for new app gen, so we need to create one here
            If pageDef Is Nothing AndAlso editor IsNot Nothing Then
                ' A missing page definition is built from the editor's page info, the component
                ' definition and the names the parser finds in the editor's file. The new object
                ' reaches the caller through the ByRef parameter.
                Dim asxpParser As Parser.ASPXParser = New Parser.ASPXParser
                asxpParser.ParseFile(editor.FullFilePath)
                Dim newPageDef As PageDefinition = New PageDefinition(editor.GetPageInfo(), compDef, asxpParser.GetMasterDictionary(), Cdf.Constants.DeviceSizeEnum.Large)

                pageDef = newPageDef

            ElseIf solutionVesrion >= newFamilyVersion AndAlso Not IsNothing(compDef) Then
                If compDef.GetVersion() < newFamilyVersion Then
                End If
            End If

            'pageDef version is not updated here, please refer to ProcessPageDefinition_6_2_0
            If Not IsNothing(compDef) Then 'if we reload the pageDef, never call PageUtils.ProcessPanelControl twice in generation process
                ' Component definitions older than 6.0.0 get panel migration through
                ' ProcessPanelControl before the per-panel sync below.
                If compDef.GetVersion() < newFamilyVersion Then
                    ProcessPanelControl(pageDef, compDef)
                End If
            End If

            '13632, update panels again after the version information is updated. E.g. SubType menu information will be added here. field filter->Express filter.
            'This should be the last step of page update process, In cqPlugin, updatePanelFromCBF will be called one more time to update pageDef and componentInfo
            'because  ComponentDefinition has been changed by cq platform.
            If Not pageDef.Panels Is Nothing Then
                ' Every panel is synced with the CBF. UpdatePanelfromCBF can replace
                ' pageDef.Panels while pruning, but the loop keeps walking the array it captured
                ' at the start.
                For Each panelDef As PanelControl In pageDef.Panels
                    UpdatePanelfromCBF(pageDef, panelDef, compDef)
                Next
            End If

        End Sub

        'Rename Panel Path
        Friend Shared Sub RenamePanelPath(ByVal pnl As PanelControl)

            ' Maps the three side-by-side detail templates to their detail-below counterparts by
            ' exact, case-sensitive file name. Any other path is left as it is.
            Select Case pnl.PanelPath
                Case "Add Record - detail table on side.xml"
                    pnl.PanelPath = "Add Record - detail table below.xml"
                Case "Edit Record - detail table on side.xml"
                    pnl.PanelPath = "Edit Record - detail table below.xml"
                Case "Show Record - detail table on side.xml"
                    pnl.PanelPath = "Show Record - detail table below.xml"
            End Select

        End Sub

        'FcsProto - Family switch, Adding logic to do extra stuffs that needs to be done for new pages built under new family. E.g. Popullating uniqueName list in pageDef
        Friend Shared Sub ProcessPageDefinition_6_2_0(ByRef pageDef As PageDefinition, ByVal compDef As ComponentDefinition)

            Dim editor As HTMLEditor = DesignerUI.Main.MainForm.Instance.CurrentStateManager.currentHTMLEditor
            'In fcsproto, in pageDef, when we change theme, it can go or two or three way build processes with different set of panels.
            'currently, Page name is always unique throughout the project, so here we are populating the uniquename list
            Dim htmlProtypeVersion As Version = New Version("6.0.0")
            ' The page's unique name list is created when missing, then filled with upper-cased
            ' panel names and every name found in each panel's layout. Only absent keys are added,
            ' each with an empty value.
            If pageDef.GetUniqueNameList() Is Nothing Then
                pageDef.SetUniqueNameList(New Hashtable)
            End If
            Dim uniqueNameList As Hashtable = pageDef.GetUniqueNameList()

            If pageDef.Panels IsNot Nothing Then
                For Each pnlCntrl As PanelControl In pageDef.Panels
                    If pnlCntrl.Name <> "" Then
                        If Not uniqueNameList.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(pnlCntrl.Name)) Then
                            uniqueNameList.Add(BaseClasses.Utils.StringUtils.InvariantUCase(pnlCntrl.Name), "")
                        End If
                    End If
                    If pnlCntrl.LayoutDef IsNot Nothing Then
                        ' Layout names come from GetMasterDictionary, which returns Nothing only
                        ' for a Nothing layout, and that case is excluded just above.
                        Dim masterDictionary As Hashtable = PageUtils.GetMasterDictionary(pnlCntrl.LayoutDef)
                        Dim dict As IDictionaryEnumerator = masterDictionary.GetEnumerator()
                        While dict.MoveNext()
                            If Not uniqueNameList.ContainsKey(dict.Key.ToString()) Then
                                uniqueNameList.Add(dict.Key.ToString(), "")
                            End If

                        End While
                    End If
                    ' The panel path is remapped on the same pass that collects names.
                    RenamePanelPath(pnlCntrl)
                Next
            End If

            'Delete the Panels for which no TableDef is found
            If pageDef.Panels IsNot Nothing Then
                ' Panels whose table isn't linked in the current schema are dropped, and so is
                ' every BlankPanel template, whatever its table.
                Dim validPanels As New ArrayList
                For Each eachPanelDef As PanelControl In pageDef.Panels
                    Dim existingTableDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(eachPanelDef.TableName)
                    If Not eachPanelDef.XSLTemplateName = "BlankPanel" AndAlso Not existingTableDef Is Nothing Then
                        validPanels.Add(eachPanelDef)
                    End If
                Next

                pageDef.Panels = DirectCast(validPanels.ToArray(GetType(PanelControl)), PanelControl())
            End If

            'Setup Unique Panel Names
            If pageDef.Panels IsNot Nothing Then
                For Each panel As PanelControl In pageDef.Panels
                    ' Empty region and group names are filled from the table's code name plus a
                    ' fixed suffix, made unique through the page. For example, code name Orders
                    ' gives a base of OrdersPanelExtender. The pruning above kept only panels with
                    ' a linked table, so the lookup finds a definition here.
                    Dim existingTableDef As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(panel.TableName)
                    If panel.PanelExtender = "" Then
                        panel.PanelExtender = pageDef.GetUniqueName(existingTableDef.TableCodeName & "PanelExtender", True)
                    End If
                    If panel.PanelExtenderMobile = "" Then
                        panel.PanelExtenderMobile = pageDef.GetUniqueName(existingTableDef.TableCodeName & "PanelExtenderMobile", True)
                    End If
                    If panel.CollapsibleRegion = "" Then
                        panel.CollapsibleRegion = pageDef.GetUniqueName(existingTableDef.TableCodeName & "CollapsibleRegion", True)
                    End If
                    If panel.CollapsibleRegionMobile = "" Then
                        panel.CollapsibleRegionMobile = pageDef.GetUniqueName(existingTableDef.TableCodeName & "CollapsibleRegionMobile", True)
                    End If
                    If panel.Icon = "" Then
                        panel.Icon = pageDef.GetUniqueName(existingTableDef.TableCodeName & "Icon", True)
                    End If
                    If panel.IconMobile = "" Then
                        panel.IconMobile = pageDef.GetUniqueName(existingTableDef.TableCodeName & "IconMobile", True)
                    End If
                    If panel.TitleRegion = "" Then
                        panel.TitleRegion = pageDef.GetUniqueName(existingTableDef.TableCodeName & "TitleRegion", True)
                    End If
                    ' Both device sizes use the same Header base name.
                    If panel.PanelHeaderGroup = "" Then
                        If panel.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small Then
                            panel.PanelHeaderGroup = pageDef.GetUniqueName(existingTableDef.TableCodeName & "Header", True)
                        Else
                            panel.PanelHeaderGroup = pageDef.GetUniqueName(existingTableDef.TableCodeName & "Header", True)
                        End If

                    End If
                    If panel.PanelCollapseGroup = "" Then
                        panel.PanelCollapseGroup = pageDef.GetUniqueName(existingTableDef.TableCodeName & "Panel", True)
                    End If
                    If panel.PanelCollapseGroupMobile = "" Then
                        panel.PanelCollapseGroupMobile = pageDef.GetUniqueName(existingTableDef.TableCodeName & "PanelMobile", True)
                    End If
                    If panel.DataGridGroup = "" Then
                        panel.DataGridGroup = pageDef.GetUniqueName(existingTableDef.TableCodeName & "Fields", True)
                    End If

                Next
            End If

            ' An empty root layout, including Nothing under VB string comparison, takes the page
            ' Type as its value.
            If pageDef.Self.RootLayout = "" Then
                pageDef.Self.RootLayout = pageDef.Self.Type
            End If

        End Sub

        'Here we copy the alias and the type information for the custom query from the parentcomponent to the child component.
        Friend Shared Sub UpdateChildCompositorForCustomQuery(ByVal childCtrlComps As ComponentAttributeGroup(), ByVal parentTableDef As XmlTableDefinition)
            ' Repoints child components at a virtual parent table. Table references become the
            ' parent's table name, and unqualified field names get the alias the old table had in
            ' the query. Nothing happens for a missing list, a missing table or a table that isn't
            ' virtual.
            If childCtrlComps Is Nothing Then
                Exit Sub
            End If

            If parentTableDef Is Nothing Then
                Exit Sub
            End If

            If Not parentTableDef.Type = TABLETYPES.VIRTUAL Then
                Exit Sub
            End If

            ' Both the plain and the InternalUse forms of the table and field keys are handled,
            ' each as an attribute and as a property.
            Dim attributeNames As New ArrayList
            attributeNames.AddRange(New String() {"InternalUse:Table", "Table"})
            Dim propertyNames As New ArrayList
            propertyNames.AddRange(New String() {"InternalUse:Field", "Field"})

            For Each Component As ComponentAttributeGroup In childCtrlComps
                Dim allAlias As Collections.IDictionary
                ' The alias map is fetched for each component and looked up with the component's
                ' former table value.
                allAlias = parentTableDef.GetAllTableAlias()
                Dim compType As String
                compType = ""
                If Component.IsAttributePresent("Type") Then
                    compType = Component.GetAttribute("Type", Nothing)
                End If

                '419413, WebGrid- Panel has two text fields, one is a rating control field using a java-script function and one is a boolean. The second field shows null in the grid; the custom query and java-script do not match.
                '263336, GridView does not display custom field(A) after field (B) with same data type is added in New Query
                If compType <> "" AndAlso compType <> "Table" AndAlso compType <> "Record" Then
                    'Get the old alais for the component
                    Dim oldAlias As String
                    ' Table and Record components, and those without a Type, are skipped. oldAlias
                    ' ends as the alias of the last table key found, in this order:
                    ' InternalUse:Table attribute, its property, Table attribute, Table property.
                    oldAlias = ""

                    '------------- PHASE 1 -------------
                    'Update attribute name with the field name from the custom query
                    For Each tableAttribute As String In attributeNames
                        If Component.IsAttributePresent(tableAttribute) Then
                            Dim tableAttributeValue As String
                            tableAttributeValue = Component.GetAttribute(tableAttribute, Nothing)
                            ' The table is overwritten before the alias lookup, which uses the
                            ' value saved just above.
                            Component.UpdateAttribute(tableAttribute, parentTableDef.TableName)
                            If allAlias.Contains(tableAttributeValue) Then
                                oldAlias = allAlias.Item(tableAttributeValue).ToString
                            End If
                        End If
                        'Update property with new alias form the custom query.
                        If Component.IsPropertyExists(tableAttribute, True) Then
                            Dim tableAttributeValue As String
                            tableAttributeValue = Component.GetPropertyString(tableAttribute, True, Nothing)
                            Component.AddOrModifyProperty(tableAttribute, parentTableDef.TableName, True)
                            If allAlias.Contains(tableAttributeValue) Then
                                oldAlias = allAlias.Item(tableAttributeValue).ToString
                            End If
                        End If
                    Next

                    ' Without an old alias nothing else changes, and field names stay unqualified.
                    If oldAlias <> "" Then
                        '------------- PHASE 2 -------------
                        'Fields having table alias need to be updated from the old alias to the new alias that comes from the custom query.
                        'These fields have to be updated for the components. eg: EnableRowDeletion
                        'This is the string list
                        If Component.IsPropertyExists("Fields", True) Then
                            Dim Fields As String()
                            Dim fieldsParameter As String
                            fieldsParameter = Component.GetPropertyString("Fields", True, Nothing)
                            ' Example with alias T1: Fields Name,Orders.Id,,Qty becomes
                            ' T1.Name,Orders.Id,T1.Qty. Entries containing a dot are kept as they
                            ' are, blank entries are dropped, and the trailing comma is trimmed
                            ' off.
                            Fields = fieldsParameter.Split(","c)
                            Dim updatedFieldParameter As String
                            updatedFieldParameter = ""
                            For Each field As String In Fields
                                If Not field.Trim = "" Then
                                    If field.Contains(".") Then
                                        updatedFieldParameter = updatedFieldParameter & field & ","
                                    Else
                                        updatedFieldParameter = updatedFieldParameter & oldAlias & "." & field & ","
                                    End If
                                End If
                            Next
                            updatedFieldParameter = updatedFieldParameter.Trim(","c)
                            Component.AddOrModifyProperty("Fields", updatedFieldParameter, True)
                        End If

                        'This is a simple field. So directly update it for the component. eg: NameField
                        For Each propertyName As String In propertyNames
                            'Update attribute name with the field name from the custom query
                            If Component.IsAttributePresent(propertyName) Then
                                Dim propertyStringValue As String
                                propertyStringValue = Component.GetAttribute(propertyName, Nothing)
                                If Not propertyStringValue.Trim = "" Then
                                    If Not propertyStringValue.Contains(".") Then
                                        ' A Field value that already contains a dot is treated as
                                        ' qualified and left alone; otherwise a value of Name
                                        ' becomes T1.Name.
                                        Component.UpdateAttribute(propertyName, oldAlias & "." & propertyStringValue)
                                    End If
                                End If
                                'Here we update the FilenameField for the ImageButton control and the icon field for the hyperlink control.
                                Dim propertyString As String
                                ' FilenameField is read as a property and written as a passthrough
                                ' attribute with the alias prefix. An empty value, the default
                                ' when absent, is skipped.
                                propertyString = Component.GetPropertyString("FilenameField", True, "")
                                If Not propertyString = "" Then
                                    Component.CreateOrUpdatePassthroughAttribute("FilenameField", oldAlias & "." & propertyString)
                                End If

                            End If
                            'Also update the property values.
                            'Update property with new alias form the custom query.
                            If Component.IsPropertyExists(propertyName, True) Then
                                Dim propertyStringValue As String
                                propertyStringValue = Component.GetPropertyString(propertyName, True, Nothing)
                                If Not propertyStringValue.Trim = "" Then
                                    If Not propertyStringValue.Contains(".") Then
                                        ' The property form gets the same rule as the attribute
                                        ' form: a dotted or blank value stays, anything else is
                                        ' prefixed with the alias.
                                        Component.AddOrModifyProperty(propertyName, oldAlias & "." & propertyStringValue, True)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End Sub

        '2. Update page disgin control position according to panel cbf
        ' 2.Update content layoutdef using above new dictionary
        Friend Shared Sub ProcessPanelControl(ByRef pageDef As PageDefinition, ByVal compDef As ComponentDefinition)

            ' Nothing to do without a page or its panel array.
            If pageDef Is Nothing Then
                Return
            End If

            If pageDef.Panels Is Nothing Then
                Return
            End If

            ' Names already used by panel members are gathered and stored as the page's unique
            ' name list before any new name is generated below.
            Dim masterDic As New Hashtable
            UpdateMasterdictionaryFromPagePanels(pageDef, masterDic)
            'keep unique name list in pageDef for cqPlugin.
            pageDef.SetUniqueNameList(masterDic)

            ' Migration maps held by the main form: old panel file name to new path, and old XSL
            ' template name to new name, both keyed in lower case. If either map is missing,
            ' nothing is migrated.
            Dim migrationPanelPath As Hashtable = DesignerUI.Main.MainForm.MigrationPanelPath
            Dim migrationXSLTemplate As Hashtable = DesignerUI.Main.MainForm.MigrationXSLTemplate

            If pageDef.Panels.Length > 0 AndAlso Not IsNothing(migrationPanelPath) AndAlso Not IsNothing(migrationXSLTemplate) Then
                For Each PnlCtrl As PanelControl In pageDef.Panels

                    ' Update PanelPath and XSLTempalteName
                    Dim oldFilePath As String = IO.Path.GetFileNameWithoutExtension(BaseClasses.Utils.FileUtils.GetFileName(PnlCtrl.PanelPath))
                    Dim newFilePath As String = CStr(migrationPanelPath.Item(BaseClasses.Utils.StringUtils.InvariantLCase(oldFilePath)))
                    Dim newXSLTemplate As String = CStr(migrationXSLTemplate.Item(BaseClasses.Utils.StringUtils.InvariantLCase(PnlCtrl.XSLTemplateName)))

                    ' A missing key gives Nothing from the Hashtable indexer. Like a blank mapped
                    ' value, it leaves the old path in place.
                    If Not IsNothing(newFilePath) AndAlso newFilePath.Trim() <> "" Then
                        PnlCtrl.PanelPath = newFilePath
                    End If

                    If Not IsNothing(newXSLTemplate) AndAlso newXSLTemplate.Trim() <> "" Then
                        PnlCtrl.XSLTemplateName = newXSLTemplate
                    End If

                    ' Update the TabPanel and TabContainer names
                    If PnlCtrl.TabPanelName Is Nothing OrElse PnlCtrl.TabPanelName.Trim() = "" OrElse PnlCtrl.TabPanelName.IndexOf("{TABLE_NAME}") >= 0 Then
                        ' Blank tab names, or names still holding the {TABLE_NAME} token, are
                        ' rebuilt through ReplaceTableName with the table's class name, then made
                        ' unique within the page.
                        PnlCtrl.TabPanelName = pageDef.GetUniqueName(pageDef.ReplaceTableName(PnlCtrl.TabPanelName, NamingPolicy.GetClassName(PnlCtrl.TableName)), True)
                    End If

                    If PnlCtrl.TabContainerName Is Nothing OrElse PnlCtrl.TabContainerName.Trim() = "" OrElse PnlCtrl.TabContainerName.IndexOf("{TABLE_NAME}") >= 0 Then
                        PnlCtrl.TabContainerName = pageDef.GetUniqueName(pageDef.ReplaceTableName(PnlCtrl.TabContainerName, NamingPolicy.GetClassName(PnlCtrl.TableName)), True)
                    End If
                Next
            End If

        End Sub

        'Replace the Panel Path
        Friend Shared Sub ReplacePanelPath(ByVal oldFilePath As String, ByRef pnlCtrl As PanelControl)
            ' Uses the same lookup as ProcessPanelControl, but only lowercases oldFilePath without
            ' stripping folder or extension. Callers therefore pass the bare file name to get a
            ' match.
            Dim migrationPanelPath As Hashtable = DesignerUI.Main.MainForm.MigrationPanelPath
            If Not IsNothing(pnlCtrl) AndAlso Not IsNothing(migrationPanelPath) Then
                Dim newFilePath As String = CStr(migrationPanelPath.Item(BaseClasses.Utils.StringUtils.InvariantLCase(oldFilePath)))
                If Not IsNothing(newFilePath) AndAlso newFilePath.Trim() <> "" Then
                    pnlCtrl.PanelPath = newFilePath
                End If
            End If
        End Sub

        'we need to update the cbf file according to masterDic which is available in pagedef
        'FcsProto - Family switch
        'By the time we want to migration we don't need this anymore. pageDef is the master for cqPlugin
        Friend Shared Function RemoveCBFWithoutHtmlTag(ByVal CBF As ComponentDefinition) As ComponentDefinition
            ' Drops every compositor whose upper-cased name the stored layout never mentions, and
            ' returns the same CBF object changed in place. If the layout yields no dictionary, or
            ' anything throws, the CBF is returned with whatever was removed up to that point.
            Try
                Dim layout As LayoutDefinition
                Dim masterDic As Hashtable
                layout = LayoutDefinition.GetLayoutFromString(CBF.GetLayoutDefinition())
                masterDic = PageUtils.GetMasterDictionary(layout)
                If masterDic Is Nothing Then
                    Return CBF
                End If

                Dim compAttr As ComponentAttributeGroup
                Dim compName As String
                For Each compAttr In CBF.GetCompositors("")
                    compName = compAttr.GetAttribute("Name", Nothing)
                    If Not masterDic.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(compName)) Then
                        CBF.RemoveCompositor(compName, False)
                    End If
                Next
            Catch ex As Exception
                Return CBF
            End Try

            Return CBF
        End Function

        'FcsProto - Family switch, Update the DictionaryFromLayoutDefs from panelLayoutDef
        Friend Shared Sub UpdateMasterdictionaryFromPagePanels(ByVal pageDef As PageDefinition, ByVal MasterDictionary As Hashtable)
            ' Adds every non-blank name held by each panel's groups, labels, header, search
            ' controls, buttons and filters to MasterDictionary, as an upper-cased key with a
            ' Nothing value. Existing keys are left alone. A Nothing or empty panel array adds
            ' nothing, and an exception stops the scan with the names added so far kept.
            If pageDef.Panels Is Nothing Then
                'there a panel arry to process
            ElseIf pageDef.Panels.Length = 0 Then
                'Return null if we don't have any panels
            Else
                Try
                    For Each panelCtrl As PanelControl In pageDef.Panels
                        ' Example: a filter button named searchBtn is stored as SEARCHBTN, so any
                        ' later probe has to be upper-cased the same way.
                        If Not panelCtrl.AboveTableFilterButtonName Is Nothing _
                        AndAlso panelCtrl.AboveTableFilterButtonName.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.AboveTableFilterButtonName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.AboveTableFilterButtonName), Nothing)
                        End If

                        If Not panelCtrl.ButtonGroupName Is Nothing _
                        AndAlso panelCtrl.ButtonGroupName.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.ButtonGroupName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.ButtonGroupName), Nothing)
                        End If

                        If Not panelCtrl.GrandTotalGroup Is Nothing _
                        AndAlso panelCtrl.GrandTotalGroup.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.GrandTotalGroup)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.GrandTotalGroup), Nothing)
                        End If

                        If Not panelCtrl.GrandTotalLabel Is Nothing _
                        AndAlso panelCtrl.GrandTotalLabel.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.GrandTotalLabel)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.GrandTotalLabel), Nothing)
                        End If

                        If Not panelCtrl.HeaderRowName Is Nothing _
                        AndAlso panelCtrl.HeaderRowName.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.HeaderRowName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.HeaderRowName), Nothing)
                        End If

                        If Not panelCtrl.PageTotalGroup Is Nothing _
                        AndAlso panelCtrl.PageTotalGroup.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.PageTotalGroup)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.PageTotalGroup), Nothing)
                        End If

                        If Not panelCtrl.PageTotalLabel Is Nothing _
                        AndAlso panelCtrl.PageTotalLabel.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.PageTotalLabel)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.PageTotalLabel), Nothing)
                        End If

                        If Not panelCtrl.Pagination Is Nothing _
                        AndAlso panelCtrl.Pagination.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.Pagination)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.Pagination), Nothing)
                        End If

                        If Not panelCtrl.RecordRowName Is Nothing _
                        AndAlso panelCtrl.RecordRowName.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.RecordRowName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.RecordRowName), Nothing)
                        End If

                        If Not panelCtrl.SortByLabelName Is Nothing _
                        AndAlso panelCtrl.SortByLabelName.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.SortByLabelName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.SortByLabelName), Nothing)
                        End If

                        If Not panelCtrl.SearchGroupName Is Nothing _
                        AndAlso panelCtrl.SearchGroupName.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.SearchGroupName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.SearchGroupName), Nothing)
                        End If

                        If Not panelCtrl.OrderSortName Is Nothing _
                        AndAlso panelCtrl.OrderSortName.Trim <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.OrderSortName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.OrderSortName), Nothing)
                        End If

                        If Not panelCtrl.SelectRowCheckBoxName Is Nothing _
                        AndAlso panelCtrl.SelectRowCheckBoxName.Trim() <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.SelectRowCheckBoxName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.SelectRowCheckBoxName), Nothing)
                        End If

                        If Not panelCtrl.TabContainerName Is Nothing _
                        AndAlso panelCtrl.TabContainerName.Trim() <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.TabContainerName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.TabContainerName), Nothing)
                        End If

                        If Not panelCtrl.TabPanelName Is Nothing _
                        AndAlso panelCtrl.TabPanelName.Trim() <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.TabPanelName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.TabPanelName), Nothing)
                        End If

                        If Not panelCtrl.ToggleAllName Is Nothing _
                        AndAlso panelCtrl.ToggleAllName.Trim() <> "" _
                        AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.ToggleAllName)) = False Then
                            MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.ToggleAllName), Nothing)
                        End If

                        ' The header adds its title and, when it has one, its panel button's name.
                        If Not panelCtrl.PanelHeader Is Nothing Then
                            If Not panelCtrl.PanelHeader.PanelTitle Is Nothing _
                            AndAlso panelCtrl.PanelHeader.PanelTitle.Trim() <> "" _
                            AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.PanelHeader.PanelTitle)) = False Then
                                MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(panelCtrl.PanelHeader.PanelTitle), Nothing)
                            End If
                            If Not panelCtrl.PanelHeader.PanelButton Is Nothing Then
                                Dim bc As ButtonControl = panelCtrl.PanelHeader.PanelButton
                                If Not bc.Name Is Nothing _
                                AndAlso bc.Name.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(bc.Name)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(bc.Name), Nothing)
                                End If
                            End If
                        End If

                        If Not panelCtrl.SearchControls Is Nothing _
                        AndAlso panelCtrl.SearchControls.Length > 0 Then
                            ' Each search control adds its own name, its search button name and
                            ' its search text.
                            For Each psc As PageSearchControl In panelCtrl.SearchControls
                                If Not psc.Name Is Nothing _
                                AndAlso psc.Name.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(psc.Name)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(psc.Name), Nothing)
                                End If
                                If Not psc.SearchButtonName Is Nothing _
                                AndAlso psc.SearchButtonName.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(psc.SearchButtonName)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(psc.SearchButtonName), Nothing)
                                End If
                                If Not psc.SearchForText Is Nothing _
                                AndAlso psc.SearchForText.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(psc.SearchForText)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(psc.SearchForText), Nothing)
                                End If
                            Next
                        End If

                        If Not panelCtrl.Buttons Is Nothing _
                        AndAlso panelCtrl.Buttons.Length > 0 Then
                            ' Panel buttons add only their names.
                            For Each bc As ButtonControl In panelCtrl.Buttons
                                If Not bc.Name Is Nothing _
                                AndAlso bc.Name.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(bc.Name)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(bc.Name), Nothing)
                                End If
                            Next
                        End If

                        If Not panelCtrl.Filters Is Nothing _
                        AndAlso panelCtrl.Filters.Length > 0 Then
                            ' Each filter adds up to seven names: its above-column button, sort-by
                            ' name, label, from name, range text, to name and its own name.
                            For Each fc As FilterControl In panelCtrl.Filters
                                If Not fc.AboveColumnFilterButtonName Is Nothing _
                                AndAlso fc.AboveColumnFilterButtonName.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(fc.AboveColumnFilterButtonName)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(fc.AboveColumnFilterButtonName), Nothing)
                                End If
                                If Not fc.SortByName Is Nothing _
                                AndAlso fc.SortByName.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(fc.SortByName)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(fc.SortByName), Nothing)
                                End If
                                If Not fc.FilterLabel Is Nothing _
                                AndAlso fc.FilterLabel.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(fc.FilterLabel)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(fc.FilterLabel), Nothing)
                                End If
                                If Not fc.FromFilterName Is Nothing _
                                AndAlso fc.FromFilterName.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(fc.FromFilterName)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(fc.FromFilterName), Nothing)
                                End If
                                If Not fc.RangeFilterText Is Nothing _
                                AndAlso fc.RangeFilterText.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(fc.RangeFilterText)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(fc.RangeFilterText), Nothing)
                                End If
                                If Not fc.ToFilterName Is Nothing _
                                AndAlso fc.ToFilterName.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(fc.ToFilterName)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(fc.ToFilterName), Nothing)
                                End If
                                If Not fc.Name Is Nothing _
                                AndAlso fc.Name.Trim() <> "" _
                                AndAlso MasterDictionary.ContainsKey(BaseClasses.Utils.StringUtils.InvariantUCase(fc.Name)) = False Then
                                    MasterDictionary.Add(BaseClasses.Utils.StringUtils.InvariantUCase(fc.Name), Nothing)
                                End If
                            Next
                        End If

                    Next
                Catch ex As Exception
                    'return nothing in error case
                End Try
            End If

        End Sub

        '20984, Only skip fields in related pnlCtrl for relationship field filter on "SingleExceeded" case. "ManyExceeded" will use qrycontrol.
        Friend Shared Function IsFKInTableDef(ByVal FK As ForeignKey, ByVal tableDef As XmlTableDefinition) As Boolean
            ' Tells whether a table definition exposes the foreign key's first column. For a
            ' virtual table, a column matches through a query alias equal to the key's child
            ' table; otherwise through its own table name. Either way DisplayName must equal the
            ' first key column's name. Only the first key column is compared, and all comparisons
            ' are case-sensitive.
            If FK Is Nothing OrElse tableDef Is Nothing Then
                Return False
            End If

            For Each col As ColumnDefinition In tableDef.GetColumns
                'Dev 11 Statistics on Virtual
                If tableDef.Type = TABLETYPES.VIRTUAL Then
                    If Not col.TableAliasName Is Nothing AndAlso col.TableAliasName.Equals(FK.ChildTableName) AndAlso col.DisplayName.Equals(CType(FK.Columns(0), ForeignKeyColumn).Name) Then
                        Return True
                    End If
                ElseIf Not col.TableDef.TableName Is Nothing AndAlso col.TableDef.TableName.Equals(FK.ChildTableName) AndAlso col.DisplayName.Equals(CType(FK.Columns(0), ForeignKeyColumn).Name) Then
                    Return True
                End If
            Next
            Return False
        End Function
#End Region

        'Purpose: gets PageDefinition object from file system that is built by Prototype process according to current style
        Friend Shared Function GetPageDefProtoType(ByVal pnl As PanelControl) As PageDefinition
            ' Loads the prototype page definition stored for the panel's template path. A Nothing
            ' panel or a missing file returns Nothing, while unreadable or invalid XML throws to
            ' the caller.
            Dim pagedefinitionPath As String = ""
            If Not pnl Is Nothing Then
                pagedefinitionPath = CommonUtils.GetPageDefinitionFilePath("", pnl.PanelPath)
            End If

            GetPageDefProtoType = Nothing
            If File.Exists(pagedefinitionPath) Then
                ' The file is read as text and re-encoded to UTF-8 bytes for the serializer; the
                ' reader is closed before deserializing.
                Dim sr As StreamReader = New StreamReader(pagedefinitionPath)
                Dim pagedefinitionString As String = sr.ReadToEnd()
                sr.Close()

                Dim serializer As XmlSerializer = New XmlSerializer(GetType(PageDefinition))
                Dim stream As MemoryStream = New MemoryStream(StringToUTF8ByteArray(pagedefinitionString))

                ' The function name acts as the return variable: it is set here and returned at
                ' End Function.
                GetPageDefProtoType = DirectCast(serializer.Deserialize(stream), PageDefinition)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' UTF8Encoding.GetBytes writes no byte order mark, so the array holds only the encoded
        ''' text.
        ''' </summary>
        Friend Shared Function StringToUTF8ByteArray(ByVal pXmlString As String) As Byte()
            Dim encoding As UTF8Encoding = New UTF8Encoding()
            Dim byteArray As Byte() = encoding.GetBytes(pXmlString)
            Return byteArray
        End Function

        'Purpose: gets PageDefinition object from file system that is built by Prototype process according to current style
        Friend Shared Function GetPageDefProtoType(ByVal panelPath As String) As PageDefinition
            ' Same as the panel overload, but takes the template path directly. A blank path
            ' leaves the lookup path empty, File.Exists returns False for it, and the result is
            ' Nothing.
            Dim pagedefinitionPath As String = ""
            If Not panelPath Is Nothing AndAlso panelPath.Trim() <> "" Then
                pagedefinitionPath = CommonUtils.GetPageDefinitionFilePath("", panelPath)
            End If
            GetPageDefProtoType = Nothing
            If System.IO.File.Exists(pagedefinitionPath) Then
                Dim sr As StreamReader = New StreamReader(pagedefinitionPath)
                Dim pagedefinitionString As String = sr.ReadToEnd()
                sr.Close()

                Dim serializer As XmlSerializer = New XmlSerializer(GetType(PageDefinition))
                Dim stream As MemoryStream = New MemoryStream(StringToUTF8ByteArray(pagedefinitionString))

                GetPageDefProtoType = DirectCast(serializer.Deserialize(stream), PageDefinition)
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Chooses the menu orientation for a device size. Large defaults to Horizontal and Small
        ''' to Vertical unless the app's MenuStyle option says otherwise; DefaultToTheme hands the
        ''' choice to the current menu template. Built-in defaults come back upper-cased, while
        ''' option values come back exactly as stored. Any other device size keeps the upper-cased
        ''' Horizontal.
        ''' </summary>
        Friend Shared Function GetMenuStyle(ByVal deviceSize As Cdf.Constants.DeviceSizeEnum) As String
            Dim menuStyle As String = InvariantUCase("Horizontal")
            Select Case deviceSize
                Case Cdf.Constants.DeviceSizeEnum.Large
                    menuStyle = InvariantUCase("Horizontal")
                    If Not IsNothing(AppInfoSettings.Current.GetOptionValue("MenuStyle", "NewAppOptions/WebPageControls", Cdf.Constants.DeviceSizeEnum.Large)) Then
                        menuStyle = AppInfoSettings.Current.GetOptionString("MenuStyle", "NewAppOptions/WebPageControls", "", Cdf.Constants.DeviceSizeEnum.Large)
                    End If
                Case Cdf.Constants.DeviceSizeEnum.Small
                    menuStyle = InvariantUCase("Vertical")
                    If Not IsNothing(AppInfoSettings.Current.GetOptionValue("MenuStyle", "NewAppOptions/MobilePageControls", Cdf.Constants.DeviceSizeEnum.Large)) Then
                        menuStyle = AppInfoSettings.Current.GetOptionString("MenuStyle", "NewAppOptions/MobilePageControls", "", Cdf.Constants.DeviceSizeEnum.Large)
                    End If
            End Select

            ' The comparison is exact and case-sensitive, so only option text spelled
            ' DefaultToTheme triggers the template lookup.
            If menuStyle.Equals("DefaultToTheme") Then
                ' A menu builder over the device's current layout file decides the result. Small
                ' devices always get Vertical, and large ones get Vertical only when the
                ' template's menu isn't horizontal.
                Dim menu As PredefinedMenuBuilder = New PredefinedMenuBuilder(AppWizardUtils.GetCurrentMenuLayoutFullPath(deviceSize, Nothing), "", "", deviceSize)
                If Not menu Is Nothing Then
                    menuStyle = InvariantUCase("Horizontal")
                    Select Case deviceSize
                        Case Cdf.Constants.DeviceSizeEnum.Small
                            menuStyle = InvariantUCase("Vertical")
                    End Select

                    If Not menu.MenuTemplate.IsHorizontalMenu Then
                        menuStyle = InvariantUCase("Vertical")
                    End If
                End If
            End If

            Return menuStyle
        End Function

        ''' <summary>
        ''' Parses key,value pairs separated by semicolons into a Hashtable; for example a,1;b,2
        ''' gives a to 1 and b to 2. Entries without a comma are skipped, parts after the second are
        ''' ignored (a,1,x gives a to 1), and Nothing or an empty string gives an empty table. A
        ''' repeated key makes Hashtable.Add throw.
        ''' </summary>
        Friend Shared Function CreateHashtableFromStringMap(ByVal str As String) As Hashtable
            Dim delimiterchar As Char()
            Dim encodingDelimiter As String
            encodingDelimiter = ";"
            delimiterchar = encodingDelimiter.ToCharArray()

            Dim hash As Hashtable
            hash = New Hashtable

            If str = "" Then
                Return hash
            End If

            Dim arr As String()
            Dim entry As String
            Dim subarr As String()
            Dim sigdelimiter As String
            Dim sigdelimiterchar As Char()

            sigdelimiter = ","
            sigdelimiterchar = sigdelimiter.ToCharArray()

            arr = str.Split(delimiterchar)
            For Each entry In arr
                subarr = entry.Split(sigdelimiterchar)
                ' GetUpperBound above zero means the entry split into at least a key and a value.
                If subarr.GetUpperBound(0) > 0 Then
                    'subarr(0)= key
                    'subarr(1)= value
                    hash.Add(subarr(0), subarr(1))
                End If
            Next

            Return hash
        End Function

        ''' <summary>
        ''' Builds a tree node for a folder, first with its subfolders (recursively) and then its
        ''' .xml files; each node's Tag holds the DirectoryInfo or FileInfo. Folders named
        ''' Thumbnails are skipped, ignoring case. A failure listing subfolders or files drops only
        ''' that part of the tree.
        ''' </summary>
        Friend Shared Function GetFolderTreenode(ByVal dirinfo As DirectoryInfo) As TreeNode
            Dim folderNode As TreeNode
            folderNode = New TreeNode(dirinfo.Name)
            folderNode.Tag = dirinfo

            Try
                Dim subDirectories As System.IO.DirectoryInfo() = dirinfo.GetDirectories()

                For Each subDir As DirectoryInfo In subDirectories
                    If Not subDir.Name.Equals("Thumbnails", StringComparison.CurrentCultureIgnoreCase) Then
                        Dim newNode As TreeNode = GetFolderTreenode(subDir)
                        If Not IsNothing(newNode) Then
                            folderNode.Nodes.Add(newNode)
                        End If
                    End If
                Next
            Catch ex As Exception
                'nothing for now
            End Try
            Try
                Dim files As System.IO.FileInfo() = dirinfo.GetFiles()
                For Each finfo As FileInfo In files
                    Dim newNode As TreeNode = GetFileTreenode(finfo)
                    If Not IsNothing(newNode) Then
                        folderNode.Nodes.Add(newNode)
                    End If
                Next
            Catch ex As Exception
                'nothing for now
            End Try

            Return folderNode
        End Function

        ''' <summary>
        ''' Returns a node only for files whose extension is .xml in any case, labelled with the
        ''' name before the extension (Orders.xml gives Orders). Other files give Nothing, which
        ''' GetFolderTreenode skips.
        ''' </summary>
        Friend Shared Function GetFileTreenode(ByVal finfo As FileInfo) As TreeNode
            Dim fileNode As TreeNode = Nothing
            If InvariantLCase(finfo.Extension) = InvariantLCase(".xml") Then
                Try
                    Dim filename As String

                    filename = finfo.Name.Substring(0, finfo.Name.IndexOf(finfo.Extension))

                    fileNode = New TreeNode(filename)
                    fileNode.Tag = finfo
                Catch ex As Exception
                    Dim strErr As String
                    strErr = ex.Message
                End Try
            End If

            Return fileNode
        End Function

        ''taking input filename, it checks whether the file is available for overwriting?
        ''1.Check whether the file is read only
        ''2.if yes, generates a new file name by appending numbers at the end
        '' and then come with the new name for the file
        Friend Shared Function GetWritableFileName(ByVal fileName As String) As String
            ' A file that may be written, or doesn't exist, keeps its name. Prompting is off, so
            ' no dialog appears, but if the main form allows overwriting, the read-only flag is
            ' cleared as a side effect.
            If IsWriteAllowed(fileName, False, False, "saved", False) Then
                Return fileName
            End If

            ' Otherwise the numbers 1 to 99 are inserted before the last dot until a candidate is
            ' writable or absent. C:\p\Page.aspx tries C:\p\Page1.aspx, then C:\p\Page2.aspx. With
            ' no dot after the first character, the number is appended at the end. If all 99
            ' candidates are read-only, Nothing is returned.
            Dim index As Integer = 1
            Dim BreakPoint As Integer = fileName.LastIndexOf(".")

            Dim newFileName As String = fileName
            While (index < 100)
                If (BreakPoint > 0) Then
                    newFileName = fileName.Substring(0, BreakPoint) & index.ToString() & fileName.Substring(BreakPoint)
                Else
                    newFileName = fileName & index.ToString()
                End If

                If IsWriteAllowed(newFileName, False, False, "saved", False) Then
                    Return newFileName
                End If
                index = index + 1
            End While

            'System should never get control here. If it has, some kind of infrastructure issue.
            Return Nothing

        End Function

        Friend Shared Function GetTextForMigrationFiles(ByVal fnames As List(Of String)) As String
            ' Builds the read-only migration message: a heading, each distinct file name once in
            ' sorted order, then the checkout steps. Nothing or an empty list gives Nothing. The
            ' caller's list itself is sorted and deduplicated, because List is passed by
            ' reference.
            If fnames Is Nothing OrElse fnames.Count = 0 Then
                Return Nothing
            End If

            Dim _message As String = "GalvaVik Designer is unable to migrate your application because these read-only files cannot be updated:" & vbNewLine & vbNewLine

            ' Eliminate duplicates in fname list
            PageUtils.EliminateDuplicatesAndSort(fnames)

            For Each fname As String In fnames
                _message = _message & fname & vbNewLine
            Next

            _message = _message & vbNewLine & "If these files are managed by a source code control system:" & vbNewLine

            _message = _message & "Step 1:  Check out these files from your source code control system." & vbNewLine
            _message = _message & "Step 2:  Open your application in GalvaVik Designer to continue migrating your application." & vbNewLine & vbNewLine

            Return _message
        End Function

        'Theme change showing wrong message.
        Friend Shared Function GetTextForMigrationWarning(ByVal filename As String) As String()
            ' Returns two strings for a two-part dialog. Element 0 is the heading shown above the
            ' file list, and element 1 holds the instructions, which start with a pointer to the
            ' full list when a file name is given.
            Dim _dialogMessage(1) As String
            _dialogMessage(0) = ""
            _dialogMessage(1) = ""

            'in part 1, we warn the user about migration read-only issue
            _dialogMessage(0) = "GalvaVik Designer is unable to migrate your application because these read-only files cannot be" & vbCrLf & _
                                " updated, moved or deleted:" & vbCrLf & vbCrLf

            If Not filename Is Nothing AndAlso filename.Trim() <> "" Then
                _dialogMessage(1) = _dialogMessage(1) & vbNewLine & "See " & filename & vbCrLf & " for a complete list of files." & vbCrLf
            End If

            _dialogMessage(1) = _dialogMessage(1) & vbNewLine & "If these files are managed by a source code control system:" & vbCrLf
            _dialogMessage(1) = _dialogMessage(1) & "Step 1:  Click ‘Cancel’ to suspend migrating your application." & vbCrLf
            _dialogMessage(1) = _dialogMessage(1) & "Step 2:  Check out these files from your source code control system." & vbCrLf
            _dialogMessage(1) = _dialogMessage(1) & "Step 3:  Open your application in GalvaVik Designer to continue migrating your application." & vbCrLf & vbCrLf

            _dialogMessage(1) = _dialogMessage(1) & "To overwrite these read-only files:" & vbCrLf
            _dialogMessage(1) = _dialogMessage(1) & "Click ‘Overwrite’ to continue migrating your application."

            Return _dialogMessage
        End Function

        'Theme change showing wrong message.
        Friend Shared Function GetTextForThemeChangeWarning(ByVal filename As String) As String()
            ' Same two-part layout as the migration warning, worded for a page style change.
            Dim _dialogMessage(1) As String
            _dialogMessage(0) = ""
            _dialogMessage(1) = ""

            'in part 1, we warn the user about migration read-only issue
            _dialogMessage(0) = "GalvaVik Designer is unable to change your application's page style because these read-only files cannot be updated:" & vbCrLf & vbCrLf

            If Not filename Is Nothing AndAlso filename.Trim() <> "" Then
                _dialogMessage(1) = _dialogMessage(1) & vbNewLine & "See " & filename & " for a complete list of files." & vbCrLf
            End If

            _dialogMessage(1) = _dialogMessage(1) & vbNewLine & "If these files are managed by a source code control system:" & vbCrLf
            _dialogMessage(1) = _dialogMessage(1) & "Step 1:  Click ‘Cancel’ to suspend changing your page style." & vbCrLf
            _dialogMessage(1) = _dialogMessage(1) & "Step 2:  Check out these files from your source code control system." & vbCrLf
            _dialogMessage(1) = _dialogMessage(1) & "Step 3:  Open the Application Wizard and change your application’s page style." & vbCrLf & vbCrLf

            _dialogMessage(1) = _dialogMessage(1) & "To overwrite these read-only files:" & vbCrLf
            _dialogMessage(1) = _dialogMessage(1) & "Click ‘Overwrite’ to change your application’s page style."

            Return _dialogMessage
        End Function

        Friend Shared Function GetTextForReadOnlyWarning(ByVal filename As String, Optional ByVal action As String = "saved", Optional ByVal ask As Boolean = True) As String
            Dim _message As String

            ' Single-file message that names the action; for example, action deleted gives cannot
            ' be deleted. With ask, it ends with the overwrite question that the overwrite dialogs
            ' answer.
            _message = filename & vbNewLine & "cannot be " & action & " because the file is write-protected." & vbNewLine & vbNewLine
            _message = _message & "• If this file is managed by a source code control system, check out this file before saving it." & vbNewLine & vbNewLine
            _message = _message & "• If this file is in use by another program, close the other program before saving this file." & vbNewLine & vbNewLine

            If ask Then
                _message = _message & "Do you want to overwrite this file and save your changes?"
            End If

            Return _message
        End Function

        '23608 the system should not either perform any action within GalvaVik Designer (eg, delete) nor should it otherwise carry on any action (eg, building the project) that includes this file.
        Friend Shared Function GetTextForReadOnlyWarningMultipleFiles(ByVal fnames As List(Of String), Optional ByVal step2action As String = "Rebuild your application (Build, Rebuild All)", Optional ByVal action As String = "modify", Optional ByVal maximumFiles As Integer = 10) As String
            Dim _message As String

            ' Lists distinct file names in sorted order, changing the caller's list, capped at
            ' maximumFiles and followed by an ellipsis line. With 12 files and the default cap of
            ' 10, the first ten are listed, then a line of three dots. A cap of zero or less lists
            ' every file. step2action appears in both step lists, each time followed by a period.
            _message = "GalvaVik Designer cannot " & action & " these read-only files:" & vbNewLine & vbNewLine

            ' Eliminate duplicates in fname list
            PageUtils.EliminateDuplicatesAndSort(fnames)

            'We will only return 10 filenames rather than ALL
            If maximumFiles > 0 AndAlso fnames.Count > maximumFiles Then
                For n As Integer = 0 To maximumFiles - 1
                    _message = _message & fnames(n) & vbNewLine
                Next
                _message = _message & "..." & vbNewLine
            Else
                For Each fname As String In fnames
                    _message = _message & fname & vbNewLine
                Next
            End If

            _message = _message & vbNewLine & "If these files are managed by a source code control system:"

            _message = _message & vbNewLine & "Step 1:  Check out these files from your source code control system."

            _message = _message & vbNewLine & "Step 2:  " & step2action & "."

            _message = _message & vbNewLine & vbNewLine & "To overwrite these read-only files:"
            _message = _message & vbNewLine & "Step 1:  Select Build, Source Control, Overwrite read-only files without asking"
            _message = _message & vbNewLine & "Step 2:  " & step2action & "." & vbNewLine

            Return _message
        End Function

        'theme change shows wrong message
        Friend Shared Function GetTextForReadOnlyWarningMultipleFilesOverwriteOption(Optional ByVal action As String = "modify") As String()
            ' Two-part text for the overwrite dialog: the heading with the action, then
            ' instructions ending in the overwrite question. The file list itself is passed to the
            ' dialog separately.
            Dim _textForUser(1) As String
            _textForUser(0) = ""
            _textForUser(1) = ""

            _textForUser(0) = "GalvaVik Designer cannot " & action & " these read-only files:" & vbNewLine & vbNewLine

            'second par, message to cc users.
            _textForUser(1) = _textForUser(1) & "If these files are managed by a source code control system:" & vbNewLine
            _textForUser(1) = _textForUser(1) & "Step 1: Check out these files from your source code control system." & vbNewLine
            _textForUser(1) = _textForUser(1) & "Step 2: Retry the operation you were attempting to perform." & vbNewLine & vbNewLine

            _textForUser(1) = _textForUser(1) & "If these files are in use by another program, close the other program " & vbNewLine
            _textForUser(1) = _textForUser(1) & "and retry the operation you were attempting to perform." & vbNewLine & vbNewLine

            _textForUser(1) = _textForUser(1) & "Do you want to overwrite these files and save your changes?"

            Return _textForUser
        End Function

        'Get errormessage regarding write attributes for directories (use this to display read only error messages for multiple directories)
        ' SEE PageUtils.GetTextForReadOnlyWarningMultipleFilesOverwriteOption for more info
        '21071, the source code may provide more than one directory name, we need to merge them into one message.
        Friend Shared Function GetTextForReadOnlyWarningDirectory(ByVal dnames As List(Of String), Optional ByVal action As String = "modify") As String()
            ' Directory version of the two-part text. dnames is sorted and deduplicated in place;
            ' IsDirectoryWritable passes that same list to its dialog.
            Dim _textForUser(1) As String
            _textForUser(0) = ""
            _textForUser(1) = ""

            _textForUser(0) = "GalvaVik Designer cannot " & action & " these directories because they contain read-only files:" & vbNewLine & vbNewLine

            '21071, Eliminate duplicate dnames here.
            PageUtils.EliminateDuplicatesAndSort(dnames)

            'second par, message to cc users.
            _textForUser(1) = _textForUser(1) & "If these folders are managed by a source code control system:" & vbNewLine
            _textForUser(1) = _textForUser(1) & "Step 1: Check out these folders from your source code control system." & vbNewLine
            _textForUser(1) = _textForUser(1) & "Step 2: Retry the operation you were attempting to perform." & vbNewLine & vbNewLine

            _textForUser(1) = _textForUser(1) & "If these folders are in use by another program, close the other program " & vbNewLine
            _textForUser(1) = _textForUser(1) & "and retry the operation you were attempting to perform." & vbNewLine & vbNewLine

            _textForUser(1) = _textForUser(1) & "Do you want to overwrite these directories and save your changes?"
            Return _textForUser
        End Function

        'To exclude duplicated error message.
        Friend Shared Sub EliminateDuplicatesAndSort(ByRef sourceList As List(Of String))
            ' Nothing and empty lists are left as they are.
            If sourceList Is Nothing Then
                Return
            ElseIf sourceList.Count = 0 Then
                Return
            End If

            ' Sort the list to remove duplicates.
            sourceList.Sort()

            'exclude duplicated elements in list
            Dim count As Integer = sourceList.Count - 1
            ' After sorting, equal strings sit next to each other, so walking down from the end
            ' and removing the later of each equal pair removes duplicates without disturbing
            ' indexes still to visit. Example: b, a, b sorts to a, b, b; comparing indexes 1 and 2
            ' removes the second b, leaving a, b. The = test is case-sensitive under VB's default
            ' binary comparison.
            While (count > 0)
                count = count - 1
                If sourceList(count) = sourceList(count + 1) Then
                    sourceList.RemoveAt(count + 1)
                End If 'matching
            End While 'count > 0
        End Sub

#Region "Master Page Family Properties"

        Friend Shared Function GetMasterPageSubType(ByVal fileName As String, ByVal isFullPath As Boolean) As ComponentSubType
            ' Reads a master page's sub type from its component definition file. It falls back to
            ' Family when the name is empty, when the .xml file is missing, when it fails
            ' IsFileOK, or when it can't be loaded. A definition without a SubType attribute
            ' counts as Modern.
            If String.IsNullOrEmpty(fileName) Then
                Return ComponentSubType.Family
            End If

            Dim fullPath As String
            If isFullPath Then
                fullPath = fileName
            Else
                ' A bare name is resolved inside the application's Master Pages folder.
                fullPath = SharedUtils.GetApplicationPath("Master Pages", fileName, "")
            End If

            ' The text after the last dot is replaced with .xml, or .xml is appended when there is
            ' no dot. For example, Main.master becomes Main.xml.
            If Not fullPath.ToLowerInvariant.EndsWith(".xml") Then
                Dim position As Integer = fullPath.LastIndexOf("."c)
                If position < 0 Then
                    fullPath = fullPath & ".xml"
                Else
                    fullPath = fullPath.Substring(0, position) & ".xml"
                End If
            End If

            If Not System.IO.File.Exists(fullPath) Then
                Return ComponentSubType.Family
            End If

            If Not ComponentDefinition.IsFileOK(New System.IO.FileInfo(fullPath)) Then
                Return ComponentSubType.Family
            End If

            Dim masterPageCBF As ComponentDefinition = CacheUtils.CreateComponentDefinition(fullPath)
            If masterPageCBF Is Nothing Then
                Return ComponentSubType.Family
            End If

            If masterPageCBF.IsSelfAttributeExisting("SubType") Then
                Return ComponentDefinitionRoutines.ConvertToComponentSubType(masterPageCBF.GetSelfAttribute("SubType", Nothing))
            Else
                Return ComponentSubType.Modern
            End If
        End Function

        Friend Shared Function GetMasterPageDeviceSize(ByVal fileName As String, ByVal isFullPath As Boolean) As Cdf.Constants.DeviceSizeEnum
            ' Works out a master page's device size from its .xml definition. Empty names and
            ' missing files count as Large, and a name ending in ForbiddenMobile.xml counts as
            ' Small without the file being checked. Otherwise CommonUtils decides from the path.
            If String.IsNullOrEmpty(fileName) Then
                Return Cdf.Constants.DeviceSizeEnum.Large
            End If

            If Not isFullPath Then
                ' A relative name may carry a Master Pages prefix with ~ or .., in either slash
                ' style; it is removed before resolving in the Master Pages folder. For example,
                ' ~/Master Pages/Main.master becomes Main.master there.
                fileName = fileName.Replace("~\Master Pages\", "")
                fileName = fileName.Replace("~/Master Pages/", "")
                fileName = fileName.Replace("..\Master Pages\", "")
                fileName = fileName.Replace("../Master Pages/", "")
                fileName = SharedUtils.GetApplicationPath("Master Pages", fileName, "")
            End If

            If Not fileName.ToLowerInvariant.EndsWith(".xml") Then
                Dim position As Integer = fileName.LastIndexOf("."c)
                Dim slash As Integer = fileName.LastIndexOfAny({"\"c, System.IO.Path.DirectorySeparatorChar})
                If position < 0 Then
                    fileName = fileName & ".xml"
                ElseIf position > slash Then
                    ' The extension is replaced only when the last dot comes after the last
                    ' separator, so a dot in a folder name is not taken for an extension. Example:
                    ' "C:\my.folder\Main" becomes "C:\my.folder\Main.xml", not "C:\my.xml".
                    fileName = fileName.Substring(0, position) & ".xml"
                Else
                    fileName = fileName & ".xml"
                End If
            End If

            ' The Small check comes before the existence check, so these names are Small even when
            ' their files are absent.
            If fileName.EndsWith("ForbiddenMobile.xml") OrElse fileName.EndsWith("ForbiddenMobile.aspx") OrElse fileName.EndsWith("SharePointMobile.master") Then
                Return Cdf.Constants.DeviceSizeEnum.Small
            End If

            If Not System.IO.File.Exists(fileName) Then
                Return Cdf.Constants.DeviceSizeEnum.Large
            End If

            Return CommonUtils.GetDeviceSizeFromFilePath(fileName)
        End Function

#End Region

        ' External action will be 'Saved', 'Deleted', 'Moved', 'Copied', etc
        Friend Shared Function IsWriteAllowed(ByVal filename As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True, Optional ByVal action As String = "saved", Optional ByVal stayOnTop As Boolean = False) As Boolean
            ' Decides whether a file may be written, in this order. A blank name gives False.
            ' Missing files and ignored extensions give True. The global overwrite setting or
            ' force clears read-only and gives True. A read-only file then gives False without a
            ' prompt, or the user's choice with one. Any other file gives True.
            If filename Is Nothing OrElse filename.Trim() = "" Then
                Return False
            End If

            If IgnoreFile(filename) Then
                Return True
            End If

            ' Force and the global setting change the file's attributes as a side effect, even
            ' when the caller goes on not to write it.
            If DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles OrElse force Then
                If BaseClasses.Utils.FileUtils.IsFileHasAttributes(filename, FileAttributes.ReadOnly) Then
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
                End If
                Return True
            End If

            If BaseClasses.Utils.FileUtils.IsFileHasAttributes(filename, FileAttributes.ReadOnly) Then
                If prompt = False Then
                    Return False
                End If

                'ask user if we can overwrite file if it is set to read-only
                Dim _message As String = GetTextForReadOnlyWarning(filename, action, True)
                Dim _builderMessage As New ButtonsForOverwriteMessageBox(New String() {"Overwrite", "No", ""})

                ' Using disposes the dialog after its result is read, including on the Return
                ' paths inside the block.
                Using form As New OverwriteMessageBox(_message, "Save Changes?", _builderMessage)

                ' stayOnTop keeps the prompt above other windows and shows it in the taskbar.
                If (stayOnTop) Then
                    form.TopMost = True
                    form.ShowInTaskbar = True
                End If

                Select Case form.ShowDialog()
                    ' Only a Yes result clears the read-only flag. Any other result, including
                    ' closing the dialog, refuses the write.
                    Case DialogResult.Yes
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
                        Return True
                    Case Else
                        Return False
                End Select
                End Using
            End If

            Return True
        End Function

        'Enhancement 4678 - Detect read-only files in Designer and ask user to overwrite them
        'Given a directory this method returns a list of directories that are not write perm enabled for the files contained in the directory
        Friend Shared Function IsDirectoryWritable(ByVal dirName As String, Optional ByVal recursive As Boolean = True, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = False, Optional ByVal action As String = "save", Optional ByVal topMost As Boolean = False) As List(Of String)
            ' Returns the folders, this one and (with recursive) every one below it, that hold at
            ' least one entry IsWriteAllowed refuses. Entries are checked with prompting off.
            ' Subfolder entries pass there, because IgnoreFile treats a path that isn't an
            ' existing file as one to skip. With prompt on, a single dialog covers all the
            ' collected folders.
            Dim dirsNotWritable As List(Of String) = New List(Of String)

            If dirName Is Nothing OrElse dirName.Trim() = "" Then
                Return dirsNotWritable
            End If

            ' Blank, missing or listed folders give an empty list, and a listed folder also has
            ' its read-only state cleared by IgnoreFolder.
            If IgnoreFolder(dirName) Then
                Return dirsNotWritable
            End If

            ' If the directory does not exist, no need to check for writable.
            If Not Directory.Exists(dirName) Then
                Return dirsNotWritable
            End If

            ' Get the directory contents
            Dim dirContents As String() = Directory.GetFileSystemEntries(dirName)

            For Each entry As String In dirContents
                ' With force True, every file's read-only flag is cleared here and no folder gets
                ' reported.
                If Not IsWriteAllowed(entry, force, False, "saved", False) Then
                    dirsNotWritable.Add(dirName)
                    ' One refused entry is enough to report the folder, so the remaining entries
                    ' aren't checked.
                    Exit For
                End If
            Next

            If recursive Then
                Dim subdirs As String() = Directory.GetDirectories(dirName)
                If Not subdirs Is Nothing AndAlso subdirs.Length > 0 Then
                    For Each subdir As String In subdirs
                        ' Nested calls pass prompt False, so the dialog is shown at most once,
                        ' from the outermost call.
                        dirsNotWritable.AddRange(IsDirectoryWritable(subdir, True, force, False, action, False))
                    Next
                End If
            End If

            If Not dirsNotWritable Is Nothing AndAlso dirsNotWritable.Count > 0 Then
                If prompt Then
                    'ask user if we can overwrite file if it is set to read-only
                    EliminateDuplicatesAndSort(dirsNotWritable)
                    Dim _builderMessage As New ButtonsForOverwriteMessageBox(New String() {"Overwrite", "", "Cancel"})
                    Dim dialogMessage As String() = GetTextForReadOnlyWarningDirectory(dirsNotWritable, action)
                    Dim _form As New OverwriteMessageBox(dialogMessage(0), dialogMessage(1), dirsNotWritable, "Save Changes?", _builderMessage)
                    If (topMost) Then
                        _form.TopMost = True
                        _form.ShowInTaskbar = True
                    End If

                    Select Case _form.ShowDialog()
                        ' Yes re-runs the scan with force, clearing read-only flags throughout,
                        ' and then returns an empty list. Cancel returns the list. Any other
                        ' result also ends by returning the list.
                        Case DialogResult.Yes
                            ' This can potentially change all the files in the directory - to read write mode.
                            IsDirectoryWritable(dirName, recursive, True, False, "save", False)
                            dirsNotWritable.Clear()
                        Case DialogResult.Cancel
                            Return dirsNotWritable
                    End Select
                End If
            End If

            Return dirsNotWritable
        End Function

        ''' <summary>
        ''' Returns True for empty or nonexistent folders, so callers skip them. A folder with a
        ''' listed folder name has all its files made writable as a side effect.
        ''' </summary>
        Private Shared Function IgnoreFolder(ByVal folderPath As String) As Boolean
            If String.IsNullOrEmpty(folderPath) Then
                Return True
            End If

            If Not Directory.Exists(folderPath) Then
                Return True
            End If

            ' Only the last path segment is compared, ignoring case, against the fixed folder
            ' list.
            Dim directoryName As String = Path.GetFileName(folderPath)
            For Each dirName As String In IgnoreReadOnlyFolders
                If String.Compare(dirName, directoryName, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                    BaseClasses.Utils.FileUtils.SetDirectoryReadOnly(folderPath, False)
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Marks paths that the write checks skip: an empty path, a path that isn't an existing
        ''' file, or a file whose extension is on the fixed list; that last case also clears the
        ''' file's read-only flag. Because missing files count as skippable, IsWriteAllowed accepts
        ''' new destination files without prompting.
        ''' </summary>
        Private Shared Function IgnoreFile(ByVal filePath As String) As Boolean
            If String.IsNullOrEmpty(filePath) Then
                Return True
            End If

            If Not File.Exists(filePath) Then
                Return True
            End If

            ' Path.GetExtension includes the leading dot, which matches the form of the list
            ' entries; the comparison ignores case.
            Dim fileExtension As String = Path.GetExtension(filePath)
            For Each fileExt As String In IgnoreReadOnlyFilesExtensions
                If String.Compare(fileExtension, fileExt, True, System.Globalization.CultureInfo.InvariantCulture) = 0 Then
                    ' Source control files are always made writable.
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(filePath, False)
                    Return True
                End If
            Next

            Return False
        End Function

        ''' <summary>
        ''' Fixed lists read by IgnoreFolder and IgnoreFile; their entries are compared without
        ''' regard to case.
        ''' </summary>
        Private Shared IgnoreReadOnlyFolders As String() = New String() {".svn"}

        Private Shared IgnoreReadOnlyFilesExtensions As String() = New String() {".scc"}

        'Enhancement 4678 - Detect read-only files in Designer and ask user to overwrite them
        Friend Shared Function IsWriteAllowedWithCancel(ByVal filename As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True, Optional ByVal action As String = "saved") As DialogResult
            ' Same checks and side effects as IsWriteAllowed, reported as a DialogResult: Yes
            ' wherever that returns True, No for a blank name or for a read-only file with
            ' prompting off, and otherwise the dialog's own result, such as No or Cancel.
            If filename Is Nothing OrElse filename.Trim() = "" Then
                Return DialogResult.No
            End If

            If IgnoreFile(filename) Then
                Return DialogResult.Yes
            End If

            If DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles OrElse force Then
                If BaseClasses.Utils.FileUtils.IsFileHasAttributes(filename, FileAttributes.ReadOnly) Then
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
                End If
                Return DialogResult.Yes
            End If

            If BaseClasses.Utils.FileUtils.IsFileHasAttributes(filename, FileAttributes.ReadOnly) Then
                If prompt = False Then
                    Return DialogResult.No
                End If

                'ask user if we can overwrite file if it is set to read-only
                Dim _result As DialogResult = DialogResult.Yes
                Dim _message As String = GetTextForReadOnlyWarning(filename, action, True)

                Dim _builderMessage As New ButtonsForOverwriteMessageBox(New String() {"Overwrite", "No", "Cancel"})
                Dim _form As New OverwriteMessageBox(_message, "Save Changes?", _builderMessage)
                _result = _form.ShowDialog()

                ' Only Yes clears the read-only flag; No and Cancel are handed back unchanged, so
                ' callers can tell skipping apart from aborting.
                If _result = Windows.Forms.DialogResult.Yes Then
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(filename, False)
                    Return DialogResult.Yes
                Else
                    Return _result
                End If
            End If

            Return DialogResult.Yes
        End Function

        'Enhancement 4678: this is the source copy routine which mimics File.Copy but checks for read-only destination file
        'before overwriting the file. Also checks if the source file exists such that File.Copy will actually succeed.
        'Function Returns FALSE if copy was unsuccessful or if not attempted...if a source file must exist
        Friend Shared Function CopyFileConditionally(ByVal sourceFile As String, ByVal destFile As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True) As Boolean
            ' Identical files, which includes two missing files or two empty names, count as a
            ' successful copy with nothing written.
            If AreFilesIdentical(sourceFile, destFile) Then
                Return True
            End If

            ' Copies only when the source exists and IsWriteAllowed accepts the destination;
            ' File.Copy then overwrites it. A destination that doesn't exist yet is accepted
            ' without prompting.
            If sourceFile IsNot Nothing AndAlso sourceFile.Trim() <> "" AndAlso File.Exists(sourceFile) AndAlso IsWriteAllowed(destFile, force, prompt, "saved", False) Then
                File.Copy(sourceFile, destFile, True)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' This method compares the 2 files and return true, if both the files are identical
        ''' </summary>
        ''' <param name="sourceFile"></param>
        ''' <param name="destFile"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Friend Shared Function AreFilesIdentical(ByVal sourceFile As String, ByVal destFile As String) As Boolean
            'both the files are none
            If (String.IsNullOrEmpty(sourceFile) And String.IsNullOrEmpty(destFile)) Then
                Return True

            ElseIf (String.IsNullOrEmpty(sourceFile) And Not String.IsNullOrEmpty(destFile)) Then
                Return False

            ElseIf (Not String.IsNullOrEmpty(sourceFile) And String.IsNullOrEmpty(destFile)) Then
                Return False

            ElseIf (Not File.Exists(sourceFile) And Not File.Exists(destFile)) Then 'both do not exist
                ' Two paths that both lack files count as identical, as do two empty names.
                ' Exactly one missing or empty side counts as different.
                Return True

            ElseIf (File.Exists(sourceFile) And Not File.Exists(destFile)) Then 'the destination file does not exist
                Return False

            ElseIf (Not File.Exists(sourceFile) And File.Exists(destFile)) Then ' the source file does not exist
                Return False

            Else
                ' Both files exist, so their bytes are read fully into memory and compared.
                ' Lengths are checked first, so files of different sizes return before the byte
                ' loop.
                Dim sourceBinaryArray As Byte() = FileUtils.ReadBinaryFile(sourceFile)
                Dim destBinaryArray As Byte() = FileUtils.ReadBinaryFile(destFile)

                If sourceBinaryArray.Length <> destBinaryArray.Length Then
                    Return False
                End If

                Dim count As Integer
                For count = 0 To sourceBinaryArray.Length - 1
                    If sourceBinaryArray(count) <> destBinaryArray(count) Then
                        Return False
                    End If
                Next

                Return True
            End If
        End Function

        Friend Shared Function AreFileAndStringIdentical(ByVal sourceFile As String, ByVal content As String) As Boolean

            ' A missing or empty path never matches, not even empty content.
            If String.IsNullOrEmpty(sourceFile) OrElse Not File.Exists(sourceFile) Then
                Return False
            End If

            Dim fileContent As String = CommonUtils.ReadTextFile(sourceFile)
            ' CompareOrdinal compares character codes, so differences in case or culture make the
            ' two differ.
            If String.CompareOrdinal(fileContent, content) = 0 Then
                Return True
            Else
                Return False
            End If

        End Function

        Friend Shared Function CopyFileConditionallyWithCancel(ByVal sourceFile As String, ByVal destFile As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True) As DialogResult
            ' Identical files report Yes without copying.
            If AreFilesIdentical(sourceFile, destFile) Then
                Return DialogResult.Yes
            End If

            ' A missing source, or a write check result other than Yes, No or Cancel, ends as No.
            If sourceFile IsNot Nothing AndAlso sourceFile.Trim() <> "" AndAlso File.Exists(sourceFile) Then
                Select Case IsWriteAllowedWithCancel(destFile, force, prompt, "saved")
                    Case DialogResult.Yes
                        File.Copy(sourceFile, destFile, True)
                        Return DialogResult.Yes
                    Case DialogResult.No
                        Return DialogResult.No
                    Case DialogResult.Cancel
                        Return DialogResult.Cancel
                End Select
            End If

            Return DialogResult.No
        End Function


        'Enhancement 4678: this is the destination file DEL routine which mimics File.Del but checks for read-only destination file
        'Also checks if the source file exists such that File.Del will actually succeed.
        'Function Returns FALSE if del was unsuccessful or if read-only destination file detected and file is ignored by user
        Friend Shared Function DeleteFileConditionally(ByVal destFile As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True) As Boolean
            ' Missing files and files with an ignored extension report success without File.Delete
            ' being called; IgnoreFile only makes the ignored ones writable.
            If IgnoreFile(destFile) Then
                Return True
            End If

            ' Otherwise the file is deleted once IsWriteAllowed accepts it, prompting with the
            ' deleted wording when the file is read-only.
            If IsWriteAllowed(destFile, force, prompt, "deleted", False) Then
                File.Delete(destFile)
                Return True
            Else
                Return False
            End If
        End Function

        Friend Shared Function DeleteFileConditionallyWithCancel(ByVal destFile As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True) As DialogResult
            ' Missing or ignored files report Yes without a delete, just as in the Boolean
            ' version.
            If IgnoreFile(destFile) Then
                Return DialogResult.Yes
            End If

            ' This version repeats IsWriteAllowed's steps inline, so the delete follows directly
            ' on each path that grants it.
            If DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles OrElse force Then
                If BaseClasses.Utils.FileUtils.IsFileHasAttributes(destFile, FileAttributes.ReadOnly) Then
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(destFile, False)
                End If
                File.Delete(destFile)
                Return DialogResult.Yes
            End If

            If BaseClasses.Utils.FileUtils.IsFileHasAttributes(destFile, FileAttributes.ReadOnly) Then
                If prompt = False Then
                    Return DialogResult.No
                End If

                'ask user if we can overwrite file if it is set to read-only
                Dim _result As DialogResult = DialogResult.Yes
                Dim _message As String = GetTextForReadOnlyWarning(destFile, "deleted", True)
                ' The prompt here is a standard Yes, No, Cancel message box rather than the
                ' overwrite dialog, and only Yes leads to a delete.
                _result = MessageBox.Show(_message, "Save Changes?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

                If _result = Windows.Forms.DialogResult.Yes Then
                    BaseClasses.Utils.FileUtils.SetFileReadOnly(destFile, False)
                    File.Delete(destFile)
                    Return DialogResult.Yes
                Else
                    Return _result
                End If
            Else
                ' A file that isn't read-only is deleted without asking.
                File.Delete(destFile)
                Return DialogResult.Yes
            End If
        End Function

        'Enhancement 4678: this is the source and destination file MOVE routine which mimics File.Copy and File.Delete but checks for
        'read-only destination file before overwriting the file. Also checks if the source file exists such that File.Move will actually succeed.
        'Function Returns FALSE if move was unsuccessful or if read-only destination file detected and file copy action is ignored
        Friend Shared Function MoveFileConditionally(ByVal sourceFile As String, ByVal destFile As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True) As Boolean
            ' A missing or blank source gives False. When the destination already holds the same
            ' bytes, the move becomes deleting the source, which still needs permission to delete
            ' it.
            If Not sourceFile Is Nothing AndAlso sourceFile.Trim() <> "" AndAlso File.Exists(sourceFile) Then
                If AreFilesIdentical(sourceFile, destFile) Then
                    'delete and return false if user cancels prompt
                    If IsWriteAllowed(sourceFile, force, prompt, "deleted", False) Then
                        File.Delete(sourceFile)
                        Return True
                    Else
                        Return False
                    End If
                ElseIf IsWriteAllowed(destFile, force, prompt, "saved", False) AndAlso IsWriteAllowed(sourceFile, force, prompt, "deleted", False) Then
                    'move file to destination
                    If File.Exists(destFile) Then File.Delete(destFile)
                    ' Both checks must pass: the destination for saving and the source for
                    ' deleting. With prompting on, each can open a dialog, and the second is
                    ' skipped once the first refuses. File.Move doesn't overwrite, so an existing
                    ' destination was deleted first.
                    File.Move(sourceFile, destFile)
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        End Function

        <Obsolete("This method is deprecated. Refer to OW/OWRCA-799 for more information. Please do use MoveFileConditionally(source, destination, force, prompt) method instead.")> _
        Friend Shared Function MoveFileConditionallyWithCancel(ByVal sourceFile As String, ByVal destFile As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True) As DialogResult
            ' Moves by copying and then deleting the source, and skips the copy when the
            ' destination already matches byte for byte. When overwriting is allowed globally,
            ' forced, or the destination is missing or ignored, read-only flags are cleared and
            ' the move runs with Yes. Otherwise read-only destination and source files are
            ' gathered into one dialog; Yes clears the flags and moves, and any other result
            ' leaves both files and is returned.
            If Not sourceFile Is Nothing AndAlso sourceFile.Trim() <> "" AndAlso File.Exists(sourceFile) Then

                Dim copyFile As Boolean = Not AreFilesIdentical(sourceFile, destFile)
                If DesignerUI.Main.MainForm.Instance.CanOverwriteReadOnlyFiles OrElse force OrElse IgnoreFile(destFile) Then
                    If copyFile Then
                        If File.Exists(destFile) Then
                            If BaseClasses.Utils.FileUtils.IsFileHasAttributes(destFile, FileAttributes.ReadOnly) Then
                                BaseClasses.Utils.FileUtils.SetFileReadOnly(destFile, False)
                            End If
                        End If
                    End If

                    If BaseClasses.Utils.FileUtils.IsFileHasAttributes(sourceFile, FileAttributes.ReadOnly) Then
                        BaseClasses.Utils.FileUtils.SetFileReadOnly(sourceFile, False)
                    End If

                    If (copyFile) Then
                        File.Copy(sourceFile, destFile, True)
                    End If
                    File.Delete(sourceFile)
                    Return DialogResult.Yes
                Else
                    Dim _result As DialogResult = DialogResult.Yes
                    Dim filenameList As New List(Of String)

                    ' The destination only needs checking when a copy will overwrite it.
                    If copyFile AndAlso File.Exists(destFile) AndAlso BaseClasses.Utils.FileUtils.IsFileHasAttributes(destFile, FileAttributes.ReadOnly) Then
                        If prompt = False Then
                            Return DialogResult.No
                        End If

                        filenameList.Add(destFile)
                    End If

                    If BaseClasses.Utils.FileUtils.IsFileHasAttributes(sourceFile, FileAttributes.ReadOnly) Then
                        If prompt = False Then
                            Return DialogResult.No
                        End If

                        filenameList.Add(sourceFile)
                    End If

                    ' A non-empty list means at least one read-only file, so the single dialog
                    ' lists every one found.
                    If filenameList.Count > 0 Then
                        Dim _textForUser As String() = GetTextForReadOnlyWarningMultipleFilesOverwriteOption("move")

                        Dim _builderMessage As New ButtonsForOverwriteMessageBox(New String() {"Overwrite", "No", "Cancel"})
                        Dim _form As New OverwriteMessageBox(_textForUser(0), _textForUser(1), filenameList, "Save Changes?", _builderMessage)
                        _result = _form.ShowDialog()

                        If _result = Windows.Forms.DialogResult.Yes Then
                            If copyFile Then
                                BaseClasses.Utils.FileUtils.SetFileReadOnly(destFile, False)
                            End If

                            If (copyFile) Then
                                File.Copy(sourceFile, destFile, True)
                            End If
                            BaseClasses.Utils.FileUtils.SetFileReadOnly(sourceFile, False)
                            'delete source file only if there is no error
                            File.Delete(sourceFile)
                        End If
                    Else
                        ' With no read-only files, the move runs and the initial Yes is returned.
                        If (copyFile) Then
                            File.Copy(sourceFile, destFile, True)
                        End If
                        'delete source file only if there is no error
                        File.Delete(sourceFile)
                    End If

                    Return _result
                End If
            Else
                Return DialogResult.No
            End If
        End Function

        'Enhancement 4678: this is the destination file RENAME routine to copy a file to 'filename.old' or 'filename1.old'
        'Fucntion returns non-PATH FILENAME of backup file IFF successful; ELSE NOTHING
        Friend Shared Function RenameFileToOldConditionally(ByVal fileName As String, Optional ByVal force As Boolean = False, Optional ByVal prompt As Boolean = True) As String
            'Check to see if file name is non null and file exists before copy or move
            If fileName Is Nothing OrElse fileName.Trim() = "" Or Not File.Exists(fileName) Then
                Return Nothing
            End If

            ' Candidates are fileName.old, then fileName1.old up to fileName50.old, 51 in all. For
            ' example, C:\a\Page.xml tries C:\a\Page.xml.old, then C:\a\Page.xml1.old. The first
            ' candidate that doesn't exist receives the file through MoveFileConditionally, and
            ' the path built here is returned.
            Dim i As Integer = 0
            Dim backupFile As String

            While i <= 50
                If (i = 0) Then
                    backupFile = fileName & ".old"
                Else
                    backupFile = fileName & i.ToString() & ".old"
                End If

                Try
                    If Not File.Exists(backupFile) Then
                        If MoveFileConditionally(fileName, backupFile, force, prompt) Then
                            Return backupFile
                        Else
                            ' A refused or failed move returns Nothing at once, and later
                            ' candidates aren't tried.
                            Return Nothing
                        End If
                    End If
                Catch ex As Exception
                    'Do nothing...move on
                End Try
                ' Exceptions while checking or moving are swallowed, and the next candidate is
                ' tried.
                i = i + 1
            End While

            'Log an error
            CommonUtils.LogEvent("DeploymentTools.vb:RenameSafeClass: backup count for " _
                                                              & fileName & " exceeded; file not renamed", "", _
                                                              "DeploymentTools:RenameFileToOld()", _
                                                              Nothing, Diagnostics.EventLogEntryType.[Error])

            ' When every candidate already exists, an error is logged and Nothing is returned.
            Return Nothing
        End Function

    End Class

End Namespace
