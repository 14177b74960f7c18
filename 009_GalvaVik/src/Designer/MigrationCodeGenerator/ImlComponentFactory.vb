' Maps one element of an XML layout document, together with its ComponentDefinition (the cdf), to
' a new instance of a matching ImlComponent class. GetImlComponent is the entry point: it
' upper-cases the element's local name and sends panel-like tags to GetImlPanelComponent, the
' other known tags to GetImlNonPanelComponent, and anything else to ImlUnrecognized. Both routes
' read the element's NAME attribute through GetAttributeValue and look up the compositor of that
' name in the cdf, whose Type attribute can refine which class is created. Each created object has
' InitializeState called with the same element and definition before it is returned. Any exception
' on the panel route turns into a Nothing result, while errors on the non-panel route reach the
' caller.
Imports System.Xml
Imports GalvaVik.Designer.Cdf
Imports BaseClasses
Imports BaseClasses.Utils

Namespace Designer.MigrationCodeGenerator
    ''' <summary>
    ''' Stateless holder of shared factory methods; nothing is cached between calls, so each call
    ''' builds a fresh component.
    ''' </summary>
    Friend Class ImlComponentFactory
        ''' <summary>
        ''' Returns True for nine tag names (USE, BUTTON, FOOTER, HEADER, MENU, PAGINATION,
        ''' DATEPAGINATION, RANGEFILTER, SEARCH) after passing the input through
        ''' StringUtils.InvariantUCase, and False for every other value. The case labels are upper
        ''' case, so the input is matched against them in that normalized form.
        ''' </summary>
        Friend Shared Function IsUseTagOrAlias(ByVal genTagType As String) As Boolean
            Select Case (StringUtils.InvariantUCase(genTagType))
                Case "USE"
                    Return True
                Case "BUTTON"
                    Return True
                Case "FOOTER"
                    Return True
                Case "HEADER"
                    Return True
                Case "MENU"
                    Return True
                Case "PAGINATION"
                    Return True
                Case "DATEPAGINATION"
                    Return True
                Case "RANGEFILTER"
                    Return True
                Case "SEARCH"
                    Return True
                Case Else
                    Return False
            End Select

        End Function

        ''' <summary>
        ''' Returns Nothing for a missing element. Otherwise it returns a panel component, a typed
        ''' non-panel component or an ImlUnrecognized, each already initialized. The panel route can
        ''' also return Nothing, so callers must handle Nothing even for a non-null element.
        ''' </summary>
        Friend Shared Function GetImlComponent(ByVal layoutElement As XmlElement, ByVal compDefinition As ComponentDefinition) As ImlComponent
            If IsNothing(layoutElement) Then
                Return Nothing
            End If


            ' Upper-casing with the invariant culture makes tag matching independent of the
            ' element's casing and the machine's locale. For example, a "pushButton" element
            ' becomes "PUSHBUTTON" and selects ImlPushButton.
            Dim layoutTagType As Object = layoutElement.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            Dim imlComponent As ImlComponent

            Select Case layoutTagType

                ' These tags become panel components whose class is decided by the cdf Type,
                ' either the root's own Type or that of the named compositor.
                Case "ISDROOTELEMENT", "USE", "MENU", "HEADER", "FOOTER", "RANGEFILTER", "SEARCH", "PAGINATION", "BUTTON"
                    Return ImlComponentFactory.GetImlPanelComponent(layoutElement, compDefinition)
                ' Each tag listed here must also have its own case in GetImlNonPanelComponent, or
                ' that method throws "Unknown GEN component type".
                Case "TEMPLATE", "INSERT", "GROUP", "CONTROL", "PUSHBUTTON", "LINKBUTTON", "IMAGEBUTTON", "FIELDVALUE", _
                    "CATEGORYFILTER", "FIELDFILTER", "FIELDLABEL", "SEARCHFILTER", "LITERAL", "HTML", _
                    "HYPERLINK", "IMAGE", "LABEL", "TEXT", "TEXTBOX", "RECORD", "TABLE", "FIELDSTATISTIC", "TABLESTATISTIC", _
                    "PAGINGCONTROL", "SELECTION", "RECORD", "UPDATEPANEL", "TABCONTAINER", "TABPANEL"
                    Return ImlComponentFactory.GetImlNonPanelComponent(layoutElement, compDefinition)
                ' Unknown tags do not throw. They become ImlUnrecognized and are initialized like
                ' any other component, so the caller still receives an object.
                Case Else
                    imlComponent = New ImlUnrecognized
                    imlComponent.InitializeState(layoutElement, compDefinition)
                    Return imlComponent
            End Select

        End Function

        ''' <summary>
        ''' Chooses the class mainly from the tag name. Only CATEGORYFILTER, FIELDFILTER and
        ''' FIELDLABEL also consult the compositor's Type, and an unsupported Type for those raises
        ''' ArgumentException to the caller.
        ''' </summary>
        Private Shared Function GetImlNonPanelComponent(ByVal layoutElement As XmlElement, ByVal compDefinition As ComponentDefinition) As ImlComponent
            Dim imlComponent As ImlComponent

            ' Calculate the control name.
            Dim ctrlName As String = ImlComponentFactory.GetAttributeValue(layoutElement, "NAME")

            ' Get the type of this compositor in the cdf. We look at TYPE element for both complex as well as non-complex ones.
            Dim compType As String = ""
            ' The Type lookup happens only when the cdf has a compositor with this NAME. Otherwise
            ' compType stays empty, which selects the default class in the three Type-dependent
            ' cases.
            If compDefinition.IsCompositorExisting(ctrlName) Then
                compType = compDefinition.GetCompositorAttribute(ctrlName, "Type")
            End If

            ' This repeats the invariant upper-casing of GetImlComponent, so the same tag
            ' spellings match here.
            Dim layoutTagType As Object = layoutElement.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
            Select Case layoutTagType
                Case "TEMPLATE"
                    imlComponent = New ImlTemplateComponent
                Case "INSERT"
                    imlComponent = New ImlInsertComponent
                Case "GROUP"
                    imlComponent = New ImlGroupComponent
                Case "CONTROL"
                    imlComponent = New ImlControlComponent
                Case "PUSHBUTTON"
                    imlComponent = New ImlPushButton
                Case "LINKBUTTON"
                    imlComponent = New ImlLinkButton
                Case "IMAGEBUTTON"
                    imlComponent = New ImlImageButton
                Case "FIELDVALUE"
                    imlComponent = New ImlFieldValueComponent
                Case "CATEGORYFILTER"
                    ' A non-empty Type must equal one of the enum member names, obtained via
                    ' Enum.GetName. Both accepted names map to ImlCategoryFilter, and any other
                    ' Type throws.
                    If compType.Length > 0 Then
                        Select Case compType
                            Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.SINGLECOLUMNoptionlist)
                                imlComponent = New ImlCategoryFilter
                            Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.Listbox)
                                imlComponent = New ImlCategoryFilter
                            Case Else
                                Throw New ArgumentException("Type " + compType + " is not supported for FieldFilter")
                        End Select
                    Else
                        imlComponent = New ImlCategoryFilter
                    End If
                Case "FIELDFILTER"
                    If compType.Length > 0 Then
                        Select Case compType
                            Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.Fieldfilter)
                                imlComponent = New ImlFieldValueFilter
                                ' FieldValueStyle must exist and equal "ListBox" exactly
                                ' (String.Equals is case-sensitive). In that case the
                                ' ImlFieldValueFilter just created is replaced by an ImlListBox,
                                ' so a Fieldfilter with FieldValueStyle "ListBox" yields
                                ' ImlListBox.
                                If (compDefinition.IsCompositorAttributeExisting(ctrlName, "FieldValueStyle") AndAlso compDefinition.GetCompositorAttribute(ctrlName, "FieldValueStyle").Equals("ListBox")) Then
                                    imlComponent = New ImlListBox
                                End If
                            Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.Datefilter)
                                imlComponent = New ImlDateFieldValueFilter
                            Case Else
                                ' The cdf path is read only to put it into the exception message,
                                ' so the user can locate the file whose Type has to change.
                                Dim cdfPath As String = compDefinition.GetCdfPath()
                                Throw New ArgumentException("The " + ctrlName + " control’s type in File '" + cdfPath + "' is currently set to '" + compType + "'. It must be set to either FieldFilter, or DateFilter.Select Tools, Properties, select the " + ctrlName + " control from the tree on the left. Click Remove Properties to reset the properties of this control. Reselect the control, and click on the Display tab. Select the type as Hyperlink, Label or Literal. Click on the Binding tab and set the field.")
                        End Select
                    Else
                        ' With no Type in the cdf, a field filter defaults to ImlFieldValueFilter.
                        imlComponent = New ImlFieldValueFilter
                    End If
                Case "FIELDLABEL"
                    ' Type chooses among three output classes. For example, a Type of the enum
                    ' name for outputliteral makes ImlLiteral rather than the default
                    ' ImlLabelComponent.
                    If compType.Length > 0 Then
                        Select Case compType
                            Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.outputlabel)
                                imlComponent = New ImlLabelComponent
                            Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.outputliteral)
                                imlComponent = New ImlLiteral
                            Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.FieldSort)
                                imlComponent = New ImlFieldSort
                            Case Else
                                Dim cdfPath As String = compDefinition.GetCdfPath()
                                Throw New ArgumentException("The " + ctrlName + " control’s display style in File '" + cdfPath + "' is currently set to '" + compType + "'. It must be set to either Hyperlink, Label or Literal.Select Tools, Properties, select the " + ctrlName + " control from the tree on the left. Click Remove Properties to reset the properties of this control. Reselect the control, and click on the Display tab. Select the type as Hyperlink, Label or Literal. Click on the Binding tab and set the field.")
                        End Select
                    Else
                        ' With no Type in the cdf, a field label defaults to ImlLabelComponent,
                        ' the same class as a LABEL tag.
                        imlComponent = New ImlLabelComponent
                    End If
                Case "SEARCHFILTER"
                    imlComponent = New ImlSearchFilter
                ' HTML shares the LITERAL case, so both tags produce an ImlLiteral.
                Case "LITERAL", "HTML"
                    imlComponent = New ImlLiteral
                Case "HYPERLINK"
                    imlComponent = New ImlHyperLink
                Case "IMAGE"
                    imlComponent = New ImlImageComponent
                Case "LABEL"
                    imlComponent = New ImlLabelComponent
                Case "TEXT"
                    imlComponent = New ImlText
                Case "RECORD"
                    imlComponent = New ImlRecordComponent
                Case "TABLE"
                    imlComponent = New ImlTableComponent
                Case "FIELDSTATISTIC"
                    imlComponent = New ImlFieldStatistic
                Case "TABLESTATISTIC"
                    imlComponent = New ImlTableStatistic
                Case "PAGINGCONTROL"
                    imlComponent = New ImlPagination
                Case "SELECTION"
                    imlComponent = New ImlSelection
                Case "TEXTBOX"
                    imlComponent = New ImlTextBoxComponent
                Case "TABCONTAINER"
                    imlComponent = New ImlTabContainer
                Case "TABPANEL"
                    imlComponent = New ImlTabPanel
                Case "UPDATEPANEL"
                    imlComponent = New ImlUpdatePanelComponent
                ' This guards the tag set: a tag reaching this method without a case here throws
                ' instead of leaving imlComponent unassigned.
                Case Else
                    Throw New ArgumentException("Unknown GEN component type " & layoutTagType)
            End Select

            ' Initialization is done once for every branch, so each new case only needs to create
            ' its instance.
            imlComponent.InitializeState(layoutElement, compDefinition)
            Return imlComponent
        End Function

        ''' <summary>
        ''' Returns an initialized ImlBasePanelComponent or subclass, or Nothing when any step
        ''' throws. That includes an unsupported panel Type from GetImlPanelHelper and failures
        ''' inside InitializeState.
        ''' </summary>
        Private Shared Function GetImlPanelComponent(ByVal layoutElement As XmlElement, ByVal compDefinition As ComponentDefinition) As ImlBasePanelComponent
            Try
                Dim imlComponent As ImlBasePanelComponent

                ' Calculate the control name.
                Dim ctrlName As String = ImlComponentFactory.GetAttributeValue(layoutElement, "NAME")

                Dim layoutTagType As Object = layoutElement.LocalName.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
                Select Case layoutTagType
                    Case "ISDROOTELEMENT"
                        ' The root element takes its class from the cdf's own Type attribute, not
                        ' from a named compositor.
                        Dim panelType As String = compDefinition.GetSelfAttribute("Type", Nothing)
                        ' An unsupported or missing panel type makes GetImlPanelHelper throw. The
                        ' Catch below turns that into a Nothing result.
                        imlComponent = ImlComponentFactory.GetImlPanelHelper(panelType, compDefinition)
                        imlComponent.InitializeState(layoutElement, compDefinition)
                    Case "USE", "MENU", "FOOTER", "PAGINATION", "HEADER", "RANGEFILTER", "SEARCH", "BUTTON"
                        ' The cdf file has a different type based on the use tag.
                        ' So we first lookup the compositor, and check it's type.
                        ' For the compositors in the static cdf, the type is set to the components that were
                        ' being deleted in the repeating iteration.
                        If compDefinition.IsCompositorExisting(ctrlName) Then
                            ' For example, a USE element named "Header1" whose compositor Type
                            ' equals the enum name for HeaderPanel becomes an
                            ' ImlBasePanelComponent.
                            Dim compType As String = compDefinition.GetCompositorAttribute(ctrlName, "Type")
                            imlComponent = ImlComponentFactory.GetImlPanelHelper(compType, compDefinition)
                            imlComponent.InitializeState(layoutElement, compDefinition)
                        Else
                            ' A panel tag whose NAME has no compositor in the cdf is not an error.
                            ' It becomes an ImlUnboundPanelComponent instead.
                            imlComponent = New ImlUnboundPanelComponent
                            imlComponent.InitializeState(layoutElement, compDefinition)
                        End If
                End Select
                ' Tags outside the handled cases leave imlComponent unassigned, so Nothing is
                ' returned for them.
                Return imlComponent
            Catch ex As Exception
                ' If we are opening before the cdf gets regenerated,
                ' the new static component might not exist in the cdf. So we just swallow this exception.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Matches panelType as a string against the enum member names. Only page and MenuPanel get
        ''' dedicated classes; the other listed types all map to the plain ImlBasePanelComponent.
        ''' </summary>
        Private Shared Function GetImlPanelHelper(ByVal panelType As String, ByVal compDef As ComponentDefinition) As ImlBasePanelComponent
            Select Case panelType
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.page)
                    Return New ImlPageComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.customcontrol)
                    Return New ImlBasePanelComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.MenuPanel)
                    Return New ImlMenuComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.headerandfooter)
                    Return New ImlBasePanelComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.FooterPanel)
                    Return New ImlBasePanelComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.PaginationPanel)
                    Return New ImlBasePanelComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.ButtonPanel)
                    Return New ImlBasePanelComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.HeaderPanel)
                    Return New ImlBasePanelComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.RangeFilterPanel)
                    Return New ImlBasePanelComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.PageTitlePanel)
                    Return New ImlBasePanelComponent
                Case [Enum].GetName(GetType(Cdf.Generated.ComponentType), Cdf.Generated.ComponentType.SearchPanel)
                    Return New ImlBasePanelComponent
                ' Any other name, including a Nothing or empty panelType, lands here. The message
                ' names the cdf file to check.
                Case Else
                    Throw New ArgumentException("Panel type " + panelType + " is not yet supported. Check file " + compDef.GetCdfPath())
            End Select
        End Function

        ''' <summary>
        ''' Scans the attributes and returns the first whose local name equals attrName exactly, so
        ''' the lookup is case-sensitive and ignores the namespace prefix.
        ''' </summary>
        Private Shared Function GetAttributeValue(ByVal layoutElement As XmlElement, ByVal attrName As String) As String
            Dim attrColl As XmlAttributeCollection = layoutElement.Attributes
            For Each attr As XmlAttribute In attrColl
                If attr.LocalName.Equals(attrName) Then
                    Return attr.Value
                End If
            Next
            ' A missing attribute gives an empty name. The callers then find no compositor for it
            ' in the cdf, which selects the default or unbound component.
            Return ""
        End Function

    End Class

End Namespace
