' Generates ASPX server-control markup for one designer component from its parsed tag and its CDF
' component definition. InitializeState must run first: it stores the definition and tag, gives
' uiWriter a fresh string buffer, and resolves controlId and cdfAttributes from the tag's NAME.
' The render entry points then call RenderPredecessor, RenderChildTags and RenderSuccessor, which
' all write into uiWriter, and return its whole buffered text. Attributes reach the begin tag from
' cdfAttributes through name qualification, exclusion filtering, image size styling and per-value
' name resolution. Subclasses supply BaseClassType and override the rendering hooks.
Imports System
Imports System.Management
Imports System.Collections

Imports BaseClasses.Utils

Imports GalvaVik.Globalization

Imports GalvaVik.Designer
Imports GalvaVik.Designer.CodeGenerator.ApplicationFunctions
Imports GalvaVik.Designer.Cdf

Imports Parser = GalvaVik.Parser
Imports GalvaVik.Internal

Namespace Designer.CodeGenerator

    ''' <summary>
    ''' Subclasses set BaseClassType, which becomes the tag name after the asp: prefix, and override
    ''' the Render hooks; each instance holds the writer and tag state of one component at a time,
    ''' replaced on every InitializeState call.
    ''' </summary>
    Friend MustInherit Class ImlBaseComponent

#Region " Fields "

#Region "Cache data and CDF "
        'generic metadata for current ImlComponent and current attribute
        Dim _BaseClassType As String
        
        ''' <summary>
        ''' Attribute group for the component named by the tag's NAME; left Nothing when the tag has
        ''' no name or the definition has no compositor for it. RenderRedirectStyle and
        ''' CreateQuickSelectorPage read it without a check, so they need it set.
        ''' </summary>
        Protected cdfAttributes As Cdf.ComponentAttributeGroup
        Protected layoutDef As LayoutDefinition
#End Region

#Region " Writers "
        'write buffer for current generated inner code and contect
        Protected uiWriter As BaseClasses.Web.AspxTextWriter
        ''' <summary>
        ''' Page writer passed to the last RenderTags, RenderBeginTags or RenderEndTags call; the
        ''' base rendering itself writes only to uiWriter.
        ''' </summary>
        Protected uiPageWriter As BaseClasses.Web.AspxTextWriter
#End Region

#Region " constants "
        ''' <summary>
        ''' Empty until InitializeState derives it from the component name through NamingPolicy; a
        ''' non-empty value is the id written by RenderPredecessor and turns on the second,
        ''' qualified-attribute pass in ProcessPrimaryTagPassthroughAttributes.
        ''' </summary>
        Protected controlId As String = ""
#End Region

#Region " code gen context and state "
        Protected _InstanceDefinition As Cdf.ComponentDefinition
#End Region

#Region " data members "
        ''' <summary>
        ''' Thirty-slot array that the constructor replaces with the shared IML exclusion word list.
        ''' </summary>
        Dim _Exclustions(29) As String
#End Region

#End Region

#Region " Properties "

        ''' <summary>
        ''' Tag name used for both the begin and the end tag, so it must not change between
        ''' RenderPredecessor and RenderSuccessor; for example a value of TextBox yields
        ''' &lt;asp:TextBox ...&gt; and &lt;/asp:TextBox&gt;.
        ''' </summary>
        Protected Overridable Property BaseClassType() As String
            Get
                Return _BaseClassType
            End Get
            Set(ByVal value As String)
                _BaseClassType = value
            End Set
        End Property

#Region " code gen context and state "
        'Cdf definition for this ImlBaseComponent
        Protected Overridable Property InstanceDefinition() As Cdf.ComponentDefinition
            Get
                Return _InstanceDefinition
            End Get
            Set(ByVal value As Cdf.ComponentDefinition)
                _InstanceDefinition = value
            End Set
        End Property

        'the exclusion list allows us to skip aspx attributes for the specific comp type
        Protected Overridable Property Exclusions() As String()
            Get
                ' Returns the live array itself, since arrays are reference types;
                ' GetFinalExlusions copies it before appending.
                Return _Exclustions
            End Get
            Set(ByVal value As String())
                _Exclustions = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Stays empty unless a subclass assigns it; exposed read-only through PageProlog.
        ''' </summary>
        Protected _PageProlog As String = ""
        Protected ReadOnly Property PageProlog() As String
            Get
                Return _PageProlog
            End Get
        End Property


        Private _componentName As String
        ''' <summary>
        ''' Value of the tag's NAME attribute as set by InitializeState; Nothing until
        ''' InitializeState runs with a tag, and a call without a tag leaves the previous name in
        ''' place.
        ''' </summary>
        Friend Overridable ReadOnly Property ComponentName() As String
            Get
                Return _componentName
            End Get
        End Property

        ''' <summary>
        ''' Read from ApplicationFunctions on every access, not cached.
        ''' </summary>
        Friend Overridable ReadOnly Property ApplicationNameSpace() As String
            Get
                Return ApplicationFunctions.GetApplicationNamespace()
            End Get
        End Property


        ''' <summary>
        ''' Built on the first GetContainingPanel call and never cleared, so a later change of
        ''' InstanceDefinition does not rebuild it.
        ''' </summary>
        Private _ContainingPanel As ImlComponent = Nothing
        ' Get the closest containing panel from this Iml component
        Friend Overridable Function GetContainingPanel() As ImlComponent
            If IsNothing(_ContainingPanel) Then
                ' The panel helper is chosen by the definition's Type self attribute, such as
                ' Page, and initialized without a tag, so its InitializeState only stores the
                ' definition and a fresh writer.
                Dim type As String = InstanceDefinition.GetSelfAttribute("Type", Nothing)
                Dim component As ImlComponent = ImlComponentFactory.GetImlPanelHelper(type, InstanceDefinition)
                component.InitializeState(Nothing, InstanceDefinition)
                _ContainingPanel = component
            End If
            Return _ContainingPanel
        End Function

        ' Get the current containing panel from this Iml component
        ' in the case of outside table, return the outside table reference object
        Friend Overridable Function GetCurrentPanel() As ImlComponent
            ' The base behavior has no outside-table case and returns the same cached panel as
            ' GetContainingPanel; overrides can return a different object.
            Return GetContainingPanel()
        End Function

        Private _BaseTableLoader As TableDefinitionLoader = Nothing
        ' Get the base table definition loader according in line with the current containing panel from this Iml component
        Friend Overridable Function GetTableLoader() As TableDefinitionLoader
            If IsNothing(_BaseTableLoader) Then
                ' The loader for the primary key is fetched once per instance and reused on later
                ' calls.
                _BaseTableLoader = CacheUtils.GetTableDefinitionLoader("primary")
            End If
            Return _BaseTableLoader
        End Function

        ' only for parsed iml component 
        ' for imlcontext, should get it from the parsed tag
        Protected _CurrentTag As Parser.Tag
        Protected Overridable Property CurrentTag() As Parser.Tag
            Get
                Return _CurrentTag
            End Get
            Set(ByVal aTag As Parser.Tag)
                _CurrentTag = aTag
            End Set
        End Property

        Friend Overridable ReadOnly Property ImlTagType() As String
            Get
                ' Upper-cased with the invariant culture so comparisons do not depend on the
                ' machine locale; throws when CurrentTag is Nothing, as after InitializeState
                ' without a tag.
                Return CurrentTag.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property

        Friend Overridable ReadOnly Property ImlTagPrefix() As String
            Get
                ' Also requires CurrentTag to be set.
                Return CurrentTag.Prefix
            End Get
        End Property

        Friend Overridable ReadOnly Property AppCodeLanguage() As System.Management.CodeLanguage
            Get
                Return ApplicationFunctions.GetApplicationCodeLanguage()
            End Get
        End Property

