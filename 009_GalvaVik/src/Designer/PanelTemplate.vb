Imports System
Imports System.IO
Imports System.Drawing
Imports System.Xml
Imports System.Collections
Imports System.Collections.Generic
Imports System.Reflection

Imports BaseClasses.Utils

Imports GalvaVik.Designer

Namespace Designer

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Wrapper object for the tag data that is defined in the XML file
	''' </summary>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Friend Class PanelTemplate
		Implements IComparer

		''' <summary>
		''' Used as the Orientation for templates loaded from XML when no MenuOrientation attribute
		''' overrides it.
		''' </summary>
		Friend Const Horizontal As String = "Horizontal"	'the default value for Orientation


#Region "Data Members"

		Private _Theme As String
		Private _FilePath As String
		Private _Content As String
		Private _codeCustomization As CodeCustomization

		Private _PanelType As String
		Private _PageType As String = ""
		Private _parentPageLayoutName As String
		Private _Description As String = ""
		Private _IsComponent As Boolean = False
		Private _IsPageDefPanel As Boolean = False
		Private _TemplateTagName As String = ""
		Private _Orientation As String = ""
		Private _Printable As Boolean = False
        ''' <summary>
        ''' The capacity of 5 is only an initial size; the list grows as tags are added.
        ''' </summary>
        Private _TemplateTags As ArrayList = New ArrayList(5)
        Private _DeviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large

		Private _ArePropertiesInitialized As Boolean = False
		Private _AreFieldsSupported As Boolean = False
		Private _AreAboveTableFiltersSupported As Boolean = False
		Private _IsSearchSupported As Boolean = False
		Private _ArePageTotalsSupported As Boolean = False
		Private _AreGrandTotalsSupported As Boolean = False

		'hashtable containing the button actions supported by this template
		Private _ButtonsSupported As Hashtable = Nothing

		Private _provider As String
		Private _toolDescription As String

		''' <summary>
		''' Shared: changing it switches the sort key for every Compare call in the process, not
		''' only one list.
		''' </summary>
		Friend Shared IsCompareByNameOnly As Boolean = False


#End Region

