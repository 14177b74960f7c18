' Base class for turning one element of a layout XML document into ASPX markup, using the
' attribute group that a component definition holds for that element's name. InitializeState must
' run first: it stores the layout element and definition, reads the element's NAME attribute, and
' derives controlId and cdfAttributes from it. RenderTags then stores the writer in uiWriter and
' takes one of two paths. Bound components write an asp: tag with id, runat and passthrough
' attributes. Their child text and elements follow, and each child element is resolved through
' ImlComponentCache and rendered recursively with the same writer. One Shared list collects export
' and postback button pairs across every instance.
Imports System.Text
Imports System.Xml
Imports System.IO
Imports System.Web.UI
Imports System.Management
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.ImlParser

Imports BaseClasses.Web
Imports BaseClasses.Utils
Imports GalvaVik.Designer

Namespace Designer.MigrationCodeGenerator

    ''' <summary>
    ''' Subclasses supply BaseClassType and override the render hooks; the shared passthrough,
    ''' naming and child-lookup logic lives here.
    ''' </summary>
    Friend MustInherit Class ImlComponent

        ' button controls with PostBack True are added inside the arraylist for validationgroup grouping
        Friend Shared _ButtonsWithPostBackTrueArrayList As ArrayList = New ArrayList()

        ''' <summary>
        ''' The writer is kept in uiWriter because every other render and passthrough helper writes
        ''' through that field. Child components receive the same writer, so indentation and pending
        ''' attributes carry across the whole tree.
        ''' </summary>
        Friend Overridable Sub RenderTags(ByVal writer As AspxTextWriter)
            uiWriter = writer

            RenderStartComment()

            ' Binding is missing when no compositor was found for the component name, or when the
            ' element is marked GEN:TYPE="PlaceHolder".
            If (Not IsBindingExisting()) Then
                RenderUnboundControlTags()
            Else

                RenderPrimaryTag()

                ' ImlTagType is the upper-cased local name, so a layout element named SearchFilter
                ' in any letter case gets the auto-complete extender after its primary tag.
                If ImlTagType = "SEARCHFILTER" Then
                    RenderAjaxAutoCompleteExtender()
                End If

            End If

            RenderEndComment()
        End Sub

        Protected Overridable Sub RenderPrimaryTag()
            ' The id, runat and passthrough attributes are added before RenderBeginTag so that
            ' they land on the tag it opens rather than on a later one.
            AddIdAndRunat(controlId)
            ProcessPrimaryTagPassthroughAttributes(Nothing, Nothing)
            ' For example, BaseClassType "TextBox" produces an asp:TextBox element, and its
            ' children are written between begin and end tags.
            uiWriter.RenderBeginTag("asp:" + BaseClassType, True)

            RenderChildTags()

            uiWriter.RenderEndTag(True)
        End Sub
        ''' <summary>
        ''' Same as the parameterless overload, but the given names are passed as case-insensitive
        ''' exclusions, so matching passthrough attributes are not written on the primary tag.
        ''' </summary>
        Protected Overridable Sub RenderPrimaryTag(ByVal exclusions As String())
            AddIdAndRunat(controlId)
            ProcessPrimaryTagPassthroughAttributes(exclusions, Nothing)
            uiWriter.RenderBeginTag("asp:" + BaseClassType, True)

            RenderChildTags()

            uiWriter.RenderEndTag(True)
        End Sub
        ''' <summary>
        ''' Writes only when the Ajax license feature is on and the framework is neither v2_0 nor
        ''' v1_0; for v2_0 the empty branch falls through and nothing is written. It leaves an
        ''' UpdatePanel and its ContentTemplate open.
        ''' </summary>
        Protected Overridable Sub RenderStartAjaxUpdatePanel()
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) Then
                Return
            End If

            If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v2_0 Then

            ElseIf AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v1_0 Then
                Return
            Else

                ' The indent steps in this block are +5, +3, +1, +1, -1, -1, -1, +1, +1. That
                ' leaves the writer nine levels deeper than on entry, ready for the panel content.
                uiWriter.Indent += 5
                uiWriter.WriteBeginTag("asp:UpdateProgress")
                uiWriter.WriteAttribute("runat", "server")
                ' Both ids come from ComponentName. For example, "Orders" gives
                ' OrdersUpdateProgress, which is linked to an update panel with the id
                ' OrdersUpdatePanel written below.
                uiWriter.WriteAttribute("id", ComponentName + "UpdateProgress")
                uiWriter.WriteAttribute("AssociatedUpdatePanelID", ComponentName + "UpdatePanel")
                uiWriter.WriteLine(">"c)

                uiWriter.Indent += 3
                uiWriter.WriteBeginTag("ProgressTemplate")
                uiWriter.WriteLine(">"c)

                uiWriter.Indent += 1
                ' The first div is a translucent overlay across the page; the second positions the
                ' updating image on top of it while the panel posts back.
                uiWriter.WriteLine("<div style=""position:absolute;   width:100%;height:1000px;background-color:#000000;filter:alpha(opacity=10);opacity:0.20;-moz-opacity:0.20;padding:20px;"">")
                uiWriter.WriteEndTag("div")
                uiWriter.WriteLine()

                uiWriter.WriteLine("<div style="" position:absolute; padding:30px;"">")
                uiWriter.Indent += 1
                uiWriter.WriteBeginTag("img")
                uiWriter.WriteAttribute("src", "../Images/updating.gif")
                uiWriter.WriteAttribute("alt", "Updating")
                uiWriter.WriteLine(">"c)
                uiWriter.Indent -= 1
                uiWriter.WriteEndTag("div")
                uiWriter.WriteLine()
                uiWriter.Indent -= 1
                uiWriter.WriteEndTag("ProgressTemplate")
                uiWriter.WriteLine()
                uiWriter.Indent -= 1
                uiWriter.WriteEndTag("asp:UpdateProgress")
                uiWriter.WriteLine()
                uiWriter.WriteBeginTag("asp:UpdatePanel")
                uiWriter.WriteAttribute("runat", "server")
                uiWriter.WriteAttribute("id", ComponentName + "UpdatePanel")
                ' Conditional mode means the panel refreshes only when triggered, rather than on
                ' every asynchronous postback on the page.
                uiWriter.WriteAttribute("UpdateMode", "Conditional")
                uiWriter.WriteLine(">"c)
                uiWriter.WriteLine()
                uiWriter.Indent += 1
                uiWriter.WriteFullBeginTag("ContentTemplate")
                uiWriter.WriteLine()
                uiWriter.Indent += 1
            End If
        End Sub

        ''' <summary>
        ''' Applies the same license and framework checks as RenderStartAjaxUpdatePanel; as declared
        ''' here, no branch writes any markup.
        ''' </summary>
        Protected Overridable Sub RenderEndAjaxUpdatePanel()
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.Ajax) Then
                Return
            End If

            If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v2_0 Then
                Return
            ElseIf AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v1_0 Then
                Return
            End If
        End Sub

        ''' <summary>
        ''' An extender is written only when all of these hold: the AutoTypeAhead license feature is
        ''' on, the framework is neither v2_0 nor v1_0, and the AutoTypeahead app option is true.
        ''' The component must also not have InsideItemTemplate set to "true", and must have its
        ''' AutoTypeAhead property set to "true".
        ''' </summary>
        Protected Overridable Sub RenderAjaxAutoCompleteExtender()
            If Not LicenseFeatures.IsFeatureEnabled(LicenseFeatures.Features.AutoTypeAhead) Then
                Return
            End If

            If AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v2_0 Then
            ElseIf AppInfoSettings.Current.GetFrameworkFromString = DesignerSettings.WhichFrameworkVersion.v1_0 Then
                Return
            Else
                Dim autoTypeAheadInSuggestionTemplate As Boolean
                Dim controlNamePrefix As String
                Dim RelativeCdfFilePath As String
                Dim autotypeaheadMinChars As Integer
                Dim autotypeaheadDelay As Integer
                Dim autotypeAheadListSize As Integer
                Dim Value As String
                Dim autoTypeAheadGroup As Boolean
                autoTypeAheadGroup = CBool(AppInfoSettings.Current.GetOptionValue("AutoTypeahead", "GeneralAppOptions/SearchControls", False))
                ' Despite its name, this flag is True when InsideItemTemplate is missing or holds
                ' anything but "true" in any case. Controls placed inside an item template
                ' therefore get no extender.
                autoTypeAheadInSuggestionTemplate = Not (cdfAttributes.IsPropertyExists("InsideItemTemplate", True) AndAlso StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("InsideItemTemplate", True, Nothing)).Equals(StringUtils.InvariantUCase("true")))
                If autoTypeAheadGroup And autoTypeAheadInSuggestionTemplate Then
                    If cdfAttributes.IsPropertyExists("AutoTypeAhead", True) AndAlso StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("AutoTypeAhead", True, Nothing)).Equals(StringUtils.InvariantUCase("true")) Then
                        uiWriter.WriteLine()
                        ' The writer's indent is pulled back by 13 levels before the extender tag,
                        ' so it is written at a shallower level than the surrounding control
                        ' markup.
                        uiWriter.Indent -= 13
                        uiWriter.WriteBeginTag("asp:AutoCompleteExtender")
                        controlNamePrefix = ""
                        Dim fileType As String = ""
                        ' The prefix is used only when a code-behind file sits beside the
                        ' definition file. For example, with VB, a path ending "Orders.xml" is
                        ' checked as "Orders.ascx.vb". Replace changes every ".xml" in the path,
                        ' not just the extension.
                        RelativeCdfFilePath = InstanceDefinition.GetCdfPath
                        If Me.AppCodeLanguage = CodeLanguage.CSharp Then
                            fileType = ".cs"
                        Else
                            fileType = ".vb"
                        End If
                        RelativeCdfFilePath = RelativeCdfFilePath.Replace(".xml", ".ascx" + fileType)
                        If File.Exists(RelativeCdfFilePath) Then
                            controlNamePrefix = NamingPolicy.GetAscxControlNamePrefix()
                        End If
                        ' TargetControlID uses the same prefix and ComponentName as the control's
                        ' rendered id, so the extender attaches to that control. The service
                        ' method name is also built from ComponentName.
                        uiWriter.WriteAttribute("id", controlNamePrefix & ComponentName & "AutoCompleteExtender")
                        uiWriter.WriteAttribute("runat", "server")
                        uiWriter.WriteAttribute("TargetControlID", controlNamePrefix & ComponentName)
                        uiWriter.WriteAttribute("ServiceMethod", "GetAutoCompletionList_" + ComponentName)
                        Value = ""
                        ' MinimumPrefixLength uses the component's own value only when it exists,
                        ' is not "Default", converts with CInt and is at least 1. Otherwise it
                        ' uses the MinimumCharacter option under GeneralAppOptions/SearchControls.
                        ' For example, "3" writes 3, while "0" or "abc" fall back to the option.
                        If cdfAttributes.IsPropertyExists("AutoTypeAheadMinChars", True) And Not StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("AutoTypeAheadMinChars", True, Nothing)).Equals(StringUtils.InvariantUCase("Default")) Then
                            Value = cdfAttributes.GetPropertyString("AutoTypeAheadMinChars", True, Nothing)
                            autotypeaheadMinChars = Nothing
                            Try
                                ' A failed conversion throws into the Catch below, which writes
                                ' the same fallback as the below-1 case. The original string
                                ' Value, not the converted number, is what gets written.
                                autotypeaheadMinChars = CInt(Value)
                                If autotypeaheadMinChars >= 1 Then
                                    uiWriter.WriteAttribute("MinimumPrefixLength", Value)
                                Else
                                    uiWriter.WriteAttribute("MinimumPrefixLength", CStr(AppInfoSettings.Current.GetOptionValue("MinimumCharacter", "GeneralAppOptions/SearchControls", False)))
                                End If
                            Catch
                                uiWriter.WriteAttribute("MinimumPrefixLength", CStr(AppInfoSettings.Current.GetOptionValue("MinimumCharacter", "GeneralAppOptions/SearchControls", False)))
                            End Try
                        Else
                            uiWriter.WriteAttribute("MinimumPrefixLength", CStr(AppInfoSettings.Current.GetOptionValue("MinimumCharacter", "GeneralAppOptions/SearchControls", False)))
                        End If

                        ' CompletionInterval follows the same rules, reading AutoTypeAheadDelay
                        ' and falling back to the TypeaheadDelay option.
                        If cdfAttributes.IsPropertyExists("AutoTypeAheadDelay", True) And Not StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("AutoTypeAheadDelay", True, Nothing)).Equals(StringUtils.InvariantUCase("Default")) Then
                            Value = cdfAttributes.GetPropertyString("AutoTypeAheadDelay", True, Nothing)
                            autotypeaheadDelay = Nothing
                            Try
                                autotypeaheadDelay = CInt(Value)
                                If autotypeaheadDelay >= 1 Then
                                    uiWriter.WriteAttribute("CompletionInterval", Value)
                                Else
                                    uiWriter.WriteAttribute("CompletionInterval", CStr(AppInfoSettings.Current.GetOptionValue("TypeaheadDelay", "GeneralAppOptions/SearchControls", False)))
                                End If
                            Catch
                                uiWriter.WriteAttribute("CompletionInterval", CStr(AppInfoSettings.Current.GetOptionValue("TypeaheadDelay", "GeneralAppOptions/SearchControls", False)))
                            End Try
                        Else
                            uiWriter.WriteAttribute("CompletionInterval", CStr(AppInfoSettings.Current.GetOptionValue("TypeaheadDelay", "GeneralAppOptions/SearchControls", False)))
                        End If
                        ' CompletionSetCount follows the same rules, reading AutoTypeAheadListSize
                        ' and falling back to the SuggestionListSize option.
                        If cdfAttributes.IsPropertyExists("AutoTypeAheadListSize", True) And Not StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("AutoTypeAheadListSize", True, Nothing)).Equals(StringUtils.InvariantUCase("Default")) Then
                            Value = cdfAttributes.GetPropertyString("AutoTypeAheadListSize", True, Nothing)
                            autotypeAheadListSize = Nothing
                            Try
                                autotypeAheadListSize = CInt(Value)
                                If autotypeAheadListSize >= 1 Then
                                    uiWriter.WriteAttribute("CompletionSetCount", Value)
                                Else
                                    uiWriter.WriteAttribute("CompletionSetCount", CStr(AppInfoSettings.Current.GetOptionValue("SuggestionListSize", "GeneralAppOptions/SearchControls", False)))
                                End If

                            Catch
                                uiWriter.WriteAttribute("CompletionSetCount", CStr(AppInfoSettings.Current.GetOptionValue("SuggestionListSize", "GeneralAppOptions/SearchControls", False)))
                            End Try
                        Else
                            uiWriter.WriteAttribute("CompletionSetCount", CStr(AppInfoSettings.Current.GetOptionValue("SuggestionListSize", "GeneralAppOptions/SearchControls", False)))
                        End If
                        ' The three CSS class names are fixed, so a stylesheet must define these
                        ' exact class names for the suggestion list to be styled.
                        uiWriter.WriteAttribute("CompletionListCssClass", "autotypeahead_completionListElement")
                        uiWriter.WriteAttribute("CompletionListItemCssClass", "autotypeahead_listItem ")
                        uiWriter.WriteAttribute("CompletionListHighlightedItemCssClass", "autotypeahead_highlightedListItem")
                        ' The begin tag is closed by hand with ">" and then given an explicit end
                        ' tag, because WriteBeginTag leaves the tag open for attributes.
                        uiWriter.WriteLine(">"c)
                        uiWriter.WriteEndTag("asp:AutoCompleteExtender")
                        uiWriter.WriteLine()
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Walks the layout element's direct child nodes in document order. Text nodes are copied
        ''' verbatim. Element nodes are mapped to components through the cache and render their own
        ''' tags. Elements with no cached component are dropped together with their content.
        ''' Comments, CDATA and whitespace nodes are not XmlText, so they are skipped.
        ''' </summary>
        Protected Overridable Sub RenderChildTags()
            ' The indent is raised for the children and lowered again at the end, so the net
            ' indent after this method is unchanged.
            uiWriter.Indent += 1

            ' Loop through child layout elements, and create components for them inorder to render their tags and Text data.
            Dim childNode As XmlNode
            For Each childNode In Me.InstanceLayoutElement.ChildNodes
                If TypeOf childNode Is XmlText Then
                    Dim textNode As XmlText = CType(childNode, XmlText)
                    uiWriter.Write(textNode.Value)
                ElseIf TypeOf childNode Is XmlElement Then
                    Dim elementNode As XmlElement = CType(childNode, XmlElement)

                    Dim subComponent As ImlComponent = GetChildByLayoutElement(elementNode)
                    If Not IsNothing(subComponent) Then
                        subComponent.RenderTags(uiWriter)
                    End If


                End If
            Next

            uiWriter.Indent -= 1
        End Sub
        ''' <summary>
        ''' Hooks with empty bodies that subclasses override to add markup around a component or for
        ''' unbound components. RenderTags calls the comment hooks first and last.
        ''' </summary>
        Protected Overridable Sub RenderStartComment()
        End Sub
        Protected Overridable Sub RenderEndComment()
        End Sub
        Protected Overridable Sub RenderDefaultTag()
            'No-op default method
        End Sub
        Protected Overridable Sub RenderUnboundControlTags()
            'This code should run only when the component is not bound to a field/table or a page
        End Sub
        ''' <summary>
        ''' Builds an HTML comment reporting an unbound tag. The template's placeholders are
        ''' replaced with the layout element's full XML and the definition's CDF path.
        ''' </summary>
        Protected Overridable Function GetUnboundControlTags() As String
            Dim unboundTagCommentStub As String = vbCrLf & "<!-- *************** BEGIN BINDING ERROR ********************** " & vbCrLf & "     The tag " & vbCrLf & "     ${ComponentXml}" & vbCrLf & "     was not bound in ${CdfPath}" & vbCrLf & "     *************** END BINDING ERROR ************************ -->" & vbCrLf
            Dim info As New StringBuilder(unboundTagCommentStub)
            info.Replace("${ComponentXml}", Me.InstanceLayoutElement.OuterXml)
            info.Replace("${CdfPath}", Me.InstanceDefinition.GetCdfPath())
            Return info.ToString
        End Function

        ''' <summary>
        ''' Returns True only when compositor attributes were found during InitializeState and the
        ''' element is not a placeholder. RenderTags uses it to choose between bound and unbound
        ''' output.
        ''' </summary>
        Friend Overridable Function IsBindingExisting() As Boolean
            'If this control is related to a field/table or to the page, return true, else return false
            If IsNothing(cdfAttributes) Then
                Return False
            End If

            If IsPlaceHolder() Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Checks this element first and then each ancestor. It returns True at the first one whose
        ''' lower-cased local name contains "template", for example ItemTemplate or HeaderTemplate.
        ''' </summary>
        Friend Overridable Function IsInsideTemplate() As Boolean
            Dim temp As XmlElement = Me.InstanceLayoutElement
            While Not IsNothing(temp)
                If temp.LocalName.ToLower(System.Globalization.CultureInfo.InvariantCulture).IndexOf("template") >= 0 Then
                    Return True
                End If
                temp = CType(temp.ParentNode, XmlElement)
            End While
            Return False
        End Function

        ''' <summary>
        ''' The comparison is case-sensitive; only a definition whose Type self attribute is exactly
        ''' "Page" counts as a page.
        ''' </summary>
        Protected Overridable Function IsInsidePage() As Boolean
            Dim type As String = Me.InstanceDefinition.GetSelfAttribute("Type", Nothing)
            If type = "Page" Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Page controls get no prefix; every other definition type uses the ascx control-name
        ''' prefix, so ids stay distinct for controls hosted in a user control.
        ''' </summary>
        Protected Overridable Function GetControlNamePrefix() As String
            Dim controlNamePrefix As String
            If Me.IsInsidePage Then
                controlNamePrefix = ""
            Else
                controlNamePrefix = NamingPolicy.GetAscxControlNamePrefix()
            End If
            Return controlNamePrefix
        End Function
        ''' <summary>
        ''' The id is the control-name prefix followed by the given id, with no case change despite
        ''' the variable's name.
        ''' </summary>
        Protected Overridable Sub AddIdAndRunat(ByVal id As String)
            Dim lowercase_id As String
            lowercase_id = GetControlNamePrefix() & id

            ' This sort of disallows the possibility of the user setting the 'runat' attribute to something
            ' non-standard.
            uiWriter.AddAttribute(StringUtils.InvariantLCase("runat"), "server", False)
            uiWriter.AddAttribute(System.Web.UI.HtmlTextWriterAttribute.Id, lowercase_id, True)
        End Sub

        ''' <summary>
        ''' Checks to see if this component is actually a placeholder or not.
        ''' </summary>
        Protected Function IsPlaceHolder() As Boolean
            ' The attribute is looked up by its qualified name "GEN:TYPE", so the check depends on
            ' that literal prefix. The value is compared case-insensitively against "PlaceHolder".
            Dim typeAttribute As XmlAttribute = Me.InstanceLayoutElement.Attributes("GEN:TYPE")
            If Not typeAttribute Is Nothing Then
                If StringUtils.InvariantUCase(typeAttribute.Value).Equals(StringUtils.InvariantUCase("PlaceHolder")) Then
                    Return True
                End If
            End If
            Return False
        End Function

        Protected Property EventHookUpsMethodName() As String = Nothing

        Friend Overridable ReadOnly Property ComponentName() As String
            Get
                Return _componentName
            End Get
        End Property

        ''' <summary>
        ''' Supplied by subclasses. It forms both the asp: tag name in RenderPrimaryTag and the type
        ''' returned by GetInterfacePropertyType.
        ''' </summary>
        Protected Overridable Property BaseClassType() As String

        Friend Overridable ReadOnly Property ApplicationNameSpace() As String
            Get
                Return ApplicationFunctions.GetApplicationNamespace
            End Get
        End Property
        Friend Overridable ReadOnly Property AppCodeLanguage() As CodeLanguage
            Get
                Return ApplicationFunctions.GetApplicationCodeLanguage
            End Get
        End Property

        Friend Overridable ReadOnly Property ApplicationName() As String
            Get
                Return ApplicationFunctions.GetApplicationName
            End Get
        End Property

        ''' <summary>
        ''' Upper-cased with the invariant culture, so comparisons such as "SEARCHFILTER" do not
        ''' depend on letter case or the machine's locale.
        ''' </summary>
        Friend Overridable ReadOnly Property ImlTagType() As String
            Get
                Return InstanceLayoutElement.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            End Get
        End Property
        Friend Overridable ReadOnly Property ImlTagPrefix() As String
            Get
                Return InstanceLayoutElement.Prefix
            End Get
        End Property
        ''' <summary>
        ''' The component definition that InitializeState stores. It supplies compositor attributes,
        ''' the CDF path and the self Type attribute.
        ''' </summary>
        Protected Overridable Property InstanceDefinition() As ComponentDefinition

        Protected _InstanceLayoutElement As XmlElement
        Protected Overridable Property InstanceLayoutElement() As XmlElement
            Get
                Return _InstanceLayoutElement
            End Get
            Set(ByVal value As XmlElement)
                _InstanceLayoutElement = value
            End Set
        End Property

        Protected Overridable Property InstanceAttributes() As ComponentAttributeGroup

        ''' <summary>
        ''' Climbs ParentNode links from this element to the topmost node, looks that node up in the
        ''' component cache and caches the result in _ContainingPanel. The cached component must be
        ''' an ImlBasePanelComponent, or the CType cast throws. A Nothing result is not cached, so
        ''' the lookup runs again on the next call.
        ''' </summary>
        Friend Overridable Function GetContainingPanel() As ImlBasePanelComponent
            If IsNothing(_ContainingPanel) Then
                If Not Me.InstanceLayoutElement Is Nothing Then
                    Dim curLayoutElement As XmlElement = Me.InstanceLayoutElement
                    While Not IsNothing(curLayoutElement.ParentNode)
                        curLayoutElement = CType(curLayoutElement.ParentNode, XmlElement)
                    End While

                    Dim panel As ImlBasePanelComponent = CType(ImlComponentCache.GetImlComponent(curLayoutElement, Me.InstanceDefinition, False), ImlBasePanelComponent)

                    _ContainingPanel = panel
                End If
            End If
            Return _ContainingPanel
        End Function

        Private _ContainingPanel As ImlBasePanelComponent = Nothing

        ''' <summary>
        ''' Thirty empty slots; the constructor replaces this array with the word list from
        ''' IMLExclusions.
        ''' </summary>
        Private _Exclustions As String() = New String(29) {}
        Protected Overridable Property Exclusions() As String()
            Get
                Return _Exclustions
            End Get
            Set(ByVal value As String())
                _Exclustions = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes the Shared list, so assigning it from any instance replaces the list
        ''' for all components.
        ''' </summary>
        Protected Overridable Property ButtonsWithPostBackTrueArrayList() As ArrayList
            Get
                Return _ButtonsWithPostBackTrueArrayList
            End Get
            Set(ByVal value As ArrayList)
                _ButtonsWithPostBackTrueArrayList = value
            End Set
        End Property

        ''' <summary>
        ''' Overridable indirection over GetContainingPanel, so subclasses can supply a different
        ''' panel for table lookups.
        ''' </summary>
        Friend Overridable Function GetCurrentPanel() As ImlBasePanelComponent
            Return GetContainingPanel()
        End Function

        ''' <summary>
        ''' Requires a containing panel; with none, GetCurrentPanel returns Nothing and this call
        ''' throws.
        ''' </summary>
        Friend Overridable Function GetTableLoader() As TableDefinitionLoader
            Return GetCurrentPanel.GetTableLoader
        End Function

        ''' <summary>
        ''' Passing a control id with no exclusions writes only attributes qualified with that id,
        ''' such as "id:Width", with the qualifier removed.
        ''' </summary>
        Protected Sub ProcessPassthroughAttributes(ByVal controlId As String)
            ProcessPassthroughAttributes(controlId, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Two passes over the same attributes. The first, with no control id, writes unqualified
        ''' names. The second, run only when the controlId field is non-empty, writes names
        ''' qualified as "controlId:name". For example, with controlId "Orders", "Width" is written
        ''' in pass one and "Orders:Width" is written as "width" in pass two.
        ''' </summary>
        Protected Overridable Sub ProcessPrimaryTagPassthroughAttributes(ByVal caseInSensitiveExclusions() As String, ByVal caseSensitiveExclusions() As String)
            ' First process any generic passthrough attributes.
            ProcessPassthroughAttributes(Nothing, caseInSensitiveExclusions, caseSensitiveExclusions)

            ' Now process passthrough attributes that can be qualified with the control id(e.g. pnlHeadlineEventTools:aligncwhoic)
            If Len(controlId) > 0 Then
                ProcessPassthroughAttributes(controlId, caseInSensitiveExclusions, caseSensitiveExclusions)
            End If
        End Sub

        ''' <summary>
        ''' Every sorted property is mapped through GetUnqualifiedName. Properties that are not
        ''' excluded are written, and any key exactly equal to "AlternateText" suppresses the
        ''' generated alternate text later. That match is case-sensitive on the raw key, whether or
        ''' not the attribute was excluded.
        ''' </summary>
        Protected Overridable Sub ProcessPassthroughAttributes(ByVal controlId As String, ByVal caseInSensitiveExclusions() As String, ByVal caseSensitiveExclusions() As String)
            ' Check if the user has specified an AlternateText. Then we check to make sure that
            ' we dont insert anything. Else we will get an error.
            Dim alternateTextFound As Boolean = False

            If Not IsNothing(cdfAttributes) Then
                For Each entry As DictionaryEntry In cdfAttributes.GetSortedProperties
                    ' Some control may have explicit qualified passthrough attributes-Check
                    Dim name As String = GetUnqualifiedName(CStr(entry.Key), controlId)

                    If Not name Is Nothing AndAlso Not IsExclusionApplicable(name, caseInSensitiveExclusions, caseSensitiveExclusions) Then
                        ProcessASinglePassthroughAttribute(name, CType(entry.Value, PassthroughValue))
                    End If
                    If alternateTextFound = False Then
                        If CStr(entry.Key).Equals("AlternateText") = True Then
                            alternateTextFound = True
                        End If
                    End If
                Next
                ' A non-Nothing control id only happens in the qualified second pass, so export
                ' buttons are recorded at most once per primary tag.
                Dim IsListControl As Boolean = Not IsNothing(controlId)


                ' True when PostBack is "true", or when Button-CommandName or CommandName is
                ' ExportData, ExportDataExcel, ExportToWord or ReportData, all compared
                ' case-insensitively.
                Dim IsExportDataUsed As Boolean = (cdfAttributes.IsPropertyExists("PostBack", True) AndAlso StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("PostBack", True, Nothing)).Equals(StringUtils.InvariantUCase("true"))) Or (cdfAttributes.IsPropertyExists("Button-CommandName", True) AndAlso (StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("Button-CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportData")) Or StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("Button-CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportDataExcel")) Or StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("Button-CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportToWord")) Or StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("Button-CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ReportData")))) Or (cdfAttributes.IsPropertyExists("CommandName", True) AndAlso (StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportData")) Or StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportDataExcel")) Or StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ExportToWord")) Or StringUtils.InvariantUCase(cdfAttributes.GetPropertyString("CommandName", True, Nothing)).Equals(StringUtils.InvariantUCase("ReportData"))))
                Dim columnNamesSet As String()
                If IsListControl And IsExportDataUsed Then
                    ' Three slots are allocated but only the first two are filled; the third stays
                    ' Nothing.
                    columnNamesSet = New String(2) {}
                    ' Recorded only for buttons that name an InsideControl and have no
                    ' InsideItemTemplate attribute. For example, InsideControl "OrdersTable" with
                    ' controlId "Export" and an empty prefix adds {"OrdersTable", "Export",
                    ' Nothing}.
                    If cdfAttributes.IsAttributePresent("InsideControl") And Not cdfAttributes.IsAttributePresent("InsideItemTemplate") Then
                        columnNamesSet(0) = cdfAttributes.GetAttribute("InsideControl", Nothing)
                        columnNamesSet(1) = controlId
                        If GetControlNamePrefix() IsNot Nothing Then
                            columnNamesSet(1) = GetControlNamePrefix() & controlId
                        End If
                        ButtonsWithPostBackTrueArrayList.Add(columnNamesSet)
                    End If
                End If
            End If

            ' Add implicit passthrough attributes
            If controlId Is Nothing AndAlso Not alternateTextFound AndAlso IsRenderedAsImage() Then
                Dim alternateText As String = ""
                Dim attributeType As String = ""
                Dim attributeValue As PassthroughValue
                ' The source is chosen in order. ToolTip comes first and keeps its value type; the
                ' Field property value comes next; the component's Name attribute is the last
                ' resort. The last two use an empty type.
                If cdfAttributes.IsPropertyExists("ToolTip", True) Then
                    Dim defaultAttributeValue As PassthroughValue = Me.cdfAttributes.GetProperty("ToolTip", True)
                    alternateText = defaultAttributeValue.Value
                    attributeType = defaultAttributeValue.Type
                ElseIf Me.cdfAttributes.IsPropertyExists("Field", True) Then
                    Dim defaultAttributeValue As PassthroughValue = Me.cdfAttributes.GetProperty("Field", True)
                    alternateText = defaultAttributeValue.Value
                    attributeType = ""
                Else
                    alternateText = Me.cdfAttributes.GetAttribute("Name", Nothing)
                    attributeType = ""
                End If
                attributeValue = New PassthroughValue(alternateText, attributeType)
                Me.ProcessASinglePassthroughAttribute("AlternateText", attributeValue)
            End If
        End Sub

        ''' <summary>
        ''' Appends the given names to the base exclusions and returns a new array. Called with no
        ''' arguments, ParamArray passes an empty array, so the result is a copy. Only an explicit
        ''' Nothing returns the Exclusions array itself.
        ''' </summary>
        Protected Function GetFinalExlusions(ByVal ParamArray exclusionList As String()) As String()
            If exclusionList Is Nothing Then
                Return Exclusions
            End If
            Dim localExclutionList As New ArrayList(Exclusions)
            For Each e As String In exclusionList
                localExclutionList.Add(e)
            Next
            Return CType(localExclutionList.ToArray(GetType(String)), String())
        End Function

        ''' <summary>
        ''' Image components and image buttons always count. A field value component counts only
        ''' when its FieldDisplayStyle attribute is exactly "Image".
        ''' </summary>
        Private Function IsRenderedAsImage() As Boolean
            If TypeOf Me Is ImlImageComponent Then
                Return True
            End If
            If TypeOf Me Is ImlImageButton Then
                Return True
            End If
            If TypeOf Me Is ImlFieldValueComponent AndAlso cdfAttributes.IsAttributePresent("FieldDisplayStyle") Then

                Dim ImageSavingType As String = cdfAttributes.GetAttribute("FieldDisplayStyle", Nothing)

                If ImageSavingType = "Image" Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Returns the unqualified name for the attribute-Takes care of qualified names
        ''' and unqualified ones.
        ''' If the name is qualified, then returns the name if the qualifier matches the 
        ''' control id.
        ''' If the name is qualified, but the qualifier does not match the control id, the
        ''' function returns null to indicate that the attribute name is being ignored.
        ''' If the name is unqualified and the controlId is null, then returns the name.
        ''' </summary>
        Private Shared Function GetUnqualifiedName(ByVal qualifiedOrUnqualifiedName As String, ByVal controlId As String) As String
            If qualifiedOrUnqualifiedName IsNot Nothing AndAlso qualifiedOrUnqualifiedName.Length = 0 Then
                Return Nothing
            End If
            If controlId IsNot Nothing AndAlso controlId.Length = 0 Then
                Return Nothing
            End If
            ' Only the first two parts are used, so "A:B:C" qualified by "A" yields "B". The
            ' qualifier match is case-sensitive.
            Dim nameParts() As String = qualifiedOrUnqualifiedName.Split(":".ToCharArray())
            If nameParts.Length = 1 Then
                If controlId Is Nothing Then
                    Return qualifiedOrUnqualifiedName
                Else
                    Return Nothing
                End If
            ElseIf nameParts.Length > 1 Then
                Dim qualifier As String = nameParts(0)
                If controlId Is Nothing Then
                    Return Nothing
                ElseIf qualifier.Equals(controlId) Then
                    Return nameParts(1)
                Else
                    Return Nothing
                End If
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' A name is excluded on an exact match, or when it contains "-" followed by an exclusion
        ''' anywhere, as a case-sensitive substring. For example, the exclusion "Text" excludes
        ''' "text" from the case-insensitive list, and also "Button-Text" and "Button-TextMode".
        ''' </summary>
        Private Shared Function IsExclusionApplicable(ByVal unqualifiedName As String, ByVal caseInSensitiveExclusions() As String, ByVal caseSensitiveExclusions() As String) As Boolean
            ' Check if the attribute value is in the exclusion list
            If caseInSensitiveExclusions IsNot Nothing Then
                For Each item As String In caseInSensitiveExclusions
                    If String.Compare(item, unqualifiedName, True) = 0 OrElse unqualifiedName.IndexOf("-" & item) >= 0 Then
                        Return True
                    End If
                Next
            End If

            If caseSensitiveExclusions IsNot Nothing Then
                For Each item As String In caseSensitiveExclusions
                    If String.Compare(item, unqualifiedName, False) = 0 OrElse unqualifiedName.IndexOf("-" & item) >= 0 Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Function

        ''' <summary>
        ''' The passed in value is not resolved. It will remain unresolved.
        ''' </summary>
        ''' <param name="unqualifiedName"></param>
        ''' <param name="value"></param>
        Private Sub ProcessASinglePassthroughAttribute(ByVal unqualifiedName As String, ByVal value As PassthroughValue)
            If value IsNot Nothing Then
                Dim val As String = CommonUtils.GetResolvedValue(value, False)
                If val IsNot Nothing Then

                    If Not StringUtils.InvariantUCase(val).Equals(StringUtils.InvariantUCase("self")) AndAlso Not StringUtils.InvariantUCase(val).Equals(StringUtils.InvariantUCase("page")) Then
                        ' Consumers lists are rewritten so that each id carries the ascx prefix.
                        ' On a page, only the part after each "-" gets the separator and prefix;
                        ' for example, "A,B-C" becomes "A,B" followed by separator, prefix and
                        ' "C".
                        If unqualifiedName = "Consumers" OrElse unqualifiedName.EndsWith("-Consumers") Then
                            If Me.IsInsidePage Then
                                val = val.Replace("-", CommonUtils.GetControlNameSeparator() & NamingPolicy.GetAscxControlNamePrefix())
                            Else
                                ' Outside a page, ids without "-" are also prefixed. With prefix P
                                ' and separator S, "A,B-C" first becomes "PA,B-C" and then "PA,B"
                                ' followed by S and "PC".
                                Dim valArr() As String = Split(val, ",")
                                val = ""
                                Dim consumerId As String
                                For Each consumerId In valArr
                                    If consumerId.IndexOf("-") < 0 Then
                                        val &= NamingPolicy.GetAscxControlNamePrefix() & consumerId
                                    Else
                                        val &= consumerId
                                    End If
                                    val &= ","
                                Next
                                ' Each id is followed by a comma in the loop, so the final comma
                                ' is cut off here.
                                If val.Length > 0 Then val = val.Substring(0, val.Length - 1)
                                val = val.Replace("-", CommonUtils.GetControlNameSeparator() & NamingPolicy.GetAscxControlNamePrefix())
                            End If
                        End If
                    End If
                End If
                ' A Nothing value also matches here in VB. Empty-value skipping is switched off
                ' just for this call so that the empty attribute is still written, and the
                ' previous setting is then restored.
                If val = "" Then
                    Dim previousIgnoreEmpty As Boolean = uiWriter.IgnoreAttributeValueEmpty
                    uiWriter.IgnoreAttributeValueEmpty = False
                    uiWriter.AddAttribute(StringUtils.InvariantLCase(unqualifiedName), val)
                    uiWriter.IgnoreAttributeValueEmpty = previousIgnoreEmpty

                Else
                    ' Attribute names are lower-cased with the invariant culture, so "CssClass" is
                    ' written as "cssclass".
                    uiWriter.AddAttribute(StringUtils.InvariantLCase(unqualifiedName), val, True)
                End If
            End If
        End Sub
        Friend Sub New()
            ' Every instance starts with the IMLExclusions word list as its base exclusions, which
            ' GetFinalExlusions extends.
            Me.Exclusions = IMLExclusions.Instance.WordList
        End Sub

        ' Initialize this value of the component from the IML (layout XML) description. For some 
        ' components may be the only way of initializing.
        Friend Overridable Sub InitializeState(ByVal imlElement As XmlElement, ByVal compDefinition As ComponentDefinition)
            Me.InstanceLayoutElement = imlElement
            Me.InstanceDefinition = compDefinition
            If (imlElement Is Nothing) Then
                Return
            End If
            Dim nameTestValueNameData As XmlAttribute
            ' The NAME attribute is looked up with the element's own prefix; for example, prefix
            ' GEN looks for "GEN:NAME", while an unprefixed element looks for plain "NAME".
            If Len(Me.ImlTagPrefix) > 0 Then
                nameTestValueNameData = CType(Me.InstanceLayoutElement.Attributes.GetNamedItem(Me.ImlTagPrefix & ":NAME"), XmlAttribute)
            Else
                nameTestValueNameData = CType(Me.InstanceLayoutElement.Attributes.GetNamedItem("NAME"), XmlAttribute)
            End If
            If Not IsNothing(nameTestValueNameData) Then
                Me._componentName = nameTestValueNameData.Value
            End If
            If Not Me.ComponentName Is Nothing AndAlso Me.ComponentName.Length > 0 Then
                ' controlId is derived only from a non-empty component name. It feeds the second
                ' passthrough pass and the ids on the rendered tag.
                Me.controlId = NamingPolicy.GetControlIdFromComponentName(Me.ComponentName)
                cdfAttributes = Nothing

                ' empty attribute if compositor not exist
                If Me.InstanceDefinition.IsCompositorExisting(Me.ComponentName) Then
                    cdfAttributes = Me.InstanceDefinition.GetCompositor(Me.ComponentName, False)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Finds the element by its GEN:NAME value and returns the cached component for it, or
        ''' Nothing when no element has that name.
        ''' </summary>
        Friend Overridable Function GetChildByName(ByVal name As String) As ImlComponent
            Dim componentLayout As XmlElement = GetChildLayoutElement(name)

            If IsNothing(componentLayout) Then
                Return Nothing
            End If

            Dim childComponent As ImlComponent = GetChildByLayoutElement(componentLayout)
            Return childComponent
        End Function

        ''' <summary>
        ''' Children are taken from ImlComponentCache rather than built here, so repeated lookups of
        ''' the same element share one component.
        ''' </summary>
        Protected Overridable Function GetChildByLayoutElement(ByVal childNode As XmlElement) As ImlComponent
            Dim childComponent As ImlComponent = ImlComponentCache.GetImlComponent(childNode, Me.InstanceDefinition, False)
            Return childComponent
        End Function

        ' Returns the XML element for the child component from the layout
        Protected Friend Overridable Function GetChildLayoutElement(ByVal childName As String) As XmlElement
            ' The "GEN" prefix is bound to the serializer's namespace URI so that the XPath can
            ' match the namespaced NAME attribute.
            Dim node As XmlElement = Me.InstanceLayoutElement
            Dim nsmgr As New XmlNamespaceManager(node.OwnerDocument.NameTable)
            nsmgr.AddNamespace("GEN", LanrodexXmlSerializer.NameSpaceUri)

            ' A path starting with "//" searches the whole owner document, not just this element's
            ' subtree. The first element in document order with that name is returned.
            Dim targetNode As XmlNode = node.SelectSingleNode("//*[@GEN:NAME='" & childName & "']", nsmgr)
            Return CType(targetNode, XmlElement)
        End Function

        Protected Overridable Function GetChildLayoutElements() As XmlElement()
            Return GetChildLayoutElements(Me.InstanceLayoutElement)
        End Function
        ''' <summary>
        ''' Returns component elements under the parent, flattening any GEN:GROUP and GEN:CONTROL
        ''' wrappers. For example, A holding GROUP(B, C) and D yields B, C, D in document order.
        ''' </summary>
        Protected Overridable Function GetChildLayoutElements(ByVal parent As XmlElement) As XmlElement()
            Dim returnElements As New ArrayList(15)
            Dim node As XmlElement = parent
            Dim nsmgr As New XmlNamespaceManager(node.OwnerDocument.NameTable)
            nsmgr.AddNamespace("GEN", LanrodexXmlSerializer.NameSpaceUri)

            GetChildLayoutElements(node, nsmgr, returnElements)
            Return CType(returnElements.ToArray(GetType(XmlElement)), XmlElement())
        End Function

        Protected Overridable Sub GetChildLayoutElements(ByVal root As XmlElement, ByVal nsmgr As XmlNamespaceManager, ByVal retList As ArrayList)
            Dim childeren As XmlNodeList
            childeren = root.SelectNodes("*", nsmgr)
            For Each element As XmlElement In childeren
                ' Element.Name is the qualified name, so only wrappers written with the literal
                ' "GEN" prefix are flattened; all other elements are returned as-is.
                If element.Name = "GEN:GROUP" OrElse element.Name = "GEN:CONTROL" Then
                    ' the element found is a children of a GROUP. We need to iterate
                    ' over its children-But remember, we need to drill into only
                    ' those children whose name space prefix corresponds to the
                    ' IMP namespace
                    GetChildLayoutElements(element, nsmgr, retList)
                Else
                    'the element returned had to be an element in the IMP namespace.
                    'We need to return it to the user.
                    retList.Add(element)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Follows the chain of containing panels and returns the name of the first page component
        ''' found, or "" if the chain ends without one.
        ''' </summary>
        Private Function GetContainingPageName() As String
            Dim pageName As String = ""
            Dim currPanel As ImlComponent = GetContainingPanel()
            While Not currPanel Is Nothing
                If TypeOf currPanel Is ImlPageComponent Then
                    pageName = CType(currPanel, ImlPageComponent).GetName()
                    Exit While
                End If
                currPanel = currPanel.GetContainingPanel()
            End While
            Return pageName
        End Function
        Friend Overridable Function GetBaseTableClassTemplatePath() As String
            ' Template paths combine the designer's \CodeGenerator\Templates folder with the
            ' Visual Studio version and a UI subfolder. The file name is the class kind, the
            ' framework extension and the code-language extension; for example,
            ' TableControlBaseClass followed by those two extensions.
            Dim baseTableClassTemplate As String = SharedUtils.GetDesignerPath("\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion.ToString & "\UI", "TableControlBaseClass." + NamingPolicy.GetFrameworkFileExtension() + "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Code, Me.AppCodeLanguage))
            Return baseTableClassTemplate
        End Function

        Friend Overridable Function GetTableClassTemplatePath() As String
            Dim tableClassTemplate As String = SharedUtils.GetDesignerPath("\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion.ToString & "\UI", "TableControlClass." + NamingPolicy.GetFrameworkFileExtension() + "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Code, Me.AppCodeLanguage))
            Return tableClassTemplate
        End Function
        Friend Overridable Function GetBaseRecordClassTemplatePath() As String
            Dim baseRecordClassTemplate As String = SharedUtils.GetDesignerPath("\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion.ToString & "\UI", "RecordControlBaseClass." + NamingPolicy.GetFrameworkFileExtension() + "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Code, Me.AppCodeLanguage))
            Return baseRecordClassTemplate
        End Function
        Friend Overridable Function GetRecordClassTemplatePath() As String
            Dim recordClassTemplate As String = SharedUtils.GetDesignerPath("\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion.ToString & "\UI", "RecordControlClass." + NamingPolicy.GetFrameworkFileExtension() + "." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Code, Me.AppCodeLanguage))
            Return recordClassTemplate
        End Function

        Friend Overridable Function GetInterfacePropertyTemplatePath() As String
            ' The interface templates differ from the class templates by omitting the framework
            ' extension; they vary only by code language.
            Dim interfacePropertyTemplate As String = SharedUtils.GetDesignerPath("\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion.ToString & "\UI", "ControlInterfaceProperty." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Code, Me.AppCodeLanguage))
            Return interfacePropertyTemplate
        End Function

        Friend Overridable Function GetInterfacePropertyImplementationTemplatePath() As String
            Dim interfacePropertyImplementationTemplate As String = SharedUtils.GetDesignerPath("\CodeGenerator\Templates\" & ProjectUtils.GetVisualStudioVersion.ToString & "\UI", "ControlInterfacePropertyImplementation." & NamingPolicy.GetFileExtension(NamingPolicy.GeneratedFileType.Code, Me.AppCodeLanguage))
            Return interfacePropertyImplementationTemplate
        End Function

        ''' <summary>
        ''' For example, "OrdersTableControl" gives "IOrdersTableControl".
        ''' </summary>
        Friend Overridable Function GetControlInterfaceName(ByVal controlClass As String) As String
            Return "I" + controlClass
        End Function

        Friend Overridable Function GetInterfacePropertyType() As String
            ' For example, BaseClassType "TextBox" gives "BaseClasses.Web.UI.WebControls.TextBox".
            Return "BaseClasses.Web.UI.WebControls." & BaseClassType
        End Function

        Friend Overridable Function GetInterfacePropertyBaseClassType(ByVal classType As String) As String
            Return "BaseClasses.Web.UI.WebControls." & classType
        End Function


        ''' <summary>
        ''' Set only by RenderTags, so it is Nothing until the first render call reaches this
        ''' component.
        ''' </summary>
        Protected uiWriter As AspxTextWriter
        Private _componentName As String
        ''' <summary>
        ''' Starts as "", and Len of "" is 0, so ProcessPrimaryTagPassthroughAttributes skips its
        ''' qualified pass until InitializeState finds a component name.
        ''' </summary>
        Protected controlId As String = ""
        ''' <summary>
        ''' Holds the compositor for this component's name, or Nothing when none exists;
        ''' IsBindingExisting and every passthrough step depend on it.
        ''' </summary>
        Protected cdfAttributes As ComponentAttributeGroup


    End Class

End Namespace