#End Region

#Region " Constructors "

        Friend Sub New()
            MyBase.New()
            ' Because Exclusions is Overridable, a subclass override of it already runs here,
            ' before the subclass constructor body.
            Exclusions = IMLExclusions.Instance.WordList
        End Sub
#End Region


#Region " Methods "

        ''' <summary>
        ''' Must be called before any Render method. Reassigning uiWriter drops whatever an earlier
        ''' call had buffered.
        ''' </summary>
        Friend Overridable Sub InitializeState(ByVal GenTag As Parser.Tag, ByVal compDefinition As Cdf.ComponentDefinition)
            InstanceDefinition = compDefinition
            CurrentTag = GenTag
            uiWriter = New BaseClasses.Web.AspxTextWriter(New System.IO.StringWriter)
            ' With no tag, ComponentName, controlId and cdfAttributes keep whatever an earlier
            ' call left in them.
            If IsNothing(GenTag) Then
                ' skip if no genTag to process in this comp
                Exit Sub
            End If

            Dim id As String = GenTag.GetAttribute("NAME")
            _componentName = id
            ' An empty or missing NAME leaves controlId and cdfAttributes unchanged from before.
            If ComponentName IsNot Nothing AndAlso ComponentName.Length > 0 Then
                controlId = NamingPolicy.GetControlIdFromComponentName(ComponentName)
                ' Cleared first so a name with no compositor ends up with Nothing rather than the
                ' previous component's attributes.
                cdfAttributes = Nothing
                ' set only if comp defs set up and component is enabled on the page
                If InstanceDefinition.IsCompositorExisting(ComponentName) Then
                    cdfAttributes = InstanceDefinition.GetCompositor(ComponentName, False)
                End If
            End If
        End Sub

        ' base function for getting the containing panel device setting
        Public Function GetDeviceSize() As Cdf.Constants.DeviceSizeEnum
            Dim deviceSize As String = ""
            Dim layout As String = InstanceDefinition.GetMasterLayout()

            ' A MasterLayout self attribute wins: the device size comes from the master page it
            ' names, with the ../Master Pages/ folder prefix removed, so ../Master
            ' Pages/Main.master is looked up as Main.master.
            If InstanceDefinition.IsSelfAttributeExisting("MasterLayout") Then
                ' Page: from selftag of the Layout attribute
                deviceSize = InstanceDefinition.GetSelfAttribute("MasterLayout", Nothing)
                deviceSize.Replace("/", "\")
                Dim mpName As String = deviceSize.Replace("../Master Pages/", "")
                Return GalvaVik.DesignerUI.PageBuilder.PageUtils.GetMasterPageDeviceSize(mpName, False)
            Else
                ' Otherwise the definition's own device size decides by exact, case-sensitive
                ' match: Large gives Large, any other text (even large) gives Small, and Nothing
                ' falls back to Large.
                Dim devicePageSize As String = InstanceDefinition.GetDeviceSize()
                If Not IsNothing(devicePageSize) Then
                    If "Large".Equals(devicePageSize) Then
                        Return Cdf.Constants.DeviceSizeEnum.Large
                    Else
                        Return Cdf.Constants.DeviceSizeEnum.Small
                    End If
                Else
                    ' mark to return big as default value for old apps or to handle vb components inside panetels
                    Return Cdf.Constants.DeviceSizeEnum.Large
                End If
            End If
        End Function

        ' determine if gallery tag
        Public Function IsGallery() As Boolean
            ' Compares the panel type resolved from the PanelStyle attribute with the exact text
            ' Show Gallery.
            Return CacheUtils.GetPanelType(InstanceDefinition.GetAttributValueFromAttributeGroup("PanelStyle")) = "Show Gallery"
        End Function

        Public Function IsModernFamily() As Boolean
            Return SharedUtils.IsModernFamily()
        End Function

        Public Function IsClassicFamily() As Boolean
            ' Exactly the negation, so every application counts as one family or the other.
            Return Not IsModernFamily()
        End Function

        ' render primary tag contents
        Friend Function RenderTags(ByVal writer As BaseClasses.Web.AspxTextWriter) As String
            ' Runs the full predecessor, children, successor sequence and returns the whole
            ' uiWriter buffer, which includes anything written since the last InitializeState or
            ' ResetUIWriter.
            uiPageWriter = writer
            RenderPrimaryTag()
            Return GetUIWriterString()
        End Function

        ' render all the tags with child tags to allow paging
        Friend Overridable Function RenderBeginTags(ByVal writer As BaseClasses.Web.AspxTextWriter) As String
            uiPageWriter = writer

            ' Writes only the opening tag with its attributes, so the caller can place paged child
            ' content between this and RenderEndTags.
            RenderPredecessor()

            ' The buffer is cumulative: without ResetUIWriter in between, the RenderEndTags result
            ' repeats this begin markup ahead of the end tag.
            Return GetUIWriterString()
        End Function

        ' render all the tags with child tags to allow paging
        Friend Overridable Function RenderEndTags(ByVal writer As BaseClasses.Web.AspxTextWriter) As String
            uiPageWriter = writer

            RenderSuccessor()
            Return GetUIWriterString()
        End Function

        ' accessor method to reset ui rendered tags collection
        Friend Overridable Sub ResetUIWriter()
            ' Call between renders when each returned string must hold only its own markup.
            uiWriter = New BaseClasses.Web.AspxTextWriter(New System.IO.StringWriter)
        End Sub

        ' accessor method to retrieve a handle to the ui rendered tags collection
        Friend Function GetUIWriterString() As String
            Dim returnValue As String = ""
            Try
                ' Reads the StringWriter under the HtmlTextWriter; if uiWriter is Nothing or wraps
                ' another kind of writer, the exception is swallowed and an empty string is
                ' returned.
                returnValue = CType(CType(uiWriter, System.Web.UI.HtmlTextWriter).InnerWriter, System.IO.StringWriter).ToString
            Catch e As Exception
                ' ignore
            End Try

            Return returnValue
        End Function

        ''' <summary>
        ''' every component needs to know how to draw itself on the page
        ''' Here we want to handle only the primary tags with all the associated Child tags
        ''' the general rendering algorithm is
        ''' 1. predecessor: generate servercontrol prolog with basic attrs, common asp attrs, component specific attrs
        ''' 2. generate any siblings that are needed
        ''' 3. generate any children needed
        ''' 4. generate any successors needed
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Protected Overridable Sub RenderPrimaryTag()
            ' Order matters: the id, runat and passthrough attributes are queued on uiWriter
            ' before RenderBeginTag writes the opening tag, and the end tag must follow the
            ' children.
            RenderPredecessor()
            RenderChildTags()
            RenderSuccessor()
        End Sub

        Protected Overridable Sub RenderPrimaryTag(ByVal exclusions() As String)
            ' The given list is used as the case-insensitive exclusions; no case-sensitive list is
            ' applied.
            RenderPredecessor(exclusions)
            RenderChildTags()
            RenderSuccessor()
        End Sub

        ''' <summary>
        ''' 1. generate default servercontrol prolog with basic attrs,
        '''    common asp attrs, component specific attrs
        ''' </summary>
        ''' <remarks>
        ''' <example>
        ''' for pieces we need to add
        ''' <asp:login any attributes />
        ''' <asp:table any attributes >
        ''' <asp:textbox any attributes />
        ''' </example>
        ''' </remarks>
        Friend Overridable Sub RenderPredecessor(Optional ByVal exlcusions() As String = Nothing, Optional ByVal generateRecordControl As Boolean = True)
            ' Attributes are added before the begin tag so they land on it: id and runat first,
            ' then passthrough attributes filtered by the optional list as case-insensitive
            ' exclusions.
            AddIdAndRunat(controlId)

            ' copy over all extra designer template info
            ProcessPrimaryTagPassthroughAttributes(exlcusions, Nothing)

            ' generate proper start tags for each type of server controls
            ' recordcontrol render start
            uiWriter.RenderBeginTag("asp:" & BaseClassType, False)
        End Sub

        ''' <summary>
        ''' 4. generate any successors needed
        ''' </summary>
        ''' <remarks>
        ''' 
        ''' </remarks>
        Friend Overridable Sub RenderSuccessor(Optional ByVal generateRecordControl As Boolean = True)
            ' render end tag for the particular tag
            CType(uiWriter, System.Web.UI.HtmlTextWriter).WriteEndTag("asp:" & BaseClassType)
        End Sub

        ''' <summary>
        ''' A button (push, link or image) with the Popup or NewWindow RedirectStyle gets an OnClientClick opening its
        ''' RedirectURL in the browser (BaseClasses' window.open builder); the caller keeps RedirectStyle off the tag.
        ''' </summary>
        Protected Sub RenderRedirectStyle()
            ' The RedirectURL property is turned into a JScript string literal before being
            ' embedded in script. Any RedirectStyle other than Popup or NewWindow adds nothing.
            Dim url As String = BaseClasses.Web.AspxTextWriter.CreateJScriptStringLiteral(Me.cdfAttributes.GetPropertyString("RedirectURL", True, ""))
            Select Case Me.cdfAttributes.GetPropertyString("RedirectStyle", True, "")
                Case "Popup"
                    ' Opens an 800 by 600 resizable, scrollable window, focuses it, and returns
                    ' false so the button's own click action does not run.
                    Me.uiWriter.AddAttribute("OnClientClick", BaseClasses.Web.AspxTextWriter.CreateJScriptFunctionCall_WindowOpen(url, Nothing, "'width=800,height=600,resizable=yes,scrollbars=yes'", False) & ".focus(); return false;", False)
                Case "NewWindow"
                    ' Targets a new browser window with no feature string; return false again
                    ' stops the button's own click action.
                    Me.uiWriter.AddAttribute("OnClientClick", BaseClasses.Web.AspxTextWriter.CreateJScriptFunctionCall_WindowOpen(url, "'_blank'", Nothing, False) & "; return false;", False)
            End Select
        End Sub

        ''' <summary>
        ''' every component that has additional rendering brings its own ui pieces
        ''' Here you can have only a sibling no prefix no postfix
        ''' </summary>
        ''' <remarks>
        ''' 
        ''' </remarks>
        Protected Overridable Sub RenderUnboundControlTags()
            'All necessary generation in this function
        End Sub

        ''' <summary>
        ''' True only when the definition exists and its Type self attribute is exactly Page; a
        ''' Nothing definition counts as not inside a page.
        ''' </summary>
        Protected Overridable Function IsInsidePage() As Boolean
            If Not IsNothing(InstanceDefinition) Then
                Dim type As String = InstanceDefinition.GetSelfAttribute("Type", Nothing)
                If type = "Page" Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Pages get no prefix; everything else gets the ascx prefix from NamingPolicy.
        ''' </summary>
        Protected Overridable Function GetControlNamePrefix() As String
            'Facade names are only valid in ascx. 
            If IsInsidePage() Then
                Return ""
            Else
                Return NamingPolicy.GetAscxControlNamePrefix()
            End If
        End Function

        Protected Overridable Sub AddIdAndRunat(ByVal id As String)
            ' The written id is prefix plus controlId, so in a page it is controlId alone and in a
            ' user control the ascx prefix followed by controlId; an empty controlId leaves only
            ' the prefix.
            Dim prefix As String = GetControlNamePrefix()
            Dim compId As String
            compId = prefix + id
            ' create id attribute
            uiWriter.AddAttribute(StringUtils.InvariantLCase("runat"), "server", False)
            uiWriter.AddAttribute(System.Web.UI.HtmlTextWriterAttribute.Id, compId, True)
        End Sub

        ' new AJAX addition
        Protected Overridable Sub RenderStartAjaxUpdatePanel()
            ' Emits nothing unless the Ajax feature is licensed and the framework setting is
            ' neither v1_0 nor v2_0.
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) Then
                Exit Sub
            End If

            If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_0 Then
                Exit Sub
            End If

            If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                Exit Sub
            End If

            ' embed each server control inside its own update panel
            uiWriter.Indent = uiWriter.Indent + 5
            ' The UpdateProgress is written before and outside the UpdatePanel and tied to it by
            ' id: a component named Orders gets OrdersUpdateProgress pointing at
            ' OrdersUpdatePanel.
            uiWriter.WriteBeginTag("asp:UpdateProgress")
            uiWriter.WriteAttribute("runat", "server")
            uiWriter.WriteAttribute("id", ComponentName & "UpdateProgress")
            uiWriter.WriteAttribute("AssociatedUpdatePanelID", ComponentName & "UpdatePanel")
            ' WriteBeginTag leaves the tag open, so the closing > is written separately after the
            ' attributes.
            uiWriter.WriteLine(">"c)
            uiWriter.Indent = uiWriter.Indent + 3
            uiWriter.WriteBeginTag("ProgressTemplate")
            uiWriter.WriteLine(">"c)
            uiWriter.Indent = uiWriter.Indent + 1
            ' Semi-transparent overlay div shown while the panel updates, followed by a second
            ' absolutely positioned div holding the updating image.
            uiWriter.WriteLine("<div style=""position:absolute; " & _
                  "  width:100%;height:1000px;background-color:#000000;filter:alpha(opacity=10);opacity:0.20;-moz-opacity:0.20;padding:20px;"">")
            uiWriter.WriteEndTag("div")
            uiWriter.WriteLine()
            uiWriter.WriteLine("<div style=""position:absolute; padding:30px;"" class=""updatingContainer"">")
            uiWriter.Indent = uiWriter.Indent + 1
            uiWriter.WriteBeginTag("img")
            uiWriter.WriteAttribute("src", "../Images/updating.gif")

            uiWriter.WriteAttribute("alt", "Updating")
            uiWriter.WriteLine(">"c)
            uiWriter.Indent = uiWriter.Indent - 1
            uiWriter.WriteEndTag("div")
            uiWriter.WriteLine()
            uiWriter.Indent = uiWriter.Indent - 1
            uiWriter.WriteEndTag("ProgressTemplate")
            uiWriter.WriteLine()
            uiWriter.Indent = uiWriter.Indent - 1
            uiWriter.WriteEndTag("asp:UpdateProgress")
            uiWriter.WriteLine()
            ' The Conditional-mode UpdatePanel and its ContentTemplate are opened and left open,
            ' with the indent raised by nine levels net over this method, so the component markup
            ' written next lands inside them.
            uiWriter.WriteBeginTag("asp:UpdatePanel")
            uiWriter.WriteAttribute("runat", "server")
            uiWriter.WriteAttribute("id", ComponentName & "UpdatePanel")
            uiWriter.WriteAttribute("UpdateMode", "Conditional")
            uiWriter.WriteLine(">"c)
            uiWriter.WriteLine()
            uiWriter.Indent = uiWriter.Indent + 1
            uiWriter.WriteFullBeginTag("ContentTemplate")
            uiWriter.WriteLine()
            uiWriter.Indent = uiWriter.Indent + 1
        End Sub

        Protected Overridable Sub RenderEndAjaxUpdatePanel()
            ' Repeats the same three checks as RenderStartAjaxUpdatePanel and writes nothing in
            ' this class, so start and end stay gated by identical conditions.
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) Then
                Exit Sub
            End If

            If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v1_0 Then
                Exit Sub
            End If

            If AppInfoSettings.Current.GetFrameworkFromString() = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' generate any portion that is displayed inside the begin end tags of the current tag
        ''' Here you can have any attributes you want
        ''' <asp:...>
        '''   the child tags bits
        ''' </asp:...>
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Protected Overridable Sub RenderChildTags()

            ' Child markup is copied verbatim from the tag, one indent level deeper; without a tag
            ' only the indent changes and is then restored.
            uiWriter.Indent = uiWriter.Indent + 1
            If Not IsNothing(CurrentTag) Then
                uiWriter.WriteLine(CurrentTag.GetFullChildTagsValue())
            End If
            uiWriter.Indent = uiWriter.Indent - 1
        End Sub

        ' if necessary code gen comments for the component
        Protected Overridable Sub RenderStartComment()
        End Sub
        Protected Overridable Sub RenderEndComment()
        End Sub

        ' create a quick selector page for drop down if necessary
        Protected Sub CreateQuickSelectorPage()
            ' The RedirectURL property, when set, is the quick selector page path; otherwise the
            ' path is derived from the table found below.
            Dim quickSelector As String = cdfAttributes.GetPropertyString("RedirectURL", True, "")
            Dim QSPageFile As String

            Dim errorMessage As String

            ' The table comes from InternalUse:PopulateFrom when that is set, otherwise from the
            ' table linked to the component's field.
            Dim tableUniqueName As String = cdfAttributes.GetPropertyString("InternalUse:PopulateFrom", True, "")
            If tableUniqueName = "" Then
                Dim tableDef As SchemaManagement.XmlTableDefinition = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(cdfAttributes.TableName)
                If Not tableDef Is Nothing Then
                    Dim col As SchemaManagement.ColumnDefinition = tableDef.GetColumnByAnyName(cdfAttributes.FieldName)
                    If Not col Is Nothing Then
                        ' If the field takes part in an explicit foreign key, the foreign key's
                        ' table is used instead, so a lookup field pointing at another table
                        ' builds a selector for that table.
                        Dim fks As IList = col.GetInUsedFKs(SchemaManagement.Common.SchemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                        If fks.Count > 0 Then
                            tableDef = GalvaVik.Designer.SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(col.ForeignKeyTable)
                        End If
                        tableUniqueName = tableDef.TableName
                    End If
                End If
            End If
            If quickSelector = "" Then
                ' The default path is derived from the table's unique name by TableNamingManager.
                quickSelector = TableNamingManager.GetQSPathFromTableUniqueName(tableUniqueName)
            End If

            Try
                ' A validation failure means the page file name clashes; the error names either
                ' the table, when the path came from table settings, or the control and its page,
                ' when it came from RedirectURL, and no page is created.
                DeploymentTools.ValidateQuickSelectorFilePath(quickSelector, "", False)
            Catch ex As Exception
                If cdfAttributes.GetPropertyString("RedirectURL", True, "") = "" Then
                    errorMessage = "Page file names must be unique in your application.  Please select unique Quick Selector page file names in the Databases tab for these tables and views:"
                    DeploymentTools.InsertErrorMessage(errorMessage, TableNamingManager.GetDatabaseAndTableDisplayText(tableUniqueName))
                Else
                    errorMessage = "Page file names must be unique in your application.  Please select unique Quick Selector page file names in the Properties sheet for these controls:"
                    ' The layout's .html name is shown as its .aspx page, for example Orders.html
                    ' as Orders.aspx.
                    DeploymentTools.InsertErrorMessage(errorMessage, CurrentTag.Identifier & " in " & InstanceDefinition.GetSelfAttribute("Layout", Nothing).Replace(".html", ".aspx"))
                End If
                Exit Sub
            End Try

            ' nb: tableUniqueName, not table name, is the right field to pass in
            QSPageFile = DeploymentTools.CreateQuickSelectorPage(SharedUtils.GetApplicationDirectory(), tableUniqueName, quickSelector)
            If QSPageFile <> "" Then
                Dim QSPageFileInfo As New System.IO.FileInfo(QSPageFile)
                BuildProcessor.AddPageToBuild(QSPageFileInfo.FullName)
            End If
        End Sub

        'Overloaded method as some component use case insensitive exclusions
        ''' <summary>
        ''' Inserts as many aspx attributes as there are properties stored in the
        ''' cdfAttributes collection into the uiWriter.
        ''' </summary>
        ''' <param name="controlId"></param>
        Protected Sub ProcessPassthroughAttributes(ByVal controlId As String)
            ' Processes only the attributes qualified with this controlId, or only unqualified
            ' ones when controlId is Nothing, with no exclusions.
            ProcessPassthroughAttributes(controlId, Nothing, Nothing)
        End Sub

        Protected Overridable Sub ProcessPrimaryTagPassthroughAttributes(ByVal caseInSensitiveExclusions() As String, ByVal caseSensitiveExclusions() As String)
            ' The first pass, with no control id, writes the unqualified attributes; the second
            ' writes those qualified as controlId:Name, with the prefix stripped. For example,
            ' with controlId Field1, CssClass is written as cssclass in the first pass and
            ' Field1:Width as width in the second.
            ProcessPassthroughAttributes(Nothing, caseInSensitiveExclusions, caseSensitiveExclusions)
            ' Not all of the passtrhough attributes are put onto primary tag.
            ' In some cases they go either on image or on the text control etc.
            ' Look at the handling of textboxes for more details.
            If Len(controlId) > 0 Then
                ProcessPassthroughAttributes(controlId, caseInSensitiveExclusions, caseSensitiveExclusions)
            End If
        End Sub

        ''' <summary>
        ''' Inserts as many aspx attributes as there are properties
        ''' </summary>
        Protected Overridable Sub ProcessPassthroughAttributes(ByVal controlId As String, _
                                                            ByVal caseInSensitiveExclusions() As String, ByVal caseSensitiveExclusions() As String)

            ' Set when the raw key AlternateText is met; a qualified key such as
            ' Field1:AlternateText does not count.
            Dim foundAlternateText As Boolean = False
            Dim unqualifiedName As String
            Dim maxImageWidth As String
            Dim sortedProperties As System.Collections.IDictionary
            Dim dictEnum As System.Collections.IDictionaryEnumerator
            Dim entry As System.Collections.DictionaryEntry
            Dim container As ComponentDefinition
            Dim compContainer As ComponentAttributeGroup

            ' Collects image size styles keyed by attribute name, so MaxImageHeight sorts before
            ' MaxImageWidth in the combined style.
            Dim sort As New SortedList()
            Dim maxImageWidthNeeded As Boolean = False
            Dim maxImageHeight As String
            Dim strstyle As String
            Dim itr As System.Collections.IDictionaryEnumerator
            Dim it As System.Collections.DictionaryEntry
            If Not Information.IsNothing(cdfAttributes) Then
                ' Properties are visited in the order GetSortedProperties gives; each key is
                ' reduced to its unqualified name for this pass, or skipped when
                ' GetUnqualifiedName returns Nothing.
                sortedProperties = cdfAttributes.GetSortedProperties()
                dictEnum = sortedProperties.GetEnumerator()
                While dictEnum.MoveNext()
                    entry = dictEnum.Current
                    unqualifiedName = GetUnqualifiedName(entry.Key, controlId)

                    If Not IsNothing(unqualifiedName) Then
                        ' MaxImageWidth and MaxImageHeight are handled before the exclusion check,
                        ' so no exclusion list can suppress them; they become CSS in a single
                        ' style attribute instead of attributes of their own.
                        If unqualifiedName.Equals("MaxImageWidth") Then
                            maxImageWidth = CommonUtils.GetResolvedValue(DirectCast(entry.Value, Cdf.PassthroughValue), False)
                            ' Default means the width comes from application options, chosen by
                            ' where the control sits (in a record control, in a table, or in a
                            ' record control that itself sits in a table) and by mobile or web
                            ' page options through GetDeviceSize.
                            If maxImageWidth.Equals("Default") Then
                                ' Inside a record control the outside-repeater size applies,
                                ' unless the lookup below finds the record control inside a table.
                                If cdfAttributes.IsAttributePresent("InsideControl") AndAlso cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Record") Then
                                    If (GetDeviceSize() = Cdf.Constants.DeviceSizeEnum.Small) Then
                                        maxImageWidth = AppInfoSettings.Current.GetOptionInteger("OutsideRepeater", "GeneralAppOptions/MobilePageOptions/PageControls/MaximumImageSize", 0, Cdf.Constants.DeviceSizeEnum.Large).ToString()
                                    Else
                                        maxImageWidth = AppInfoSettings.Current.GetOptionInteger("OutsideRepeater", "GeneralAppOptions/WebPageOptions/PageControls/MaximumImageSize", 0, Cdf.Constants.DeviceSizeEnum.Large).ToString()
                                    End If

                                    'Check parent the internal repeater
                                    container = InstanceDefinition
                                    If Not IsNothing(container) Then
                                        ' Looks up the compositor of the containing record control
                                        ' to see whether that control is itself inside a table,
                                        ' which switches to the inside-repeater or gallery size.
                                        compContainer = container.GetCompositor(cdfAttributes.GetAttribute("InsideControl", Nothing), False)
                                        If Not IsNothing(compContainer) AndAlso compContainer.IsAttributePresent("InsideControl") Then
                                            Dim parentInsideControl As String = compContainer.GetAttribute("InsideControl", Nothing)
                                            If (parentInsideControl.Contains("Table")) Then
                                                ' Small devices take the mobile inside-repeater size
                                                ' first, so gallery sizing applies only on large
                                                ' devices.
                                                If (GetDeviceSize() = Cdf.Constants.DeviceSizeEnum.Small) Then
                                                    maxImageWidth = AppInfoSettings.Current.GetOptionInteger("InsideRepeater", "GeneralAppOptions/MobilePageOptions/PageControls/MaximumImageSize", 0, Cdf.Constants.DeviceSizeEnum.Large).ToString()
                                                ElseIf IsGallery() Then
                                                    maxImageWidth = AppInfoSettings.Current.GetOptionInteger("InsideGalleryRepeater", "GeneralAppOptions/WebPageOptions/PageControls/MaximumImageSize", 0, Cdf.Constants.DeviceSizeEnum.Large).ToString()
                                                Else
                                                    maxImageWidth = AppInfoSettings.Current.GetOptionInteger("InsideRepeater", "GeneralAppOptions/WebPageOptions/PageControls/MaximumImageSize", 0, Cdf.Constants.DeviceSizeEnum.Large).ToString()
                                                End If
                                            End If
                                        End If
                                    End If
                                Else
                                    ' Not in a record control: only a containing table changes the
                                    ' width here.
                                    If cdfAttributes.IsAttributePresent("InsideControl") AndAlso cdfAttributes.GetAttribute("InsideControl", Nothing).Contains("Table") Then
                                        If (GetDeviceSize() = Cdf.Constants.DeviceSizeEnum.Small) Then
                                            maxImageWidth = AppInfoSettings.Current.GetOptionInteger("InsideRepeater", "GeneralAppOptions/MobilePageOptions/PageControls/MaximumImageSize", 0, Cdf.Constants.DeviceSizeEnum.Large).ToString()
                                        ElseIf IsGallery() Then
                                            maxImageWidth = AppInfoSettings.Current.GetOptionInteger("InsideGalleryRepeater", "GeneralAppOptions/WebPageOptions/PageControls/MaximumImageSize", 0, Cdf.Constants.DeviceSizeEnum.Large).ToString()
                                        Else
                                            maxImageWidth = AppInfoSettings.Current.GetOptionInteger("InsideRepeater", "GeneralAppOptions/WebPageOptions/PageControls/MaximumImageSize", 0, Cdf.Constants.DeviceSizeEnum.Large).ToString()
                                        End If
                                    End If
                                End If
                                ' Default widths add a 5px margin, for example an option value of
                                ' 300 gives max-width:300px;margin:5px;.
                                sort.Add(unqualifiedName, "max-width:" & maxImageWidth & "px" & ";" + "margin:5px;")
                                maxImageWidthNeeded = True

                            ElseIf Not maxImageWidth.Equals("Default") Then
                                ' An explicit width is used as is, so 200 gives max-width:200px;
                                ' with no margin.
                                sort.Add(unqualifiedName, "max-width:" & maxImageWidth & "px" + ";")
                                maxImageWidthNeeded = True
                            End If

                        ElseIf unqualifiedName.Equals("MaxImageHeight") Then
                            maxImageHeight = CommonUtils.GetResolvedValue(DirectCast(entry.Value, Cdf.PassthroughValue), False)
                            ' Height has no default handling; 150 gives max-height:150px;, and it
                            ' also sets the flag that writes the style.
                            sort.Add(unqualifiedName, "max-height:" & maxImageHeight & "px" & ";")
                            maxImageWidthNeeded = True

                        ElseIf Not IsExclusionApplicable(unqualifiedName, caseInSensitiveExclusions, caseSensitiveExclusions) Then
                            ' Every other name that no exclusion matches is written as its own
                            ' attribute.
                            ProcessASinglePassthroughAttribute(unqualifiedName, DirectCast(entry.Value, Cdf.PassthroughValue))
                        End If
                    End If


                    If Not foundAlternateText Then
                        If CType(entry.Key, String).Equals("AlternateText") Then
                            foundAlternateText = True
                        End If
                    End If

                End While

                ' Joins the collected styles in key order, so with both sizes present the result
                ' reads max-height:150px;max-width:200px;, written as one style attribute.
                If maxImageWidthNeeded Then
                    strstyle = ""
                    itr = sort.GetEnumerator
                    While (itr.MoveNext)
                        it = itr.Current
                        strstyle = strstyle & it.Value.ToString()
                    End While
                    uiWriter.AddAttribute("style", strstyle, True)

                End If

                '**************************************************

                If Not IsNothing(controlId) And _
                    ((cdfAttributes.IsPropertyExists("PostBack", True) AndAlso StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("PostBack", True, Nothing)).Equals(StringUtils.InvariantUCase("true"))) Or _
                    (cdfAttributes.IsPropertyExists("Button-CommandName", True) AndAlso (StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("Button-CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportData")) Or _
                    StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("Button-CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportDataExcel")) Or _
                    StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("Button-CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportToWord")) Or _
                    StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("Button-CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ReportData")))) Or _
                    (cdfAttributes.IsPropertyExists("CommandName", True) AndAlso (StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportData")) Or _
                    StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportDataExcel")) Or _
                    StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportToWord")) Or _
                    StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ReportData"))))) Then
                    Dim menuName As String
                    Dim prefix1() As String

                    menuName = ""

                    prefix1 = New String(2) {}
                    If (cdfAttributes.IsAttributePresent("InsideControl") And Not cdfAttributes.IsAttributePresent("InsideItemTemplate")) Then
                        prefix1(0) = cdfAttributes.GetAttribute("InsideControl", Nothing)
                        prefix1(1) = controlId
                        If GetControlNamePrefix() IsNot Nothing Then
                            prefix1(1) = GetControlNamePrefix() + controlId
                        End If
                    End If


                End If

            End If

            '************************************************
            'Generate alternate text automaically for images and buttons.
            If (controlId Is Nothing AndAlso Not foundAlternateText AndAlso IsRenderedAsImage()) Then
                ' Alternate text falls back in order: the ToolTip property with its value type,
                ' then the Field property's value, then the component's Name attribute.
                Dim alternateTextValue As String = ""
                Dim alternateTextType As String = ""
                If cdfAttributes.IsPropertyExists("ToolTip", True) Then
                    Dim tooltip As PassthroughValue = cdfAttributes.GetProperty("ToolTip", True)
                    alternateTextValue = tooltip.Value
                    alternateTextType = tooltip.Type
                ElseIf cdfAttributes.IsPropertyExists("Field", True) Then
                    Dim field As PassthroughValue = cdfAttributes.GetProperty("Field", True)
                    alternateTextValue = field.Value
                    alternateTextType = ""
                Else
                    alternateTextValue = cdfAttributes.GetAttribute("Name", Nothing)
                    alternateTextType = ""
                End If
                Dim alternateTextCDF As New PassthroughValue(alternateTextValue, alternateTextType)
                ProcessASinglePassthroughAttribute("AlternateText", alternateTextCDF)
            End If
            '**************************************************
        End Sub

        ''' <summary>
        ''' An explicit Nothing returns the shared Exclusions array itself; otherwise a new array
        ''' holds Exclusions followed by the given names, duplicates kept, so a base list of 10
        ''' words plus Text and Width gives 12 entries. A call with no arguments yields a fresh
        ''' copy, because VB passes an empty ParamArray rather than Nothing.
        ''' </summary>
        Protected Function GetFinalExlusions(ByVal ParamArray exclusionList() As String) As String()
            ' complete the list of exclusions with the ones for teh component
            If exclusionList Is Nothing Then
                Return Exclusions
            End If

            Dim aExclusion As String
            Dim exclusionsList As New ArrayList(Exclusions)
            For Each aExclusion In exclusionList
                exclusionsList.Add(aExclusion)
            Next

            Return CType(exclusionsList.ToArray(GetType(String)), String())
        End Function

        Private Function IsRenderedAsImage() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Decides whether a property key applies to the current pass and strips its qualifier.
        ''' Unqualified keys apply only when controlId is Nothing; qualified keys apply only when
        ''' the part before the first colon equals controlId exactly, case-sensitively. An empty key
        ''' or an empty controlId always gives Nothing.
        ''' </summary>
        Private Shared Function GetUnqualifiedName(ByVal qualifiedOrUnqualifiedName As String, _
                ByVal controlId As String) As String
            If Not qualifiedOrUnqualifiedName Is Nothing AndAlso qualifiedOrUnqualifiedName.Length = 0 Then
                Return Nothing
            End If
            If controlId IsNot Nothing AndAlso controlId.Length = 0 Then
                Return Nothing
            End If

            ' Only the second segment is returned, so with controlId Field1 the key
            ' Field1:Style:Width yields Style.
            Dim nameParts() As String = qualifiedOrUnqualifiedName.Split(":".ToCharArray())
            If nameParts.Length = 1 Then
                If controlId Is Nothing Then
                    Return qualifiedOrUnqualifiedName
                Else
                    Return Nothing
                End If
            ElseIf nameParts.Length > 1 Then
                Dim qualifyingWidgetId As String = nameParts(0)
                If controlId Is Nothing Then
                    Return Nothing
                Else
                    If qualifyingWidgetId.Equals(controlId) Then
                        Return nameParts(1)
                    Else
                        Return Nothing
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' The first list matches names ignoring case, the second ordinally. In both, a name also
        ''' counts as excluded when it contains a hyphen followed by the exclusion anywhere, and
        ''' that containment test is case-sensitive: exclusion Text in the case-insensitive list
        ''' excludes Text, text, Button-Text and also Button-TextAlign, but not Button-text.
        ''' </summary>
        Private Shared Function IsExclusionApplicable(ByVal unqualifiedName As String, _
                ByVal caseInSensitiveExclusions() As String, ByVal caseSensitiveExclusions() As String) As Boolean
            Dim exclusion As String
            If caseInSensitiveExclusions IsNot Nothing Then
                For Each exclusion In caseInSensitiveExclusions
                    If String.Equals(exclusion, unqualifiedName, StringComparison.OrdinalIgnoreCase) OrElse _
                            unqualifiedName.Contains("-" + exclusion) Then
                        Return True
                    End If
                Next
            End If

            If caseSensitiveExclusions IsNot Nothing Then
                For Each exclusion In caseSensitiveExclusions
                    If String.Equals(exclusion, unqualifiedName, StringComparison.Ordinal) OrElse _
                            unqualifiedName.Contains("-" + exclusion) Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' A Nothing value writes nothing. The attribute name is lower-cased with the invariant
        ''' culture before it is added.
        ''' </summary>
        Protected Sub ProcessASinglePassthroughAttribute(ByVal unqualifiedName As String, ByVal value As Cdf.PassthroughValue)
            If Not value Is Nothing Then
                Dim resolvedValue As String = CommonUtils.GetResolvedValue(value, False)
                Dim curValue As String
                Dim valueArray() As String
                Dim ignoreAttrEmptyValueFlag As Boolean
                ' Values self and page, in any case, are kept as they are and skip consumer name
                ' resolution.
                If Not resolvedValue Is Nothing AndAlso _
                        Not StringUtils.InvariantUCase(resolvedValue).Equals(StringUtils.InvariantUCase("self")) AndAlso _
                        Not StringUtils.InvariantUCase(resolvedValue).Equals(StringUtils.InvariantUCase("page")) Then
                    ' apply name resolution for the consumer attribute
                    If unqualifiedName = "Consumers" OrElse _
                        unqualifiedName.EndsWith("-Consumers") Then
                        'For Page, if Consumers have a "-" then split it and get each control.
                        If IsInsidePage() Then
                            ' In a page each hyphen becomes the control name separator plus the
                            ' ascx prefix, so Panel1-Grid1 turns into Panel1, the separator, the
                            ' prefix and Grid1.
                            resolvedValue = resolvedValue.Replace("-", CommonUtils.GetControlNameSeparator() + NamingPolicy.GetAscxControlNamePrefix())
                        Else
                            ' In a user control each comma-separated name without a hyphen gets
                            ' the ascx prefix; hyphenated names keep their first part unprefixed
                            ' and are then resolved as in the page case, so A,B-C becomes prefix
                            ' plus A, then B, separator, prefix, C. Spaces around commas stay part
                            ' of the names.
                            valueArray = Split(resolvedValue, ",")
                            resolvedValue = ""
                            For Each curValue In valueArray
                                If resolvedValue <> "" Then resolvedValue += ","
                                'Facade names are only valid in ascx, not in Page.
                                If curValue.IndexOf("-") < 0 Then 'No split control name.
                                    resolvedValue = resolvedValue + NamingPolicy.GetAscxControlNamePrefix() + curValue
                                Else
                                    resolvedValue += curValue
                                End If
                            Next
                            resolvedValue = resolvedValue.Replace("-", CommonUtils.GetControlNameSeparator() + NamingPolicy.GetAscxControlNamePrefix())
                        End If
                    End If
                End If

                ' VB string comparison treats Nothing as equal to an empty string, so a Nothing
                ' value also takes this branch. The writer's IgnoreAttributeValueEmpty flag is
                ' cleared just for this call so the empty attribute is still written, then
                ' restored.
                If resolvedValue = "" Then
                    ignoreAttrEmptyValueFlag = uiWriter.IgnoreAttributeValueEmpty
                    uiWriter.IgnoreAttributeValueEmpty = False
                    uiWriter.AddAttribute(StringUtils.InvariantLCase(unqualifiedName), resolvedValue)
                    uiWriter.IgnoreAttributeValueEmpty = ignoreAttrEmptyValueFlag
                Else
                    uiWriter.AddAttribute(StringUtils.InvariantLCase(unqualifiedName), resolvedValue, True)
                End If
            End If
        End Sub
#End Region

    End Class

End Namespace