#Region "Properties"

		Friend Property Theme() As String
			Get
				Return _Theme
			End Get
			Set(ByVal Value As String)
				_Theme = Value
			End Set
		End Property

		Friend Property FilePath() As String
			Get
				Return _FilePath
			End Get
			Set(ByVal Value As String)
				_FilePath = Value
			End Set
		End Property

		Friend Property Content() As String
			Get
				Return _Content
			End Get
			Set(ByVal Value As String)
				_Content = Value
			End Set
		End Property

        Friend Property PanelType() As String
            Get
                Return _PanelType
            End Get
            Set(ByVal Value As String)
                _PanelType = Value
            End Set
        End Property

		'Indicates whether the Panel is contained in a Pagedef
        Friend Property IsPageDefPanel() As Boolean
            Get
                Return _IsPageDefPanel
            End Get
            Set(ByVal Value As Boolean)
                _IsPageDefPanel = Value
            End Set
        End Property


		'The name of the Page Layout Component
		'This name is used to identify the record/table page layout in the new record assistant
        Friend Property PageType() As String
            Get
                Return _PageType
            End Get
            Set(ByVal Value As String)
                _PageType = Value
            End Set
        End Property

		'The Page Layout Component name the Panel is contained in
        Friend Property ParentPageLayoutName() As String
            Get
                Return _parentPageLayoutName
            End Get
            Set(ByVal Value As String)
                _parentPageLayoutName = Value
            End Set
        End Property


		'The description of the template. 
		'For Universal Customization templates the description is in the xml file,
		'for older html and aspx templates the description is taken from the 
		'<isax:addtotemplate...> tag in the template file.
		Friend Property Description() As String
			Get
				' The getter never returns Nothing. An empty or blank description falls back to
				' the first template tag's description, then to "".
				If _Description Is Nothing OrElse _Description.Trim() = "" Then
					If TemplateTags.Count > 0 Then
						Dim templateTagObj As TemplateTagInfo = CType(TemplateTags(0), TemplateTagInfo)
						If Not templateTagObj.Description Is Nothing Then
							Return templateTagObj.Description
						End If
					End If
					Return ""
				Else
					Return _Description
				End If
			End Get
			Set(ByVal Value As String)
				_Description = Value
			End Set
		End Property


		' Is this a component template or is it a html template 
		Friend Property IsComponent() As Boolean
			Get
				Return _IsComponent
			End Get
			Set(ByVal Value As Boolean)
				_IsComponent = Value
			End Set
		End Property


		' Specifies the name of the main tag inside the template file.
		' This tag then determines that standard template type (recordpanel, filterpanel, etc)
        Friend Property TemplateTagName() As String
            Get
                Return _TemplateTagName
            End Get
            Set(ByVal Value As String)
                _TemplateTagName = Value
            End Set
        End Property

		' At least one column in a table will be intialized with this orientation
        Friend Property Orientation() As String
            Get
                Return _Orientation
            End Get
            Set(ByVal Value As String)
                _Orientation = Value
            End Set
        End Property


		' Does this template support page printing ?
        Friend Property Printable() As Boolean
            Get
                Return _Printable
            End Get
            Set(ByVal Value As Boolean)
                _Printable = Value
            End Set
        End Property

		' An list of child template object in this panel, if defined. 
		' V11.0 COMPATIBLITY -- for html and aspx templates only
        Friend Property TemplateTags() As ArrayList
            Get
                Return _TemplateTags
            End Get
            Set(ByVal Value As ArrayList)
                _TemplateTags = Value
            End Set
        End Property

		Friend ReadOnly Property FileName() As String
			Get
				Dim name As String
				name = Path.GetFileNameWithoutExtension(_FilePath)
				' The "New " prefix changes more than the display. Sorting, the "Printable Table"
				' and "Search and " tests, and PanelDeviceSize all read FileName. Example: a
				' non-component menu panel at "...\Top Menu.html" gives "New Top Menu".
				If (IsMenuPanel Or IsMultiLevelMenuPanel) AndAlso Not Me.IsComponent Then
					name = "New " & name
				End If
				Return name
			End Get
		End Property


		' The external representation name to be used in the templates listview.
		' Also used to sort the template names in panel template manager.
		Friend ReadOnly Property DisplayName() As String
			Get
				Return FileName
			End Get
		End Property

		Friend Property DeviceSize() As Cdf.Constants.DeviceSizeEnum
			Get
				Return _DeviceSize
			End Get
			Set(ByVal Value As Cdf.Constants.DeviceSizeEnum)
				_DeviceSize = Value
			End Set
		End Property

		'provider of the universal customization template: comes from the xml file
		'-- for html and aspx templates always empty string
		Friend ReadOnly Property Provider() As String
			Get
				Return _provider
			End Get
		End Property

        ' A tooltip to be set for the template
		Friend Property ToolTip() As String

		'the decription of the universal customization template: comes from the xml file 
		'-- for html and aspx templates always empty string
		Friend ReadOnly Property ToolDescription() As String
			Get
				Return _toolDescription
			End Get
		End Property

		Friend ReadOnly Property Thumbnail() As Image
			Get
				Return PanelTemplateManager.GetTemplateThumbnail(FilePath, "")
			End Get
		End Property
        Friend ReadOnly Property WizardThumbnail() As Image
            Get
                Return PanelTemplateManager.GetTemplateThumbnail(FilePath, Theme)
            End Get
        End Property

		Friend ReadOnly Property SmallThumbnail() As Image
			Get
				Return PanelTemplateManager.GetTemplateSmallThumbnail(FilePath)
			End Get
		End Property

		Friend ReadOnly Property IsRecordPanel() As Boolean
			Get
				Return PanelTemplateManager.IsRecordPanel(PanelType)
			End Get
		End Property
		Friend ReadOnly Property IsTablePanel() As Boolean
			Get
				Return PanelTemplateManager.IsTablePanel(PanelType)
			End Get
		End Property

		Friend ReadOnly Property IsInformationDisplayPanel() As Boolean
			Get
				Return PanelTemplateManager.IsInformationDisplayPanel(PanelType)
			End Get
		End Property

		Friend ReadOnly Property IsPagePanel() As Boolean
			Get
				Return PanelTemplateManager.IsPagePanel(PanelType)
			End Get
		End Property

		Friend ReadOnly Property IsMenuPanel() As Boolean
			Get
				Return PanelTemplateManager.IsMenuPanel(PanelType)
			End Get
		End Property

		' this property determines the device size (small device or large device) of the input panel object.
		Friend ReadOnly Property PanelDeviceSize() As Cdf.Constants.DeviceSizeEnum
			Get
				Return PanelTemplateManager.PanelDeviceSize(Me.FileName)
			End Get
		End Property
		

		Friend ReadOnly Property IsMultiLevelMenuPanel() As Boolean
			Get
				Return PanelTemplateManager.IsMultiLevelMenuPanel(PanelType)
			End Get
		End Property

		Friend ReadOnly Property IsHeaderPanel() As Boolean
			Get
				Return PanelTemplateManager.IsHeaderPanel(PanelType)
			End Get
		End Property

		Friend ReadOnly Property IsFooterPanel() As Boolean
			Get
				Return PanelTemplateManager.IsFooterPanel(PanelType)
			End Get
		End Property

		Friend ReadOnly Property IsSecurityPanel() As Boolean
			Get
				Return PanelTemplateManager.IsSecurityPanel(PanelType)
			End Get
		End Property

		Friend ReadOnly Property IsMultipleTemplates() As Boolean
			Get
				Return PanelTemplateManager.IsMultipleTemplates(PanelType)
			End Get
		End Property

        Friend ReadOnly Property IsDefault() As Boolean
            Get
                ' The order matters when a panel type satisfies several tests: table wins over
                ' record, record over page, page over menu. Any other panel type is never a
                ' default.
                If Me.IsTablePanel Then
                    Return PanelTemplateManager.IsTablePanelThemeDefault(Me, Me.Theme)
                ElseIf Me.IsRecordPanel Then
                    Return PanelTemplateManager.IsRecordPanelThemeDefault(Me, Me.Theme)
                ElseIf Me.IsPagePanel Then
                    Return PanelTemplateManager.IsPagePanelThemeDefault(Me, Me.Theme)
                ElseIf Me.IsMenuPanel Then
                    If Me.IsComponent = True Then
                        ' For component menus the default is decided by the file path ending with
                        ' the configured DefaultMenuLocation, compared in invariant upper case,
                        ' not by theme.
                        Return StringUtils.InvariantUCase(Me.FilePath).EndsWith(StringUtils.InvariantUCase(CStr(AppInfoSettings.Current.GetOptionValue("DefaultMenuLocation", Nothing, Cdf.Constants.DeviceSizeEnum.Large))))
                    Else
                        Return PanelTemplateManager.IsMenuPanelThemeDefault(Me, Me.Theme, Me.DeviceSize)
                    End If
                End If
                Return False
            End Get
        End Property

		' indicates whether the menu panel is a horizontal menu
		Friend ReadOnly Property IsHorizontalMenu() As Boolean
			Get
				Return PanelTemplateManager.IsHorizontalMenu(Me.PanelType, Me.Orientation)
			End Get
		End Property


		'Indicates whether this Record/Table/Summary/Freeform Panel displays a field
		Friend ReadOnly Property AreFieldsSupported() As Boolean
			Get
				'Make sure that the Template Properties are Initialized
				InitializeTemplateProperties()
				Return _AreFieldsSupported
			End Get
		End Property


		'Indicates whether this Table displays above table filters
		Friend ReadOnly Property AreAboveTableFiltersSupported() As Boolean
			Get
				'Make sure that the Template Properties are Initialized
				InitializeTemplateProperties()
				Return _AreAboveTableFiltersSupported
			End Get
		End Property


		'Indicates whether this Table template displays above column filters
		Friend ReadOnly Property AreAboveColumnFiltersSupported() As Boolean
			Get
				' Column filters need both above-table filters and field support; either one False
				' gives False.
				If Me.AreAboveTableFiltersSupported = False OrElse Me.AreFieldsSupported = False Then
					Return False
				Else
					Return True
				End If
			End Get
		End Property


		'Indicates whether this template supports search
		Friend ReadOnly Property IsSearchSupported() As Boolean
			Get
				'Make sure that the Template Properties are Initialized
				InitializeTemplateProperties()
				Return _IsSearchSupported
			End Get
		End Property


		'Determines whether a particular Button Action is supported for this template
		'Returns true if the button is supported, false if not.
		Default Friend ReadOnly Property IsButtonSupported(ByVal buttonAction As ButtonActionTypes) As Boolean
			Get
				' Only table and record panels can answer True.
				If Me.IsTablePanel OrElse Me.IsRecordPanel Then
					'Make sure that the Template Properties are Initialized
					InitializeTemplateProperties()

					If Not _ButtonsSupported Is Nothing AndAlso _ButtonsSupported.Contains(buttonAction) Then
						Return True
					End If
				End If

				Return False
			End Get
		End Property

		'Indicates whether this Panel Template has at least one button.
		Friend ReadOnly Property AreAnyButtonsSupported(ByVal recordPanel As Boolean) As Boolean
			Get
				'Make sure that the Template Properties are Initialized
				InitializeTemplateProperties()

				If _ButtonsSupported Is Nothing OrElse _ButtonsSupported.Count = 0 Then
					Return False
				End If

				' Every check below goes through IsButtonSupported, so this branch returns True
				' only when the template is also a table or record panel.
				If recordPanel Then
					If IsButtonSupported(ButtonActionTypes.CancelButton) OrElse _
						IsButtonSupported(ButtonActionTypes.OKButton) OrElse _
						IsButtonSupported(ButtonActionTypes.SaveButton) OrElse _
						IsButtonSupported(ButtonActionTypes.NewButton) OrElse _
						IsButtonSupported(ButtonActionTypes.EditButton) Then
						Return True
					Else
						Return False
					End If
				Else
					If IsButtonSupported(ButtonActionTypes.AddButton) OrElse _
						IsButtonSupported(ButtonActionTypes.DeleteButton) OrElse _
						IsButtonSupported(ButtonActionTypes.EditButton) OrElse _
						IsButtonSupported(ButtonActionTypes.ExportButton) OrElse _
						IsButtonSupported(ButtonActionTypes.ExportCSVButton) OrElse _
						IsButtonSupported(ButtonActionTypes.NewButton) OrElse _
						IsButtonSupported(ButtonActionTypes.SaveButton) OrElse _
						IsButtonSupported(ButtonActionTypes.ExportExcelButton) OrElse _
						IsButtonSupported(ButtonActionTypes.RefreshButton) OrElse _
						IsButtonSupported(ButtonActionTypes.PDFButton) OrElse _
						IsButtonSupported(ButtonActionTypes.CopyButton) OrElse _
						IsButtonSupported(ButtonActionTypes.ResetButton) Then

						Return True
					Else
						Return False
					End If
				End If
			End Get
		End Property


		'Indicates whether this Record/Table Template supports Child Tables
		Friend ReadOnly Property AreChildTablesSupported() As Boolean
			Get
				' True for every record panel and, among others, only for PageType "Enhanced with
				' Detail below", matched ignoring case.
				If Me.IsRecordPanel = False AndAlso Not StringUtils.InvariantEquals(Me.PageType, "Enhanced with Detail below", True) Then
					Return False
				Else
					Return True
				End If
			End Get
		End Property


		'Indicates whether this Record Template supports Parent Records
		Friend ReadOnly Property AreParentRecordsSupported() As Boolean
			Get
				If StringUtils.InvariantEquals(Me.PageType, "Enhanced", True) Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property


		'Indicates whether this Table Template supports Page Totals
		Friend ReadOnly Property ArePageTotalsSupported() As Boolean
			Get
				'Make sure that the Template Properties are Initialized
				InitializeTemplateProperties()
				Return _ArePageTotalsSupported
			End Get
		End Property


		'Indicates whether this Table Template supports Grand Totals
		Friend ReadOnly Property AreGrandTotalsSupported() As Boolean
			Get
				'Make sure that the Template Properties are Initialized
				InitializeTemplateProperties()
				Return _AreGrandTotalsSupported
			End Get
		End Property

		'Indicates whether this Panel Template can be selected as the default template for this theme
		Friend ReadOnly Property AllowSetAsDefault() As Boolean
			Get
				Dim panelFolderPath = Path.GetDirectoryName(FilePath)
				Dim commonFolderPath = SharedUtils.GetDesignThemesPath("Common", "")
				' Any template whose folder path starts with the shared "Common" themes path,
				' compared in lower case, cannot become a theme default.
				If StringUtils.InvariantLCase(panelFolderPath).StartsWith(StringUtils.InvariantLCase(commonFolderPath)) Then
					Return False
				End If

				Return True
			End Get
		End Property

		' Indicates if insert key field is requried when using this template.
		Friend ReadOnly Property IsPKRequired() As Boolean
			Get
				Me.InitializeTemplateProperties()
				' PanelType must be set before this is read; a Nothing value raises
				' NullReferenceException here. "Add One Record" is matched ignoring case, unlike
				' the exact tests in InitializeTemplateProperties.
				If Me.PanelType.Equals("Add One Record", StringComparison.InvariantCultureIgnoreCase) Then
					Return False
				End If
				Return Me.IsRecordPanel
			End Get
		End Property


