' Holds the design-time settings of one field-value control on a panel, and chooses those settings
' from a database column's schema, the panel type, page options and an optional prototype control.
' The public properties form the XML shape that XmlSerializer writes and reads, and the
' DefaultValue attributes let unchanged values drop out of the output. The column-based Initialise
' names the control, hands the style choice to InitialiseFldVal, and then names the quick-add
' button and image field that InitialiseFldVal may have switched on, so those steps must run in
' that order. The caller's fileCompanionList and processedCandidates lists are shared across
' columns, and this class appends to them as file companion fields are claimed. The one-argument
' Initialise copies a subset of settings from another instance.
Imports System.CodeDom.Compiler
Imports System.ComponentModel
Imports System.Xml.Serialization

Namespace Designer

    ''' <summary>
    ''' Serializable permits runtime serialization, and DesignerCategory "code" makes Visual Studio
    ''' open the class in the code editor instead of a designer surface.
    ''' </summary>
    <GeneratedCodeAttribute("xsd", "2.0.50727.42"),
     SerializableAttribute(),
     DesignerCategoryAttribute("code")>
    Public Class FieldValueControl

        Private fieldNameField As String = ""

        Private nameField As String = ""

        Private indexField As Integer = 0

        Private parentNameField As String = ""

        Private tableNameField As String = ""

        Private fieldColumnTypeField As String = ""

        Private fieldValueStyleField As String = ""

        ''' <summary>
        ''' Starts as True, and InitialiseFldVal replaces it only when a prototype is used.
        ''' </summary>
        Private insideItemTemplateField As Boolean = True

        ''' <summary>
        ''' "default" is a marker. The end of InitialiseFldVal swaps it for a real alignment,
        ''' compared without regard to case.
        ''' </summary>
        Private defaultAlignmentField As String = "default"

        Private redirectURLField As String = ""

        Private hasQuickAddButtonField As Boolean = False

        ''' <summary>
        ''' Stays Nothing unless the TextBox foreign-key path builds a button with a non-blank
        ''' redirect URL. Initialise then renames it, so HasQuickAddButton must not be True while
        ''' this is Nothing.
        ''' </summary>
        Private quickAddButtonField As ButtonControl

        Private hasImageField As Boolean = False

        ''' <summary>
        ''' Has no initializer, so it is Nothing until Initialise assigns a generated name when
        ''' HasImage is True.
        ''' </summary>
        Private imageFieldField As String

        Private controlToUpdateField As String = ""

        Private popupDisplayField As String = "default"

        Private fieldMaxLengthField As String = "default"

        Private nestedPanelNameField As String = ""

        Private isWideFieldField As Boolean = False

        Private fileCompanionFldNameField As String = ""

        ''' <summary>
        ''' Stays Nothing until CreateOrUpdateCustomProperty first runs. Readers must handle Nothing
        ''' as well as an empty array.
        ''' </summary>
        Private customPropertiesField() As GalvaVik.Designer.CustomPropertyType

        Public Property FieldName() As String
            Get
                Return Me.fieldNameField
            End Get
            Set(value As String)
                Me.fieldNameField = value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return Me.nameField
            End Get
            Set(value As String)
                Me.nameField = value
            End Set
        End Property

        Public Property Index() As Integer
            Get
                Return Me.indexField
            End Get
            Set(value As Integer)
                Me.indexField = value
            End Set
        End Property

        Public Property ParentName() As String
            Get
                Return Me.parentNameField
            End Get
            Set(value As String)
                Me.parentNameField = value
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return Me.tableNameField
            End Get
            Set(value As String)
                Me.tableNameField = value
            End Set
        End Property

        Public Property FieldColumnType() As String
            Get
                Return Me.fieldColumnTypeField
            End Get
            Set(value As String)
                Me.fieldColumnTypeField = value
            End Set
        End Property

        Public Property FieldValueStyle() As String
            Get
                Return Me.fieldValueStyleField
            End Get
            Set(value As String)
                Me.fieldValueStyleField = value
            End Set
        End Property

        Public Property InsideItemTemplate() As Boolean
            Get
                Return Me.insideItemTemplateField
            End Get
            Set(value As Boolean)
                Me.insideItemTemplateField = value
            End Set
        End Property

        Public Property DefaultAlignment() As String
            Get
                Return Me.defaultAlignmentField
            End Get
            Set(value As String)
                Me.defaultAlignmentField = value
            End Set
        End Property

        Public Property RedirectURL() As String
            Get
                Return Me.redirectURLField
            End Get
            Set(value As String)
                Me.redirectURLField = value
            End Set
        End Property

        Public Property HasQuickAddButton() As Boolean
            Get
                Return Me.hasQuickAddButtonField
            End Get
            Set(value As Boolean)
                Me.hasQuickAddButtonField = value
            End Set
        End Property

        Public Property QuickAddButton() As ButtonControl
            Get
                Return Me.quickAddButtonField
            End Get
            Set(value As ButtonControl)
                Me.quickAddButtonField = value
            End Set
        End Property

        Public Property HasImage() As Boolean
            Get
                Return Me.hasImageField
            End Get
            Set(value As Boolean)
                Me.hasImageField = value
            End Set
        End Property

        Public Property ImageField() As String
            Get
                Return Me.imageFieldField
            End Get
            Set(value As String)
                Me.imageFieldField = value
            End Set
        End Property

        ''' <summary>
        ''' XmlSerializer leaves out the element when the value equals the declared default, so the
        ''' default must match the field initializer above.
        ''' </summary>
        <DefaultValue("")>
        Public Property ControlToUpdate() As String
            Get
                Return Me.controlToUpdateField
            End Get
            Set(value As String)
                Me.controlToUpdateField = value
            End Set
        End Property

        ''' <summary>
        ''' Matches the field's "default" initializer, so a control whose popup setting is untouched
        ''' serializes without this element.
        ''' </summary>
        <System.ComponentModel.DefaultValueAttribute("default")>
        Public Property PopupDisplay() As String
            Get
                Return Me.popupDisplayField
            End Get
            Set(value As String)
                Me.popupDisplayField = value
            End Set
        End Property

        <System.ComponentModel.DefaultValueAttribute("default")>
        Public Property FieldMaxLength() As String
            Get
                Return Me.fieldMaxLengthField
            End Get
            Set(value As String)
                Me.fieldMaxLengthField = value
            End Set
        End Property

        Public Property NestedPanelName() As String
            Get
                Return Me.nestedPanelNameField
            End Get
            Set(value As String)
                Me.nestedPanelNameField = value
            End Set
        End Property

        <DefaultValue(False)>
        Public Property IsWideField() As Boolean
            Get
                Return Me.isWideFieldField
            End Get
            Set(value As Boolean)
                Me.isWideFieldField = value
            End Set
        End Property

        <DefaultValue("")>
        Public Property FileCompanionFldName() As String
            Get
                Return Me.fileCompanionFldNameField
            End Get
            Set(value As String)
                Me.fileCompanionFldNameField = value
            End Set
        End Property

        ''' <summary>
        ''' Each array entry is written as a CustomProperty element. IsNullable False means a
        ''' Nothing entry is written with no xsi:nil marker.
        ''' </summary>
        <XmlArrayItemAttribute("CustomProperty", IsNullable:=False)>
        Public Property CustomProperties As CustomPropertyType()
            Get
                Return Me.customPropertiesField
            End Get
            Set(value As CustomPropertyType())
                Me.customPropertiesField = value
            End Set
        End Property

        ''' <summary>
        ''' Builds the control for one column. The useProtoFlg and updateMD values pass through,
        ''' while deviceSize, fieldValueNumber and totalFieldCount take their defaults (Large, 0 and
        ''' 0). Because of those defaults, the Show Gallery test in InitialiseFldVal
        ''' (totalFieldCount = 1 or fieldValueNumber = 2) never passes through this entry point.
        ''' </summary>
        Friend Sub Initialise(columnDef As SchemaManagement.ColumnDefinition,
                        panelCtrl As GalvaVik.Designer.PanelControl,
                        pgDef As PageDefinition,
                        FldValPrototype As FieldValueControl,
                        ByRef fileCompanionList As ArrayList,
                        ByRef processedCandidates As ArrayList,
                        AppInfoOptionPath As String,
                        schemaMgr As GalvaVik.Designer.SchemaManagement.SchemaManager,
                        Optional useProtoFlg As Boolean = True,
                        Optional updateMD As Boolean = True)

            ' The name comes from the column's VB name, made unique on the page. updateMD is
            ' passed on to GetUniqueName.
            Me.Name = pgDef.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnDef.UniqueName), updateMD)
            ' The page-level option path is derived once here and given to InitialiseFldVal, which
            ' uses it for the quick-add button option.
            Dim AppInfoPageOptionPath As String = AppInfoSettings.Current.GetPageOptionPath(AppInfoOptionPath)

            InitialiseFldVal(columnDef,
                    panelCtrl,
                    FldValPrototype,
                    fileCompanionList,
                    processedCandidates,
                    AppInfoOptionPath,
                    AppInfoPageOptionPath,
                    schemaMgr,
                    useProtoFlg)

            ' This check must follow InitialiseFldVal, because only that call sets
            ' HasQuickAddButton and QuickAddButton. A control named "CustomerID" asks for
            ' "CustomerIDAddRecordLink", which GetUniqueName may still change.
            If Me.HasQuickAddButton Then
                Me.QuickAddButton.Name = pgDef.GetUniqueName(Me.Name & "AddRecordLink", True)
            End If
            ' HasImage is set inside InitialiseFldVal for Image columns on non-Add panels. The
            ' image field name is built from the column's unique name plus "Image".
            If Me.HasImage Then
                Me.ImageField = pgDef.GetUniqueName(BaseClasses.Data.BaseColumn.GetVbName(columnDef.UniqueName & "Image"), True)
            End If
        End Sub

        Public Sub New()
        End Sub

        Friend Sub New(name As String, tablename As String, fieldname As String)
            Me.Name = name
            Me.TableName = tablename
            Me.FieldName = fieldname
        End Sub

        ''' <summary>
        ''' Picks FieldValueStyle in two stages. First, the prototype decides between "Literal" and
        ''' "TextBox". Then a Select on that value refines it by column type, explicit foreign keys,
        ''' constraints and panel type. Along the way it may set RedirectURL, the quick-add button,
        ''' the file companion field and custom properties, and it finally resolves the "default"
        ''' alignment.
        ''' </summary>
        Friend Sub InitialiseFldVal(columnDef As SchemaManagement.ColumnDefinition,
                                panelCtrl As GalvaVik.Designer.PanelControl,
                                FldValPrototype As FieldValueControl,
                                ByRef fileCompanionList As ArrayList,
                                ByRef processedCandidates As ArrayList,
                                AppInfoOptionPath As String,
                                AppInfoPageOptionPath As String,
                                schemaMgr As GalvaVik.Designer.SchemaManagement.SchemaManager,
                                Optional useProtoFlg As Boolean = True,
                                Optional deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large,
                                Optional fieldValueNumber As Integer = Nothing,
                                Optional totalFieldCount As Integer = Nothing)

            Dim tableDef As SchemaManagement.XmlTableDefinition = columnDef.TableDef
            Me.FieldName = columnDef.UniqueName
            Me.FieldColumnType = columnDef.Type
            ' Only DeviceSizeEnum.Small counts as small. Every other size follows the large-device
            ' rules below.
            Dim isSmall As Boolean = False
            Select Case deviceSize
                Case Cdf.Constants.DeviceSizeEnum.Small
                    isSmall = True
            End Select
            ' Every control starts as "Literal", and only an "Editable" prototype moves it to
            ' "TextBox". That keeps the Select below down to exactly two cases.
            Me.FieldValueStyle = "Literal"

            ' PopupDisplay and FieldMaxLength come from any prototype, even when useProtoFlg is
            ' False.
            If Not IsNothing(FldValPrototype) Then
                Me.PopupDisplay = FldValPrototype.PopupDisplay
                Me.FieldMaxLength = FldValPrototype.FieldMaxLength
            End If

            If useProtoFlg AndAlso Not IsNothing(FldValPrototype) Then

                ' Both sides are upper-cased, so "editable" and "EDITABLE" also match.
                If BaseClasses.Utils.StringUtils.InvariantUCase(FldValPrototype.FieldValueStyle).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Editable")) Then
                    If isSmall Then
                        ' On small devices, a column that is optional and of type Image or Binary
                        ' stays "Literal". For example, an optional Binary column on a phone-sized
                        ' layout goes on to "FileDownload" rather than "FileUpload".
                        If columnDef.Required OrElse
                                Not (columnDef.Type.Equals("Image", StringComparison.InvariantCultureIgnoreCase) OrElse
                                    columnDef.Type.Equals("Binary", StringComparison.InvariantCultureIgnoreCase)) Then
                            Me.FieldValueStyle = "TextBox"
                        End If
                    Else
                        Me.FieldValueStyle = "TextBox"
                    End If
                End If
                Me.InsideItemTemplate = FldValPrototype.InsideItemTemplate
                Me.DefaultAlignment = FldValPrototype.DefaultAlignment
            End If

            Me.ParentName = panelCtrl.Name
            Me.TableName = tableDef.TableName

            If AppWizardUtils.isWideBodyField(columnDef) Then
                IsWideField = True
            End If

            ' At this point the style can only be "Literal" or "TextBox", so these two cases cover
            ' every path.
            Select Case Me.FieldValueStyle
                Case "Literal"
                    If columnDef.Type = "Image" Then
                        Me.FieldValueStyle = "Image"
                        ' An Image column listed as a file element becomes a download link. Its
                        ' companion field is looked up with the shared lists, and the claimed
                        ' companion and this column are recorded there for the calls that follow.
                        If ConfigurationOptions.Instance.IsValidFileColElement(columnDef.UniqueName, "File") Then
                            Me.FieldValueStyle = "FileDownload"
                            FileCompanionFldName = DesignerUI.PageDefinitionPopulator.GetFileCompanionField(tableDef.GetColumns, columnDef.UniqueName, fileCompanionList, processedCandidates, schemaMgr)
                            If Me.FileCompanionFldName.Trim() <> "" Then
                                fileCompanionList.Add(Me.FileCompanionFldName)
                                processedCandidates.Add(columnDef.UniqueName)
                            End If
                        End If
                        ' A gallery image with no explicit foreign key becomes a clickable image
                        ' when the LinkShowRecord option names a record page. The option is always
                        ' read for the Large size, while the URL is built for deviceSize.
                        If panelCtrl.PanelType.Equals("Show Gallery") AndAlso columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count = 0 Then
                            Dim valForLinkShowRecord As String = AppInfoSettings.Current.GetPageOptionValue("LinkShowRecord", AppInfoOptionPath, Cdf.Constants.DeviceSizeEnum.Large).ToString
                            If BaseClasses.Utils.StringUtils.InvariantUCase(valForLinkShowRecord).Equals("SHOW RECORD PAGE") Then
                                RedirectURL = DesignerUI.PageDefinitionPopulator.GetRedirectURL(tableDef.TableName, "Show", deviceSize, False, Nothing, Nothing, False, Nothing)
                            ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(valForLinkShowRecord).Equals("EDIT RECORD PAGE") Then
                                RedirectURL = DesignerUI.PageDefinitionPopulator.GetRedirectURL(tableDef.TableName, "Edit", deviceSize, False, Nothing, Nothing, False, Nothing)
                            End If
                            ' RedirectURL starts as "" and nothing earlier in this method sets it.
                            ' So an option value that matches neither page leaves the image as
                            ' plain "Image".
                            If RedirectURL <> "" Then
                                FieldValueStyle = "ImageButton"
                            End If
                        End If
                    ElseIf columnDef.Type.Equals("Binary", StringComparison.InvariantCultureIgnoreCase) Then
                        FieldValueStyle = "FileDownload"
                        FileCompanionFldName = DesignerUI.PageDefinitionPopulator.GetFileCompanionField(tableDef.GetColumns, columnDef.UniqueName, fileCompanionList, processedCandidates, schemaMgr)
                        If FileCompanionFldName.Trim() <> "" Then
                            fileCompanionList.Add(FileCompanionFldName)
                            processedCandidates.Add(columnDef.UniqueName)
                        End If
                    ElseIf columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 AndAlso Not panelCtrl.PanelType.Equals("Show Gallery") Then
                        Dim newValue As String = DesignerUI.PageDefinitionPopulator.ForeignKeyLinkTo(columnDef, panelCtrl.PanelType, schemaMgr, AppInfoOptionPath)
                        ' Spaces are removed before the upper-case compare, so "Show Record Page"
                        ' becomes "SHOWRECORDPAGE".
                        newValue = newValue.Replace(" ", "")
                        If BaseClasses.Utils.StringUtils.InvariantUCase(newValue).Equals("SHOWRECORDPAGE") Then
                            RedirectURL = DesignerUI.PageDefinitionPopulator.GetLinkButtonRedirectURL(columnDef, "Show", panelCtrl.Name, InsideItemTemplate, schemaMgr, panelCtrl.DeviceSizeEnum)
                        ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(newValue).Equals("EDITRECORDPAGE") Then
                            RedirectURL = DesignerUI.PageDefinitionPopulator.GetLinkButtonRedirectURL(columnDef, "Edit", panelCtrl.Name, InsideItemTemplate, schemaMgr, panelCtrl.DeviceSizeEnum)
                        End If
                        If RedirectURL <> "" Then
                            FieldValueStyle = "LinkButton"
                        End If
                    ElseIf panelCtrl.PanelType.Equals("Show Gallery") Then
                        'get the PK field from the tableDef of the column
                        'if the PK is missing, that is ok, we don't need to generate the link
                        If tableDef.GetPrimaryColumns.Count <= 0 Then
                            ' A gallery table without a primary key returns here. That also skips
                            ' the Add-panel formula and the alignment step at the end of this
                            ' method, so DefaultAlignment keeps its current value.
                            Exit Sub
                        End If

                        ' Only the second field value, or the only one when the panel has a single
                        ' field, gets a gallery link. With the zero defaults this test is False.
                        If totalFieldCount = 1 OrElse fieldValueNumber = 2 Then
                            If columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                                ' The foreign-key link is tried first. If it yields no URL, the
                                ' table's own Show or Edit page is used instead.
                                CreateLinkForGalleryPage(columnDef, schemaMgr, AppInfoOptionPath, panelCtrl, True)
                                If RedirectURL = "" Then
                                    CreateLinkForGalleryPage(columnDef, schemaMgr, AppInfoOptionPath, panelCtrl, False)
                                End If
                            Else
                                CreateLinkForGalleryPage(columnDef, schemaMgr, AppInfoOptionPath, panelCtrl, False)
                            End If

                        End If
                    End If
                Case "TextBox"
                    ' Editable foreign-key columns become a QuickSelector when AppWizardUtils
                    ' allows it for the panel's device size, and a DropDownList otherwise.
                    If columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                        If AppWizardUtils.ShouldGenerateQuickSelector(columnDef, panelCtrl.DeviceSizeEnum, schemaMgr) Then
                            Me.FieldValueStyle = "QuickSelector"
                        Else
                            Me.FieldValueStyle = "DropDownList"
                        End If

                        Dim AddButtonOption As Boolean = False
                        ' A QuickSelector never gets a quick-add button. Only the DropDownList
                        ' path reads the page option.
                        If FieldValueStyle = "QuickSelector" Then
                        Else
                            AddButtonOption = DesignerUI.PageDefinitionPopulator.GetQuickAddButtonOption(AppInfoPageOptionPath, deviceSize)
                        End If

                        If AddButtonOption Then
                            If (DesignerUI.PageDefinitionPopulator.HasAddButtonForDropDown(tableDef, columnDef.UniqueName, schemaMgr)) Then
                                ' The button does not trigger validation, and it redirects with
                                ' the panel's name as consumer. Its URL is filled in below.
                                Dim btnCtrl = New ButtonControl With {.CausesValidation = False, .ImageURL = "../Images/iconNewFlat.gif", .CommandName = "Redirect", .Consumers = panelCtrl.Name}
                                ' The application's original version decides the page. Below
                                ' 10.0.0 it uses the "QuickAdd" page and otherwise
                                ' "QuickAddModern", both for the foreign-key table.
                                If AppInfoSettings.Current.GetOriginalVersionAsVersion < New Version(10, 0, 0) Then
                                    btnCtrl.RedirectURL = DesignerUI.PageDefinitionPopulator.GetRedirectURL(columnDef.ForeignKeyTable, "QuickAdd", panelCtrl.DeviceSizeEnum, True, Nothing, Nothing, False, Nothing)
                                Else
                                    btnCtrl.RedirectURL = DesignerUI.PageDefinitionPopulator.GetRedirectURL(columnDef.ForeignKeyTable, "QuickAddModern", panelCtrl.DeviceSizeEnum, True, Nothing, Nothing, False, Nothing)
                                End If
                                btnCtrl.ToolTip = "Btn:Add"

                                ' The button is attached only when a non-blank URL came back.
                                ' Otherwise HasQuickAddButton stays False and Initialise leaves
                                ' the button alone.
                                If btnCtrl.RedirectURL.Trim() <> "" Then
                                    Me.QuickAddButton = btnCtrl
                                    Me.HasQuickAddButton = True
                                    ' ControlToUpdate is set to this control's own Name, which
                                    ' Initialise has already assigned before calling this method.
                                    ControlToUpdate = Name
                                    If AppInfoSettings.Current.GetOriginalVersionAsVersion < New Version(10, 0, 0) Then
                                        ' Below 10.0.0, the quick-add button is also marked with a
                                        ' "ModernPopup" custom property set to "False".
                                        Me.CreateOrUpdateCustomProperty("ModernPopup", "False")
                                    End If
                                End If
                            End If
                        End If
                    ElseIf columnDef.Type.Equals("Binary", StringComparison.InvariantCultureIgnoreCase) Then
                        ' An editable Binary column becomes an upload box and claims a file
                        ' companion field in the same way as the display case.
                        Me.FieldValueStyle = "FileUpload"
                        FileCompanionFldName = DesignerUI.PageDefinitionPopulator.GetFileCompanionField(tableDef.GetColumns, columnDef.UniqueName, fileCompanionList, processedCandidates, schemaMgr)
                        If FileCompanionFldName.Trim() <> "" Then
                            fileCompanionList.Add(FileCompanionFldName)
                            processedCandidates.Add(columnDef.UniqueName)
                        End If
                    ElseIf (columnDef.Type = "USA State" OrElse columnDef.Type = "Country") Then
                        Me.FieldValueStyle = "DropDownList"
                    ElseIf (columnDef.Type = "Image") Then
                        Dim hasFileCompanionField As Boolean = False
                        Me.FieldValueStyle = "FileUpload"
                        ' An image preview field is requested only outside Add panels, and only
                        ' when the column is not a file element.
                        If Not panelCtrl.PanelType.StartsWith("Add") AndAlso Not ConfigurationOptions.Instance.IsValidFileColElement(columnDef.UniqueName, "File") Then
                            hasImageField = True
                        End If
                        If (ConfigurationOptions.Instance.IsValidFileColElement(columnDef.UniqueName, "File")) Then
                            FileCompanionFldName = DesignerUI.PageDefinitionPopulator.GetFileCompanionField(tableDef.GetColumns, columnDef.UniqueName, fileCompanionList, processedCandidates, schemaMgr)
                            If (FileCompanionFldName.Trim() <> "") Then
                                fileCompanionList.Add(FileCompanionFldName)
                                processedCandidates.Add(columnDef.UniqueName)
                                hasFileCompanionField = True
                            End If
                        End If
                        ' Small Edit panels show the image rather than an upload box. With a
                        ' companion field, a download link is used instead, and the preview flag
                        ' set above is cleared again.
                        If panelCtrl.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Small AndAlso panelCtrl.PanelType.StartsWith("Edit") Then
                            If hasFileCompanionField Then
                                FieldValueStyle = "FileDownload"
                            Else
                                ' we want the image shown as Image and not as an upload box
                                FieldValueStyle = "Image"
                                hasImageField = False
                            End If
                        End If
                    ElseIf columnDef.ComputedInDataBase OrElse columnDef.ReadOnlyColumn Then
                        Me.FieldValueStyle = "Literal"
                    ElseIf (columnDef.Type = "Boolean") Then
                        Me.FieldValueStyle = "CheckBox"
                        ' A Boolean column with a non-empty constraint becomes a drop-down list
                        ' instead of a check box.
                        If Not IsNothing(columnDef.Constraint) AndAlso columnDef.Constraint <> String.Empty Then
                            Me.FieldValueStyle = "DropDownList"
                        End If
                    ElseIf Not IsNothing(columnDef.Constraint) AndAlso columnDef.Constraint <> String.Empty Then
                        Me.FieldValueStyle = "DropDownList"
                    End If
            End Select

            ' Only these four exact panel type names reach the new-record formula below. Every
            ' other panel type jumps past it.
            If panelCtrl.PanelType <> "Add One Record" AndAlso
               panelCtrl.PanelType <> "Add Record" AndAlso
               panelCtrl.PanelType <> "Add Record - detail table below" AndAlso
               panelCtrl.PanelType <> "Add Record - detail table on side" Then
                GoTo postAdd
            End If

            If columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                ' Every explicit foreign key writes the same property name, so the property is
                ' overwritten each time and a single entry remains. For a column code name
                ' "CustomerID" the value is URL("CustomerID").
                For Each fk As SchemaManagement.ForeignKey In columnDef.GetInUsedFKs(schemaMgr, False, SchemaManagement.ForeignKey.ForeignKeyType.Explicit)
                    Dim columnCodeName = ApplicationFunctions.GetColumnCodeName(tableDef.TableName, FieldName, tableDef.Connection)
                    CreateOrUpdateCustomProperty("InternalUse:NewRecordFormula", "URL(""" & columnCodeName & """)")
                Next
            End If
postAdd:

            ' Only the "default" marker is replaced, so an alignment taken from a prototype is
            ' kept. Literal text uses the column's justification in lower case, and every other
            ' style is set to "left".
            If BaseClasses.Utils.StringUtils.InvariantUCase(DefaultAlignment).Equals(BaseClasses.Utils.StringUtils.InvariantUCase("Default")) Then
                If FieldValueStyle = "Literal" Then
                    DefaultAlignment = BaseClasses.Utils.StringUtils.InvariantLCase(AppWizardUtils.GetJustification(tableDef, columnDef.UniqueName, schemaMgr).ToString())
                Else
                    DefaultAlignment = "left"
                End If
            End If

        End Sub

        ''' <summary>
        ''' Sets RedirectURL for a gallery field, and switches the style to "LinkButton" when a URL
        ''' results. With linkForForeignKey True, the link follows the column's foreign-key link
        ''' setting. Otherwise it points at the column's own table page chosen by the LinkShowRecord
        ''' option, which is always read for the Large size.
        ''' </summary>
        Friend Sub CreateLinkForGalleryPage(columnDef As SchemaManagement.ColumnDefinition, schemaMgr As GalvaVik.Designer.SchemaManagement.SchemaManager,
                                            AppInfoOptionPath As String, panelCtrl As GalvaVik.Designer.PanelControl,
                                            linkForForeignKey As Boolean, Optional deviceSize As Cdf.Constants.DeviceSizeEnum = Cdf.Constants.DeviceSizeEnum.Large)
            If linkForForeignKey Then
                ' The panel's link setting is normalized without spaces and compared in upper
                ' case, the same way as in the non-gallery foreign-key branch of InitialiseFldVal.
                Dim newValue As String = DesignerUI.PageDefinitionPopulator.ForeignKeyLinkTo(columnDef, panelCtrl.PanelType, schemaMgr, AppInfoOptionPath)
                newValue = newValue.Replace(" ", "")
                If BaseClasses.Utils.StringUtils.InvariantUCase(newValue).Equals("SHOWRECORDPAGE") Then
                    RedirectURL = DesignerUI.PageDefinitionPopulator.GetLinkButtonRedirectURL(columnDef, "Show", panelCtrl.Name, InsideItemTemplate, schemaMgr, panelCtrl.DeviceSizeEnum)
                ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(newValue).Equals("EDITRECORDPAGE") Then
                    RedirectURL = DesignerUI.PageDefinitionPopulator.GetLinkButtonRedirectURL(columnDef, "Edit", panelCtrl.Name, InsideItemTemplate, schemaMgr, panelCtrl.DeviceSizeEnum)
                End If
                ' RedirectURL is not cleared first. If neither value matches, it keeps whatever it
                ' already held, and this test uses that value.
                If RedirectURL <> "" Then
                    FieldValueStyle = "LinkButton"
                End If
            Else
                Dim valForLinkShowRecord As String = AppInfoSettings.Current.GetPageOptionValue("LinkShowRecord", AppInfoOptionPath, Cdf.Constants.DeviceSizeEnum.Large).ToString
                If BaseClasses.Utils.StringUtils.InvariantUCase(valForLinkShowRecord).Equals("SHOW RECORD PAGE") Then
                    ' deviceSize defaults to Large, and InitialiseFldVal does not pass it, so
                    ' links from that path are built for Large.
                    RedirectURL = DesignerUI.PageDefinitionPopulator.GetRedirectURL(columnDef.TableDef.TableName, "Show", deviceSize, False, Nothing, Nothing, False, Nothing)
                ElseIf BaseClasses.Utils.StringUtils.InvariantUCase(valForLinkShowRecord).Equals("EDIT RECORD PAGE") Then
                    RedirectURL = DesignerUI.PageDefinitionPopulator.GetRedirectURL(columnDef.TableDef.TableName, "Edit", deviceSize, False, Nothing, Nothing, False, Nothing)
                End If
                If RedirectURL <> "" Then
                    FieldValueStyle = "LinkButton"
                End If
            End If

        End Sub

        ''' <summary>
        ''' Keeps custom property names unique. The first entry whose name matches under
        ''' InvariantEquals gets the new value; otherwise an entry is appended. A Nothing array
        ''' becomes a one-element array.
        ''' </summary>
        Friend Sub CreateOrUpdateCustomProperty(name As String, value As String)
            If Me.CustomProperties Is Nothing Then
                ReDim Me.CustomProperties(0)
                Me.CustomProperties(0) = New CustomPropertyType
                Me.CustomProperties(0).Name = name
                Me.CustomProperties(0).Value = value
            Else
                Dim CheckCustom As CustomPropertyType
                ' The method returns on the first match, so if duplicates were somehow present,
                ' only the earliest one would be updated.
                For Each CheckCustom In Me.CustomProperties
                    If BaseClasses.Utils.StringUtils.InvariantEquals(name, CheckCustom.Name, True) Then
                        CheckCustom.Value = value
                        Return
                    End If
                Next
                ' The new upper bound equals the old length, which grows the array by exactly one.
                ' Two entries become three, and the new entry goes at index 2.
                ReDim Preserve Me.CustomProperties(Me.CustomProperties.Length)
                Me.CustomProperties(Me.CustomProperties.Length - 1) = New CustomPropertyType
                Me.CustomProperties(Me.CustomProperties.Length - 1).Name = name
                Me.CustomProperties(Me.CustomProperties.Length - 1).Value = value
            End If
        End Sub

        ''' <summary>
        ''' Copies alignment, column type, field name, style, index, item-template flag, redirect
        ''' URL, name, parent, table, popup display and max length from another instance. A Nothing
        ''' source changes nothing. String values that are Nothing are skipped, so the target keeps
        ''' its own. Quick-add, image, wide-field, file companion and custom property settings are
        ''' not copied.
        ''' </summary>
        Friend Sub Initialise(fctrl As FieldValueControl)

            If IsNothing(fctrl) Then
                Exit Sub
            End If

            Dim strVal As String = Nothing
            Dim intVal As Integer = Nothing
            Dim boolVal As Boolean = Nothing

            strVal = fctrl.DefaultAlignment
            If Not IsNothing(strVal) Then
                Me.DefaultAlignment = strVal
            End If

            strVal = fctrl.FieldColumnType
            If Not IsNothing(strVal) Then
                Me.FieldColumnType = strVal
            End If

            strVal = fctrl.FieldName
            If Not IsNothing(strVal) Then
                Me.FieldName = strVal
            End If

            strVal = fctrl.FieldValueStyle
            If Not IsNothing(strVal) Then
                Me.FieldValueStyle = strVal
            End If

            intVal = fctrl.Index
            ' Index and InsideItemTemplate are value types, so IsNothing on them is False and they
            ' are always copied.
            If Not IsNothing(intVal) Then
                Me.Index = intVal
            End If

            boolVal = fctrl.InsideItemTemplate
            If Not IsNothing(boolVal) Then
                Me.InsideItemTemplate = boolVal
            End If

            strVal = fctrl.RedirectURL
            If Not IsNothing(strVal) Then
                Me.RedirectURL = strVal
            End If

            strVal = fctrl.Name
            If Not IsNothing(strVal) Then
                Me.Name = strVal
            End If

            strVal = fctrl.ParentName
            If Not IsNothing(strVal) Then
                Me.ParentName = strVal
            End If

            strVal = fctrl.TableName
            If Not IsNothing(strVal) Then
                Me.TableName = strVal
            End If

            strVal = fctrl.PopupDisplay
            If Not IsNothing(strVal) Then
                Me.PopupDisplay = strVal
            End If

            strVal = fctrl.FieldMaxLength
            If Not IsNothing(strVal) Then
                Me.FieldMaxLength = strVal
            End If

        End Sub

    End Class

End Namespace
