' Builds the designer's in-memory component object for each parsed GEN tag, picking a concrete Iml
' class from the tag name and, where one exists, the matching compositor entry in the component
' definition. GetImlComponent is the entry point. It turns self-contained buttons into push
' buttons, sends container-like tags to GetImlPanelComponent and control-like tags to
' GetImlNonPanelComponent, and wraps anything else as unrecognized. The panel path asks
' GetImlPanelHelper to map a CDF component type to a class. Every returned object has
' InitializeState called with the same tag and definition before it leaves the factory.
Imports GalvaVik.Designer.CodeGenerator
Imports GalvaVik.Designer.CodeGenerator.Parser
Imports GalvaVik.Designer.CodeGenerator.Exceptions

Namespace Designer.CodeGenerator

    Friend Class ImlComponentFactory

        ''' <summary>
        ''' Matches case-insensitively because the argument is upper-cased invariantly first, so
        ''' "Search" and "search" both count; the list is the panel tag list of GetImlComponent
        ''' minus ISDROOTELEMENT.
        ''' </summary>
        Friend Shared Function IsUseTagOrAlias(ByVal genTagType As String) As Boolean
            Select Case BaseClasses.Utils.StringUtils.InvariantUCase(genTagType)
                ' Start list of use tags
                Case "USE", "BUTTON", "FOOTER", "HEADER", "MENU", "PAGINATION", "DATEPAGINATION", "RANGEFILTER", "SEARCH"
                    ' End List Of Use tags
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Friend Shared Function GetImlComponent(ByVal GenTag As Parser.Tag, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition) As ImlBaseComponent
            ' A missing tag yields Nothing rather than an exception, so callers must handle a
            ' Nothing component.
            If IsNothing(GenTag) Then Return Nothing
            ' A button of its own text and no layout (a search's button, as PageCreator writes it) is a push button.
            If GenTag.LocalName.Equals("BUTTON", StringComparison.InvariantCultureIgnoreCase) AndAlso compDefinition.IsCompositorPassThroughAttributeExisting(GenTag.GetAttribute("NAME"), "Text") AndAlso Not compDefinition.IsCompositorAttributeExisting(GenTag.GetAttribute("NAME"), "Layout") Then
                Dim pushButton As ImlBaseComponent = New ImlPushButton
                pushButton.InitializeState(GenTag, compDefinition)
                Return pushButton
            End If

            ' Upper-casing invariantly makes tag matching case-insensitive; a tag in neither list
            ' is not an error here but becomes an ImlUnrecognized carrying the tag's state.
            Select Case GenTag.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

                ' A BUTTON only reaches this branch when the push-button test above failed, for
                ' example when it has a Layout attribute or no pass-through Text.
                Case "ISDROOTELEMENT", "USE", "MENU", "HEADER", "FOOTER", "RANGEFILTER", "SEARCH", "DATEPAGINATION", "PAGINATION", "BUTTON"
                    Return GetImlPanelComponent(GenTag, compDefinition)

                ' A tag listed here without a compositor entry in the definition is not rejected
                ' but may end up as an unbound panel inside GetImlNonPanelComponent.
                Case "TEMPLATE", "INSERT", "GROUP", "CONTROL", "PUSHBUTTON", "LINKBUTTON", "IMAGEBUTTON", "FIELDVALUE", _
                     "CATEGORYFILTER", "FIELDFILTER", "FIELDLABEL", "SEARCHFILTER", "LITERAL", "HTML", "HYPERLINK", "IMAGE", "LABEL", "TEXT", _
                     "TEXTBOX", "RECORD", "TABLE", "FIELDSTATISTIC", "TABLESTATISTIC", "PAGINGCONTROL", "SELECTION", "RECORD", _
                     "UPDATEPANEL", "TABCONTAINER", "TABPANEL", "PANEL", "ORDERSORT"
                    Return GetImlNonPanelComponent(GenTag, compDefinition)

                Case Else
                    Dim ImlComp As ImlBaseComponent = New ImlUnrecognized
                    ImlComp.InitializeState(GenTag, compDefinition)
                    Return ImlComp
            End Select

        End Function

        ''' <summary>
        ''' Only GetImlComponent calls this, and it passes only the tags handled below, so one
        ''' branch always assigns ImlPanel before it is returned.
        ''' </summary>
        Private Shared Function GetImlPanelComponent(ByVal GenTag As Parser.Tag, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition) As ImlComponent

            ' Any exception, including the ArgumentException from GetImlPanelHelper for an
            ' unsupported panel type, is passed on to the caller, so the message about the CDF
            ' file is kept.
            Try

                Dim panelName As String = GenTag.GetAttribute("NAME")
                Dim panelTagName As Object = GenTag.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

                Dim ImlPanel As ImlComponent

                Select Case panelTagName

                    Case "ISDROOTELEMENT"
                        ' The root element takes its type from the definition's own Type
                        ' attribute, not from a compositor, because the root has no NAME entry
                        ' among the compositors.
                        Dim panelType As String = compDefinition.GetSelfAttribute("Type", Nothing)
                        ImlPanel = GetImlPanelHelper(panelType, compDefinition)
                        ImlPanel.InitializeState(GenTag, compDefinition)

                    Case "USE", "MENU", "FOOTER", "DATEPAGINATION", "PAGINATION", "HEADER", "RANGEFILTER", "SEARCH", "BUTTON"
                        ' A named container with a compositor gets a class chosen by that
                        ' compositor's Type; one without a compositor is not an error and becomes
                        ' an unbound panel instead.
                        If compDefinition.IsCompositorExisting(panelName) Then
                            Dim panelType As String = compDefinition.GetCompositorAttribute(panelName, "Type")
                            ImlPanel = GetImlPanelHelper(panelType, compDefinition)
                            ImlPanel.InitializeState(GenTag, compDefinition)

                        Else
                            'Use is a component
                            'since Panel is not defined in the cdf
                            'it should be ContainerContent
                            ImlPanel = New ImlUnboundPanelComponent
                            ImlPanel.InitializeState(GenTag, compDefinition)
                        End If

                End Select

                Return ImlPanel
            Catch ex As Exception

                Throw

            End Try

        End Function

        ''' <summary>
        ''' Compares the CDF type string against the enum member names as exact strings, so a
        ''' differently cased or misspelled type falls to Case Else; several types share the plain
        ''' ImlComponent class and differ only in the state loaded later.
        ''' </summary>
        Friend Shared Function GetImlPanelHelper(ByVal panelType As String, ByVal compDef As GalvaVik.Designer.Cdf.ComponentDefinition) As ImlComponent

            Select Case panelType
                Case Cdf.Generated.ComponentType.Page.ToString()
                    'Page
                    Return New ImlPageComponent

                Case Cdf.Generated.ComponentType.Master.ToString()
                    'Master
                    Return New ImlMasterComponent

                Case Cdf.Generated.ComponentType.Panel.ToString()
                    'empty,"" Panel
                    Return New ImlComponent

                Case Cdf.Generated.ComponentType.Menu.ToString()
                    'MenuComponent
                    Return New ImlMenuComponent

                Case Cdf.Generated.ComponentType.Pagination.ToString()
                    'pagination
                    Return New ImlComponent

                Case Cdf.Generated.ComponentType.Button.ToString()
                    'pushbutton
                    Return New ImlComponent

                Case Cdf.Generated.ComponentType.Header.ToString()
                    'header
                    Return New ImlComponent

                Case Cdf.Generated.ComponentType.Footer.ToString()
                    'footer
                    Return New ImlComponent

                Case Cdf.Generated.ComponentType.DatePagination.ToString()
                    'datePagination
                    Return New ImlComponent

                Case Cdf.Generated.ComponentType.RangeFilter.ToString()
                    'Range Filter
                    Return New ImlComponent

                Case Cdf.Generated.ComponentType.Search.ToString()
                    'Search
                    Return New ImlComponent

                Case Cdf.Generated.ComponentType.Filter.ToString()
                    'Filter
                    Return New ImlComponent
                Case Else
                    ' A Nothing or empty type also lands here, and the message names the CDF file
                    ' so the user knows which definition to correct.
                    Throw New System.ArgumentException("Panel type " & panelType & " is not yet supported. Check file " & compDef.GetCdfPath())
            End Select
        End Function

        ''' <summary>
        ''' Callers must call this only with a tag name listed in its Select; any other name throws
        ''' ArgumentException.
        ''' </summary>
        Friend Shared Function GetImlNonPanelComponent(ByVal GenTag As Parser.Tag, ByVal compDefinition As GalvaVik.Designer.Cdf.ComponentDefinition) As ImlBaseComponent
            Dim controlName As String = GenTag.GetAttribute("NAME")
            ' Stays empty when the control has no compositor, so the FIELDLABEL and FIELDFILTER
            ' defaults below can apply.
            Dim controlType As String = ""
            If compDefinition.IsCompositorExisting(controlName) Then
                controlType = compDefinition.GetCompositorAttribute(controlName, "Type")
            End If

            Dim controlTagName As Object = GenTag.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)

            ' Any control without a compositor, except PANEL, TEMPLATE and GROUP, becomes an
            ' unbound panel; for example a LABEL named Foo with no entry for Foo yields
            ' ImlUnboundPanelComponent, not ImlLabelComponent.
            If (Not compDefinition.IsCompositorExisting(controlName)) AndAlso _
               (Not controlTagName.Equals("PANEL")) AndAlso _
               (Not controlTagName.Equals("TEMPLATE")) AndAlso _
               (Not controlTagName.Equals("GROUP")) Then
                Dim ImlComp As ImlBaseComponent
                ImlComp = New ImlUnboundPanelComponent
                ImlComp.InitializeState(GenTag, compDefinition)
                Return ImlComp
            End If

            Dim ImlNonPanel As ImlBaseComponent
            Select Case controlTagName
                Case "TABLE" : ImlNonPanel = New ImlTableComponent
                Case "RECORD" : ImlNonPanel = New ImlRecordComponent
                Case "TEMPLATE" : ImlNonPanel = New ImlTemplateComponent
                Case "PANEL" : ImlNonPanel = New ImlPanelComponent
                Case "TEXT" : ImlNonPanel = New ImlText
                Case "SEARCHFILTER" : ImlNonPanel = New ImlSearchFilter
                Case "FIELDLABEL"
                    ' A FIELDLABEL with no configured type, or the FieldLabel type a dropped label is saved with,
                    ' defaults to a label.
                    If controlType.Length > 0 Then
                        Select Case controlType
                            Case Cdf.Generated.ComponentType.Label.ToString(), Cdf.Generated.ComponentType.FieldLabel.ToString() : ImlNonPanel = New ImlLabelComponent
                            Case Cdf.Generated.ComponentType.Literal.ToString() : ImlNonPanel = New ImlLiteral
                            Case Cdf.Generated.ComponentType.FieldSort.ToString() : ImlNonPanel = New ImlFieldSort
                            Case Else
                                Dim cdfPath As String = compDefinition.GetCdfPath()
                                Throw New System.ArgumentException("The " & controlName & " control’s display style in File '" & cdfPath & _
                                        "' is currently set to '" & controlType & "'. It must be set to either Hyperlink, Label or Literal." & _
                                        "Select Tools, Properties, select the " & controlName & _
                                        " control from the tree on the left. Click Remove Properties to reset the properties of this control. Reselect the control, and click on the Display tab. Select the type as Hyperlink, Label or Literal." & _
                                        " Click on the Binding tab and set the field.")
                        End Select
                    Else
                        ImlNonPanel = New ImlLabelComponent
                    End If

                Case "FIELDFILTER"
                    If controlType.Length > 0 Then
                        Select Case controlType
                            Case Cdf.Generated.ComponentType.FieldFilter.ToString()
                                ImlNonPanel = New ImlFieldValueFilter
                                ' Worked case: Type FieldFilter with FieldValueStyle "ListBox"
                                ' first builds an ImlFieldValueFilter and then replaces it with
                                ' ImlListBox; the comparison is case-sensitive, so "listbox" keeps
                                ' the value filter.
                                If compDefinition.IsCompositorAttributeExisting(controlName, "FieldValueStyle") Then
                                    If compDefinition.GetCompositorAttribute(controlName, "FieldValueStyle").Equals("ListBox") Then
                                        ImlNonPanel = New ImlListBox
                                    End If
                                End If
                            Case Cdf.Generated.ComponentType.DateFilter.ToString() : ImlNonPanel = New ImlDateFieldValueFilter
                            Case Else
                                Dim cdfPath As String = compDefinition.GetCdfPath()
                                Throw New System.ArgumentException("The " & controlName & " control’s type in File '" & cdfPath & _
                                        "' is currently set to '" & controlType & "'. It must be set to either FieldFilter, or DateFilter." & _
                                        "Select Tools, Properties, select the " & controlName & _
                                        " control from the tree on the left. Click Remove Properties to reset the properties of this control. Reselect the control, and click on the Display tab. Select the type as Hyperlink, Label or Literal." & _
                                        " Click on the Binding tab and set the field.")
                        End Select
                    Else
                        ' A FIELDFILTER with no configured type defaults to a value filter.
                        ImlNonPanel = New ImlFieldValueFilter
                    End If
                Case "IMAGEBUTTON" : ImlNonPanel = New ImlImageButton
                Case "SELECTION" : ImlNonPanel = New ImlSelection
                Case "FIELDVALUE" : ImlNonPanel = New ImlFieldValueComponent
                Case "UPDATEPANEL" : ImlNonPanel = New ImlUpdatePanelComponent
                Case "TABCONTAINER" : ImlNonPanel = New ImlTabContainer
                Case "TABPANEL" : ImlNonPanel = New ImlTabPanel
                Case "IMAGE" : ImlNonPanel = New ImlImageComponent
                Case "HYPERLINK" : ImlNonPanel = New ImlHyperLink
                Case "LABEL" : ImlNonPanel = New ImlLabelComponent
                Case "LINKBUTTON" : ImlNonPanel = New ImlLinkButton
                Case "TEXTBOX" : ImlNonPanel = New ImlTextBoxComponent
                Case "LITERAL", "HTML" : ImlNonPanel = New ImlLiteral
                Case "FIELDSTATISTIC" : ImlNonPanel = New ImlFieldStatistic
                Case "PUSHBUTTON" : ImlNonPanel = New ImlPushButton
                Case "TABLESTATISTIC" : ImlNonPanel = New ImlTableStatistic
                ' These tags still get an object, ImlDoNothing, and are initialized below like
                ' every other component.
                Case "INSERT", "GROUP", "CONTROL", "TABLESTATISTIC", "PAGINGCONTROL", "CATEGORYFILTER"
                    ImlNonPanel = New ImlDoNothing
                Case "ORDERSORT"
                    ImlNonPanel = New ImlOrderSort
                Case Else
                    Throw New ArgumentException("Unknown GEN component type " & controlTagName)
            End Select
            ' Every branch above either assigns ImlNonPanel or throws, so state is loaded here
            ' exactly once, after the concrete class is chosen.
            ImlNonPanel.InitializeState(GenTag, compDefinition)
            Return ImlNonPanel
        End Function

    End Class

End Namespace