#End Region

#Region "Methods"

		''' <summary>
		''' The instance used as comparer ignores its own state; only x and y matter. Nothing sorts
		''' before any template. A non-PanelTemplate argument makes CType raise
		''' InvalidCastException. Names compare case-insensitively under the current culture.
		''' </summary>
		Friend Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
			If IsNothing(x) AndAlso IsNothing(y) Then
				Return 0
			ElseIf IsNothing(x) Then
				Return -1
			ElseIf IsNothing(y) Then
				Return 1
			End If

			Dim x1 As PanelTemplate = CType(x, PanelTemplate)
			Dim y1 As PanelTemplate = CType(y, PanelTemplate)
			
			If IsCompareByNameOnly Then
				Return String.Compare(x1.DisplayName, y1.DisplayName, True)
			Else
				Return String.Compare(x1.FileName, y1.FileName, True)
			End If
		End Function


		Friend Function ContainsTemplateTag(ByVal templateTag As TemplateTagInfo) As Boolean
			Dim ttag As TemplateTagInfo
			' Names compare in invariant upper case, so "Grid" and "GRID" count as the same tag.
			' Every list item must be a TemplateTagInfo or the loop raises InvalidCastException.
			For Each ttag In TemplateTags
				If StringUtils.InvariantUCase(ttag.Name).Equals(StringUtils.InvariantUCase(templateTag.Name)) Then
					Return True
				End If
			Next
			Return False
		End Function


		Friend Sub GetXMLProperties()
			If Not File.Exists(FilePath) Then
				Exit Sub
			End If
			' The extension test is case-sensitive, so a file ending in ".XML" is skipped and no
			' properties are loaded.
			If Not Path.GetExtension(FilePath) = ".xml" Then
				Exit Sub
			End If
            InitializeTemplateXMLProperties()
        End Sub

        'This gets the same properties of an Xml file but from the actual Xml object
        Friend Sub GetPageDefProperties(ByVal pageDef As PageDefinition)
            If Not File.Exists(FilePath) Then
                Exit Sub
            End If
            If Not Path.GetExtension(FilePath) = ".xml" Then
                Exit Sub
            End If
            InitializePageDefintionTemplate(pageDef)
        End Sub


		Private Sub InitializePageDefintionTemplate(ByVal pageDef As PageDefinition)
			If Not pageDef Is Nothing Then
                ' Properties are copied only when panel ID 1 exists and the first panel is not
                ' Nothing. Otherwise the template keeps its previous values.
                If pageDef.HasPanelID(1) Then
                    If Not pageDef.Panels(0) Is Nothing Then
                        Dim pc As PanelControl = pageDef.Panels(0)

                        '************************************************************************
                        '*Set Panel Template properties that are necessary to show it correctly
                        '* in the controls toolbar (add control menu) in the pagelayouts
                        '************************************************************************
                        Me.PanelType = pc.PanelType
                        Me.Description = pageDef.Self.Description
                        Me.ToolTip = pc.ToolTip
                        Me.ParentPageLayoutName = pageDef.Self.PageLayoutName
                        Me.TemplateTagName = ""
                        Me.Orientation = ""
                        Me.Printable = False
                        Me.IsPageDefPanel = True

                        '**********************************
                        '* Determine the right device size
                        '**********************************
                        If StringUtils.InvariantUCase(pageDef.Self.DeviceSize) = StringUtils.InvariantUCase("Small") Then
                            Me.DeviceSize = Cdf.Constants.DeviceSizeEnum.Small
                        Else
                            Me.DeviceSize = Cdf.Constants.DeviceSizeEnum.Large
                        End If

                        '*************************************************************************************
                        '* Determine the component name. The component name is used
                        '* for Grouping purposes, and the user needs to know what
                        '* it is so they can search for it. The component name equals the page name
                        '* stripped of file extension
                        '**************************************************************************************
                        Dim componentName As String = Path.GetFileNameWithoutExtension(FileUtils.GetFileName(Me.FilePath))
                        Me.PageType = componentName
                    End If
                End If
            End If
		End Sub


        Private Sub InitializeTemplateXMLProperties()
			' Every value below is written only on the first call. Later calls keep whatever Panel
			' Type, Orientation and Device Size the first call set.
			If _ArePropertiesInitialized Then
				Exit Sub
			End If

			'Properties for the Universal Customization panels
			Me.PanelType = "XML"
			' This Description is returned as set; the template tag fallback in the getter applies
			' only when it is blank.
			Me.Description = "Universal Customization"
			Me.TemplateTagName = "GEN:CONTROL"
			Me.Orientation = Horizontal
			Me.Printable = True

			Dim customization As New CodeCustomization(New FileInfo(FilePath))
			_provider = customization.Provider
			_toolDescription = customization.ToolDescription

			' Once this flag is set, InitializeTemplateProperties exits at once. For templates
			' loaded through this method, _ButtonsSupported therefore stays Nothing and the field,
			' filter, search and totals flags keep their False defaults.
			_ArePropertiesInitialized = True
            'The following block of code capturing the Panel Type and Device from the XML file ( Component Definition folder)
            If Cdf.ComponentDefinition.IsFileOK(New FileInfo(Me.FilePath)) Then
                Dim componentDef As New Cdf.ComponentDefinition(Me.FilePath)
                ' Attributes override the defaults set above only when present. Without a MenuType
                ' attribute, PanelType stays "XML".
                If componentDef.IsSelfAttributeExisting("MenuType") Then Me.PanelType = componentDef.GetSelfAttribute("MenuType", Nothing)
                If componentDef.IsSelfAttributeExisting("MenuOrientation") Then Me.Orientation = componentDef.GetSelfAttribute("MenuOrientation", Nothing)
                ' Device Size is reset to Large before the attribute is read. A value set earlier
                ' does not survive, and any value other than "Small" in any case means Large.
                Me.DeviceSize = Cdf.Constants.DeviceSizeEnum.Large
                If componentDef.IsSelfAttributeExisting("DeviceSize") Then
                    If StringUtils.InvariantUCase(componentDef.GetSelfAttribute("DeviceSize", Nothing)) = StringUtils.InvariantUCase("Small") Then
                        Me.DeviceSize = Cdf.Constants.DeviceSizeEnum.Small
                    End If
                End If
            End If


		End Sub

        Private Sub InitializeTemplateProperties()

			If _ArePropertiesInitialized Then
				Exit Sub
			End If

			' The table is created before the panel type is tested. Panel types that are neither
			' table nor record get an empty table, and AreAnyButtonsSupported returns False for
			' them.
			_ButtonsSupported = New Hashtable(10)

			' Set sensible defaults 
			' These should be set to the appropriate values in the InitializeXXXXProperty calls
			If PanelTemplateManager.IsTablePanel(Me.PanelType) Then

				'A Printable Table does not have a search panel but Table templates do
				If Me.FileName.Equals("Printable Table") = False Then
					_IsSearchSupported = True
				End If

				If Me.FileName.Equals("Printable Table") = False Then
					_AreAboveTableFiltersSupported = True
				End If

				' Hashtable.Add raises ArgumentException on a repeated key. Each button may be
				' added only once per initialization, across the shared row buttons and the
				' type-specific lists below.
				_ButtonsSupported.Add(ButtonActionTypes.RowEditButton, "")
				_ButtonsSupported.Add(ButtonActionTypes.RowViewButton, "")
				_ButtonsSupported.Add(ButtonActionTypes.RowExpandCollapseRowButton, "")
				_ButtonsSupported.Add(ButtonActionTypes.RowUpdatePanelsButton, "")

				_AreFieldsSupported = True
				_ArePageTotalsSupported = True
				_AreGrandTotalsSupported = True
				Dim isCustomized As Boolean = False

				If Me.FileName.Equals("Printable Table") = False Then
					isCustomized = True
				End If


				'Check to see what features does the current panel type support
				'Note that these buttons only apply when the Panel Type is "Table" not
				'whether it's pagination table, or expand-collapse table.
				If isCustomized Then
					' Only these two panel types get toolbar buttons. Other table types keep just
					' the four row buttons added above.
					If Me.PanelType = "Show Multiple Records" Then
						_ButtonsSupported.Add(ButtonActionTypes.EditButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.NewButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.CopyButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.DeleteButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.ExportButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.ExportCSVButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.ExportExcelButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.RefreshButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.PDFButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.ResetButton, "")
					ElseIf Me.PanelType = "Edit Multiple Records" Then
						_ButtonsSupported.Add(ButtonActionTypes.AddButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.SaveButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.DeleteButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.EditButton, "")
						_ButtonsSupported.Add(ButtonActionTypes.ResetButton, "")
					End If
				End If

			ElseIf PanelTemplateManager.IsRecordPanel(Me.PanelType) Then
				' The prefix tests are case-sensitive. A record template named "search and edit"
				' does not get search support.
				If Me.FileName.StartsWith("Search and ") OrElse Me.FileName.StartsWith("Select and ") Then
					_IsSearchSupported = True
				End If

				_AreFieldsSupported = True

				Dim supportsInsert As Boolean = False
				supportsInsert = True
				Dim supportsUpdate As Boolean = False
				supportsUpdate = True
				Dim supportsView As Boolean = False
				supportsView = True

				If supportsUpdate Then
					_ButtonsSupported.Add(ButtonActionTypes.CancelButton, "")
				End If

				If Me.PanelType = "Add One Record" OrElse Me.PanelType = "Edit One Record" Then

					If supportsInsert Then
						_ButtonsSupported.Add(ButtonActionTypes.SaveButton, "")
					End If

				ElseIf Me.PanelType = "Show One Record" Then
					If supportsView Then
						_ButtonsSupported.Add(ButtonActionTypes.OKButton, "")
					End If
				End If
			End If

			_ArePropertiesInitialized = True
		End Sub


		'NOTE: The members of this enumeration MUST correspond in order and name to the
		'ButtonActionTypes in the PanelTemplateManager.xml file.
		<Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
		Friend Enum ButtonActionTypes
			''' <summary>
			''' Values are positional from zero, e.g. SaveButton is 15. Inserting a member shifts
			''' every later number, so new members belong at the end.
			''' </summary>
			AddButton = 0
			CancelButton
			CopyButton
			DeleteButton
			DialogEditButton
			EditButton
			ExportButton
			ExportCSVButton
			ExportExcelButton
			NewButton
			OKButton
			RefreshButton
			PDFButton
			WordButton
			ResetButton
			SaveButton
			SaveAndNewButton
			ViewButton
			RowDeleteButton
			RowEditButton
			RowNewButton
			RowViewButton
            RowCopyButton
            AddRecordLink
            ImportButton
            RowExpandCollapseRowButton
            RowUpdatePanelsButton
		End Enum

#End Region

	End Class

	''' -----------------------------------------------------------------------------
	''' <summary>
	''' Wrapper object for the tag data that is defined in the XML file
	''' </summary>
	''' <remarks>
	''' </remarks>
	''' -----------------------------------------------------------------------------
	Friend Class CodeBlock

#Region "Data Members"
		Private _blockName As String
		Private _content As String
		Private _isVisible As Boolean
		Private _blockGroup As String
		Private _template As String
		Private _idmap As Hashtable
#End Region

#Region "Methods"

		Friend Sub New(ByVal name As String, Optional ByVal group As String = Nothing, Optional ByVal template As String = "", Optional ByVal idmap As Hashtable = Nothing, Optional ByVal visible As Boolean = True)

			Me.Name = name
			' Nothing and "" both fall back to the block name, so Group is always set. Example:
			' New CodeBlock("Grid") gives Group "Grid".
			If group Is Nothing Or group = "" Then
				group = name
			End If
			Me.Group = group
			Me.Template = template
			' An empty map is created so ToString can read Count without a Nothing check. A
			' supplied map is stored by reference, so later changes to it show up in the output.
			If idmap Is Nothing Then
				idmap = New Hashtable()
			End If
			Me.IDmap = idmap
			IsVisible = visible
		End Sub

		''' <summary>
		''' Example: Name "Grid", Group "Grid", no Template, IDmap {a→b}, visible, Content "x" gives
		''' &lt;GEN:CONTROL Name="Grid" Group="Grid" IDMap="a,b;"
		''' IsVisible="True"&gt;x&lt;/GEN:CONTROL&gt; followed by CRLF.
		''' </summary>
		Public Overrides Function ToString() As String
			Dim strCodeBlock As String = "<GEN:CONTROL Name=""" & Name
			strCodeBlock = strCodeBlock & """ Group=""" & Group

			' Template and IDMap attributes are written only when non-empty. Name, Group and
			' IsVisible are always written.
			If Template <> "" Then
				strCodeBlock = strCodeBlock & """ Template=""" & Template
			End If

			If IDmap.Count > 0 Then
				strCodeBlock = strCodeBlock & """ IDMap=""" & CreateStringMapFromHashtable(IDmap)
			End If

			' The Boolean is concatenated as "True" or "False".
			strCodeBlock = strCodeBlock & """ IsVisible=""" & IsVisible & """>" & Content & "</GEN:CONTROL>" & vbCrLf

			Return strCodeBlock

		End Function

#End Region

#Region "Properties"

		Friend Property Name() As String
			Get
				Return _blockName
			End Get
			Set(ByVal Value As String)
				_blockName = Value
			End Set
		End Property

		Friend Property Content() As String
			Get
				Return _content
			End Get
			Set(ByVal Value As String)
				_content = Value
			End Set
		End Property

		' defines if the blocks exist in the target fragment,
		Friend Property IsVisible() As Boolean
			Get
				Return _isVisible
			End Get
			Set(ByVal Value As Boolean)
				_isVisible = Value
			End Set
		End Property

		Friend Property Group() As String
			Get
				Return _blockGroup
			End Get
			Set(ByVal Value As String)
				_blockGroup = Value
			End Set
		End Property

		Friend Property Template() As String
			Get
				Return _template
			End Get
			Set(ByVal Value As String)
				_template = Value
			End Set
		End Property

		Friend Property IDmap() As Hashtable
			Get
				Return _idmap
			End Get
			Set(ByVal Value As Hashtable)
				_idmap = Value
			End Set
		End Property

#End Region

		Private Function CreateStringMapFromHashtable(ByVal htbl As Hashtable) As String

			Dim idMapEntries As IDictionaryEnumerator
			Dim strIDList As String = ""

			' Each entry becomes "key,value;", with a trailing semicolon after the last one. An
			' empty table gives "". Hashtable order is not defined, so entry order can differ
			' between runs.
			idMapEntries = htbl.GetEnumerator()
			While idMapEntries.MoveNext()
				strIDList = strIDList & CStr(idMapEntries.Key) & "," & CStr(idMapEntries.Value) & ";"
			End While

			Return strIDList

		End Function

	End Class

End Namespace
