' Supplies the modal property-grid editor for the block editor's property sheet, plus the
' surrogate objects (TableStatistic, PushButton, Aspx_RecaptchaControl, Record, SearchFilter,
' TabContainer) that the sheet shows for selected controls. Each surrogate holds a
' ComponentAttributeGroup and reads its display text from it. Every property tagged with
' PropertyUITypeEditor has an empty setter, so the grid never changes it directly. Clicking one
' calls EditValue, which routes on the property's DisplayName to a BlockEditor dialog opened at a
' chosen tab, and that dialog writes into the editor's CompDef. The quick selector path is the
' exception: a file dialog's FileOk handler writes a RedirectURL passthrough attribute and
' refreshes the grid.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.IO
Imports System.ComponentModel.Design
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.Designer
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.Designer.Cdf


Namespace DesignerUI.Controls
    ''' <summary>
    ''' A single editor type serves many properties, so the routing in EditValue depends on the
    ''' DisplayName strings declared on the surrogate classes below; renaming a DisplayName there
    ''' without updating the matching Case here leaves that property with no dialog.
    ''' </summary>
    Public Class PropertyUITypeEditor
        Inherits UITypeEditor

#Region " Quick selector  "

        ''' <summary>
        ''' Created on first use and then reused, so the filter and the FileOk handler are attached
        ''' only once however many times the quick selector is opened.
        ''' </summary>
        Dim _QSPathDialog As OpenFileDialog

        ''' <summary>
        ''' Starts the file dialog in folderName if that folder exists, otherwise in its parent if
        ''' the parent exists, otherwise wherever the dialog last was. The dialog's result is not
        ''' read here; the chosen file is applied only inside ValidateQuickSelectorPath.
        ''' </summary>
        Friend Sub OpenQuickSelectorDialog(ByVal folderName As String)
            If (_QSPathDialog Is Nothing) Then
                _QSPathDialog = New OpenFileDialog()
                _QSPathDialog.Filter = "aspx files (*.aspx)|*.aspx"
                ' Attached only when the dialog is created, because a second AddHandler on the
                ' cached dialog would run the validation and the attribute write twice per
                ' selection.
                AddHandler _QSPathDialog.FileOk, AddressOf ValidateQuickSelectorPath

            End If

            Dim directoryInfo As New DirectoryInfo(folderName)
            If directoryInfo.Exists Then
                _QSPathDialog.InitialDirectory = directoryInfo.FullName
            Else
                If directoryInfo.Parent.Exists Then
                    _QSPathDialog.InitialDirectory = directoryInfo.Parent.FullName
                End If
            End If
            ' Clears any previous choice so the dialog does not open with the last selected page
            ' already filled in.
            _QSPathDialog.FileName = ""

            _QSPathDialog.ShowDialog()
        End Sub


        ''' <summary>
        ''' FileOk handler for the quick selector dialog. It accepts only a page somewhere below the
        ''' application directory, stores it as a relative RedirectURL on the selected control, and
        ''' refreshes the grid; for any other path it sets Cancel, which keeps the dialog open so
        ''' the user can choose again.
        ''' </summary>
        Public Sub ValidateQuickSelectorPath(ByVal sender As Object, ByVal args As CancelEventArgs)
            Dim qsDialog As OpenFileDialog = CType(sender, OpenFileDialog)

            ' Compares case-insensitively and requires the trailing backslash, so a file in a
            ' sibling folder whose name merely begins with the application directory's name (for
            ' example "C:\Site2\" when the directory is "C:\Site") is rejected.
            If qsDialog.FileName.ToLower.Contains(SharedUtils.GetApplicationDirectory.ToLower + "\") Then
                Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
                Dim controlName As String = editor.PropertySheet.SelectedControlName
                ' Looks up the component attributes of the control currently selected in the
                ' property sheet, which is the control the dialog was opened for.
                Dim comp As ComponentAttributeGroup = editor.CompDef.GetCompositor(controlName, False)
                ' Turns the absolute path into a relative URL. The directory is passed through
                ' Regex.Escape because its backslashes and dots would otherwise act as regex
                ' syntax. Example: directory "C:\Site" and file "c:\site\QS\Pick.aspx" give
                ' "..\QS\Pick.aspx", then "../QS/Pick.aspx". EditValue later reverses this form
                ' when it rebuilds the starting folder.
                comp.CreateOrUpdatePassthroughAttribute("RedirectURL", System.Text.RegularExpressions.Regex.Replace(qsDialog.FileName, System.Text.RegularExpressions.Regex.Escape(SharedUtils.GetApplicationDirectory()), "..", System.Text.RegularExpressions.RegexOptions.IgnoreCase).Replace("\", "/"))
                ' Redraws the grid from CompDef so the new RedirectURL is visible at once.
                editor.PropertySheet.RefreshPropertyGrid(editor.PropertySheet.SelectedTag, editor.CompDef)
            Else
                args.Cancel = True
                MessageBox.Show("Please select a page within " + SharedUtils.GetApplicationDirectory() + ".", "Error", MessageBoxButtons.OK)
            End If
        End Sub


#End Region
        ''' <summary>
        ''' Get the edit style of the UI Editor
        ''' </summary>
        ''' <param name="context"></param>
        ''' <returns>modal.</returns>
        Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
            'to display a modal dialog box.
            Return UITypeEditorEditStyle.Modal
        End Function

        ''' <summary>
        ''' EditValue: Opens the dialog that edits the selected property.
        ''' </summary>
        ''' <param name="context">The ITypeDescriptorContext interface of the UITypeEditor object assigned to the Editor property of the CategoryAttribute object. You can look up any additional context information this object provides your editor.</param>
        ''' <param name="provider">An IServiceProvider interface that UITypeEditor objects can use to request services. Use this interface to invoke methods that provide UI editing services to your UITypeEditor object. For example, use the GetService method to request an IWindowsFormsEditorService to handle UI display for the editor.</param>
        ''' <param name="value">The value of the object being edited that Windows Forms obtains from the GetValue method of PropertyDescriptor. This value is null if no value is currently assigned.</param>
        ''' <returns> new value to be set back to object.</returns>
        Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As System.IServiceProvider, ByVal value As Object) As Object
            ' On a proforma page no dialog is opened; the page's own
            ' VersionConflictPageRecreateContinue handling runs instead and the value is returned
            ' unchanged.
            If MainForm.Instance.CurrentDesignAndPreviewPage.IsCurrentPageProforma Then
                MainForm.Instance.CurrentDesignAndPreviewPage.VersionConflictPageRecreateContinue()
                Return value
            End If
            ' Every branch below returns the incoming value unchanged. The real edit is stored in
            ' CompDef by the dialog that is opened, not through this return value.
            Dim editor As BlockEditor = MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor
            Dim controlName As String = editor.PropertySheet.SelectedControlName
            ' The page itself is selected under the name "PAGE". Only three of its properties open
            ' a dialog, all with an empty control name. "Page type" and "Display" pass True as the
            ' third argument; "Security" passes False.
            If controlName = "PAGE" Then
                Dim propertyName As String = context.PropertyDescriptor.DisplayName
                Select Case propertyName
                    Case "Page type"
                        editor.ShowPagePropertyDialog("", BindingWizard.StartingTab.ControlType, True, BindingWizard.BindingMode.SuperBasic, 650)
                    Case "Display"
                        editor.ShowPagePropertyDialog("", BindingWizard.StartingTab.Styles, True, BindingWizard.BindingMode.SuperBasic, 650)
                    Case "Security"
                        editor.ShowPagePropertyDialog("", BindingWizard.StartingTab.Security, False, BindingWizard.BindingMode.SuperBasic, 650)
                End Select
                ' Returns here so a page property can never fall through into the control cases
                ' below, which would look up "PAGE" as a control.
                Return value
            End If

            ' From here on the selected item is a named control, and its DisplayName picks both
            ' the dialog and the tab it opens on.
            Dim comp As ComponentAttributeGroup
            Dim propertyName2 As String = context.PropertyDescriptor.DisplayName
            Select Case propertyName2
                Case "Quick Selector file name"
                    comp = editor.CompDef.GetCompositor(controlName, False)

                    Dim tableDef As XmlTableDefinition = Nothing
                    Dim colDef As ColumnDefinition = Nothing
                    ' Fills tableDef and colDef by reference from the control's index field
                    ' settings and the shared schema manager.
                    QueryWizardFieldStep.GetSelectedTableDefAndColDef(tableDef, colDef, comp, Common.SchemaMgr)

                    If (tableDef Is Nothing OrElse colDef Is Nothing) Then
                        ' Without an index field no default quick selector path can be derived, so
                        ' the edit is stopped with a message-bearing exception instead of opening
                        ' the dialog.
                        Throw New Exception("Please specify Index Field in the property window.")
                    End If

                    ' An existing RedirectURL takes priority. Only when it is empty is a default
                    ' path derived from the table's unique name.
                    Dim redirectURL As String = comp.GetPropertyString("RedirectURL", True, "")
                    If redirectURL = "" Then
                        redirectURL = TableNamingManager.GetQSPathFromTableUniqueName(tableDef.TableName)
                    End If
                    ' Strips the leading "../" and the file name to get the folder. Example:
                    ' "../QS/Customers/Select.aspx" has its first "/" at 2 and its last at 15, so
                    ' Substring(3, 12) gives "QS/Customers", which is appended to the application
                    ' directory. Math.Max keeps the length from going negative when the last "/"
                    ' lies before index 3.
                    Dim qsPath As String = SharedUtils.GetApplicationDirectory() + "\" + redirectURL.Substring(redirectURL.IndexOf("/") + 1, Math.Max(0, redirectURL.LastIndexOf("/") - 3))
                    OpenQuickSelectorDialog(qsPath)
                Case "Control type"
                    ' Filter, label and date-filter controls open on the Styles tab rather than
                    ' ControlType.
                    If editor.PropertySheet.SelectedObject.GetType() Is GetType(FieldLabel_Label) _
                     OrElse editor.PropertySheet.SelectedObject.GetType() Is GetType(FieldLabel_Literal) _
                     OrElse editor.PropertySheet.SelectedObject.GetType() Is GetType(FieldLabel_FieldSort) _
                     OrElse editor.PropertySheet.SelectedObject.GetType() Is GetType(FieldFilter_DropDownList) _
                     OrElse editor.PropertySheet.SelectedObject.GetType() Is GetType(FieldFilter_ListBox) _
                     OrElse editor.PropertySheet.SelectedObject.GetType() Is GetType(FieldFilter_TextBox) _
                     OrElse editor.PropertySheet.SelectedObject.GetType() Is GetType(FieldFilter_QuickSelector) _
                     OrElse editor.PropertySheet.SelectedObject.GetType() Is GetType(DateFilter_TextBox) Then
                        editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Styles, False, BindingWizard.BindingMode.SuperBasic, 300)
                    ElseIf editor.PropertySheet.SelectedObject.GetType() Is GetType(Selection_CheckBox) _
                        OrElse editor.PropertySheet.SelectedObject.GetType() Is GetType(Selection_DropDownList) Then
                        editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Styles, False, BindingWizard.BindingMode.SuperBasic, 300)
                    Else
                        editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.ControlType, False, BindingWizard.BindingMode.SuperBasic, 300)
                    End If

                Case "Button actions"
                    ' Matches on the runtime type name, so any class whose name starts with
                    ' "FieldValue_" opens Styles; all others, PushButton among them, open the
                    ' Bindings tab.
                    If editor.PropertySheet.SelectedObject.GetType().Name.StartsWith("FieldValue_") Then
                        editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Styles, False, BindingWizard.BindingMode.SuperBasic, 650)
                    Else

                        editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Bindings, False, BindingWizard.BindingMode.SuperBasic, 650)
                    End If
                Case "Initial value"
                    editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Initialize, False, BindingWizard.BindingMode.SuperBasic, 650)
                Case "Custom properties"
                    editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Properties, False, BindingWizard.BindingMode.SuperBasic, 650)
                ' These four display names share a dialog. TableStatistic is the one type sent to
                ' Styles instead of Bindings.
                Case "Database field", "Field to filter", "Search fields", "Scope"
                    If editor.PropertySheet.SelectedObject.GetType() Is GetType(TableStatistic) Then
                        editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Styles, False, BindingWizard.BindingMode.SuperBasic, 650)
                    Else
                        editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Bindings, False, BindingWizard.BindingMode.SuperBasic, 650)
                    End If
                Case "Security"
                    editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Security, False, BindingWizard.BindingMode.SuperBasic, 650)
                ' These names carry no type check and always open the Styles tab.
                Case "Editor type", "File name field", "ASCX file path", "Permitted values", "Display format"
                    editor.ShowPagePropertyDialog(controlName, BindingWizard.StartingTab.Styles, False, BindingWizard.BindingMode.SuperBasic, 650)
                Case "SQL query"
                    ' Called on the BlockEditor type rather than on the current editor instance;
                    ' it opens the query wizard at the step named "QueryStep". Record's "SQL
                    ' query" property leads here.
                    BlockEditor.ShowQueryWizardDialog(controlName, "QueryStep")
                Case "Index field"
                    ' Opens the field chooser, where the index field that the quick selector case
                    ' requires can be set.
                    editor.ShowFieldDialog(controlName)
            End Select
            Return value
        End Function
    End Class

    ''' <summary>
    ''' Grid surrogate for a statistic control. Its display properties read from comp, and its
    ''' editable ones hand off to PropertyUITypeEditor, which routes "Database field" to the Styles
    ''' tab for this type.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class TableStatistic
        Inherits System.Web.UI.WebControls.Label

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Source of every computed value this object shows in the grid. It is set once by the
        ''' constructor and never replaced.
        ''' </summary>
        Private comp As ComponentAttributeGroup

#Region "Properties ut hidden from PropertySheet"


        ''' <summary>
        ''' Fixed text. Because it equals the DefaultValue, the grid treats it as unchanged and does
        ''' not show it in bold.
        ''' </summary>
        <DisplayName("Control type")> _
        <Category("[Application generation]")> _
        <Description("The type of control to display.")> _
        <DefaultValue("TableStatistic")> _
        Public ReadOnly Property [ControlType]() As Object
            Get
                Return "TableStatistic"
            End Get
        End Property

        <Description("A semi-colon (';') separated list of permitted security role names.")> _
        <Category("[Application generation]")> _
        <DisplayName("Security")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [Security]() As Object
            Get
                ' Text comes from PropertyGridUtils.GetSecurityText for this component. The empty
                ' setter means changes are made only through the "Security" dialog.
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        <DisplayName("Custom properties")> _
        <Category("[Application generation]")> _
        <Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [CustomAttributes]() As Object
            Get
                ' Always shows as empty. Clicking it opens the Properties tab through EditValue,
                ' where the actual values are edited.
                Return ""
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

#End Region
        <DisplayName("Database field")> _
        <Category("[Application generation]")> _
        <Description("Specifies the database field for which the calculation is performed.")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [TableField]() As Object
            Get
                ' Shows the table and the "QueryParameters" value of the component as one display
                ' string; editing goes through the Styles dialog for this type.
                Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.GetPropertyString("QueryParameters", True, ""))
            End Get
            Set(ByVal value As Object)

            End Set
        End Property

        ''' <summary>
        ''' Plain auto-property kept only on this object and never written to comp here. The
        ''' converter supplies the list of statistics offered in the grid.
        ''' </summary>
        <DisplayName("Query function")> _
        <Category("[Application generation]")> _
        <Description("The statistic to calculate.")> _
        <TypeConverter(GetType(TableStatisticQueryFunctionConverter))> _
        Public Property [QueryFunction]() As Object = ""

    End Class


    ''' <summary>
    ''' Grid surrogate for a push button. Its "Button actions" entry summarises how many actions are
    ''' configured, and clicking it opens the Bindings tab because the type name does not start with
    ''' "FieldValue_".
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class PushButton
        Inherits System.Web.UI.WebControls.Button

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        Private comp As ComponentAttributeGroup
        ''' <summary>
        ''' Holds whatever the grid last set. It starts as "", which the getter reports as "False".
        ''' </summary>
        Private _PostBack As Object = ""


#Region "Properties ut hidden from PropertySheet"


        <DisplayName("Control type")> _
        <Category("[Application generation]")> _
        <Description("The type of control to display.")> _
        <DefaultValue("PushButton")> _
        Public ReadOnly Property [ControlType]() As Object
            Get
                Return "PushButton"
            End Get
        End Property

        <Description("A semi-colon (';') separated list of permitted security role names.")> _
        <Category("[Application generation]")> _
        <DisplayName("Security")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [Security]() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        <Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <Category("[Application generation]")> _
        <DisplayName("Custom properties")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [CustomAttributes]() As Object
            Get
                Return ""
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

#End Region

        <DisplayName("Button actions")> _
        <Description("The particular commands to execute upon button click.")> _
        <Category("[Application generation]")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [ButtonAction]() As Object
            Get
                ' Counting starts at 1, so one action is always reported.
                Dim totalActionNumber As Integer = 1
                ' With no passthrough list the summary is "1 selected".
                If comp.PassthroughList IsNot Nothing Then
                    For Each key As String In comp.PassthroughList.Keys
                        ' Counts one extra action per passthrough key that starts with "SendEmail"
                        ' and ends with "To", case-insensitively. Example: keys SendEmail1To,
                        ' SendEmail2To and SendEmail1Subject give 1 + 2 = "3 selected".
                        If key.StartsWith("SendEmail", System.StringComparison.InvariantCultureIgnoreCase) AndAlso key.EndsWith("To", StringComparison.InvariantCultureIgnoreCase) Then
                            totalActionNumber += 1
                        End If
                    Next
                End If
                Return totalActionNumber.ToString + " selected"
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Shown with a boolean drop-down. The value is stored only in _PostBack and not in comp.
        ''' </summary>
        <DisplayName("Postback")> _
        <Description("Specifies whether certain controls inside an Ajax-enabled update panel trigger a traditional post back.")> _
        <Category("[Application generation]")> _
        <DefaultValue("True")> _
        <TypeConverter(GetType(BooleanConverter))> _
        Public Property [PostBack]() As Object
            Get
                ' An unset value ("") is shown as "False". Any value the grid has set, including
                ' "True", is returned as it stands.
                If _PostBack.ToString() = "" Then
                    Return "False"
                End If
                Return _PostBack
            End Get
            Set(ByVal value As Object)
                _PostBack = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Grid surrogate for the captcha control. It exposes only its fixed control type; the stored
    ''' comp is not read by any property here.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Aspx_RecaptchaControl
        Inherits Recaptcha.RecaptchaControl

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        Private comp As ComponentAttributeGroup


#Region "Properties ut hidden from PropertySheet"


        <DisplayName("Control type")> _
        <Category("[Application generation]")> _
        <Description("The type of control to display.")> _
        <DefaultValue("Captcha")> _
        Public ReadOnly Property [ControlType]() As Object
            Get
                Return "Captcha"
            End Get
        End Property

#End Region

    End Class

    ''' <summary>
    ''' Grid surrogate for a record panel. Unlike the other surrogates it derives from no web
    ''' control, so the grid shows only the properties declared here.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Record
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        Private comp As ComponentAttributeGroup


#Region "Properties ut hidden from PropertySheet"

        ''' <summary>
        ''' Backing fields for ID, EnterKeyCaptureToButton and URL. They start empty and are changed
        ''' only through the grid, never written to comp.
        ''' </summary>
        Private _Name As String = ""
        Private _EnterKeyCaptureToButton As String = ""
        Private _URL As String = ""


        <DisplayName("Control type")> _
        <Category("[Application generation]")> _
        <Description("The type of control to display.")> _
        <DefaultValue("Record")> _
        Public ReadOnly Property [ControlType]() As Object
            Get
                Return "Record"
            End Get
        End Property

        <Description("A semi-colon (';') separated list of permitted security role names.")> _
        <Category("[Application generation]")> _
        <DisplayName("Security")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [Security]() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        <DisplayName("Custom properties")> _
        <Category("[Application generation]")> _
        <Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [CustomAttributes]() As Object
            Get
                Return ""
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        <Category("[Application generation]")> _
        <DisplayName("Data source table")> _
        <Description("Data Source Table")> _
        Public ReadOnly Property [Table]() As Object
            Get
                ' Converts the component's table name to its unique name first, then formats that
                ' unique name as the database-and-table text shown in the grid.
                Return TableNamingManager.GetDatabaseAndTableDisplayText(TableNamingManager.GetTableUniqueName(comp.TableName))
            End Get
        End Property

        <DisplayName("SQL query")> _
        <Category("[Application generation]")> _
        <Description("The SQL query used to generate the panel’s displayed results.")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [WhereClause]() As Object
            Get
                ' Shows a fixed placeholder instead of the real query. Clicking it opens the query
                ' wizard through the "SQL query" case of EditValue.
                Return "SELECT ..."
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Named "(ID)" so it sorts first, in the same way the grid shows the ID of ordinary
        ''' controls.
        ''' </summary>
        <DisplayName("(ID)")> _
        <Description("Programmatic name of the control.")> _
        Public Property [ID]() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        <Category("[Application generation]")> _
        <Description("ID of the button to execute when the ‘Enter’ key is pressed.")> _
        <DisplayName("Enter key button ID")> _
        Public Property [EnterKeyCaptureToButton]() As String
            Get
                Return _EnterKeyCaptureToButton
            End Get
            Set(ByVal value As String)
                _EnterKeyCaptureToButton = value
            End Set
        End Property


        <Category("[Application generation]")> _
        <Description("The name of the primary key parameter passed in the URL and used to fetch a record for display.")> _
        <DisplayName("URL")> _
        Public Property [URL]() As String
            Get
                Return _URL
            End Get
            Set(ByVal value As String)
                _URL = value
            End Set
        End Property


#End Region

    End Class

    ''' <summary>
    ''' Grid surrogate for a search box. Most of its settings are plain properties kept on this
    ''' object. Only "Search fields" is read from comp, and clicking it opens the Bindings tab.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class SearchFilter
        Inherits System.Web.UI.WebControls.TextBox

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        Private comp As ComponentAttributeGroup
        ''' <summary>
        ''' Backing store for AutoTypeAheadDisplayFoundText, starting empty.
        ''' </summary>
        Private _AutoTypeAheadDescFoundText As String = ""


#Region "Properties ut hidden from PropertySheet"


        <DisplayName("Control type")> _
        <Category("[Application generation]")> _
        <Description("The type of control to display.")> _
        <DefaultValue("Search")> _
        Public ReadOnly Property [ControlType]() As Object
            Get
                Return "Search"
            End Get
        End Property

        <Description("A semi-colon (';') separated list of permitted security role names.")> _
        <Category("[Application generation]")> _
        <DisplayName("Security")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [Security]() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        <DisplayName("Custom properties")> _
        <Category("[Application generation]")> _
        <Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [CustomAttributes]() As Object
            Get
                Return ""
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

#End Region


        ''' <summary>
        ''' Starts as "" rather than the declared DefaultValue "True". The boolean converter offers
        ''' True and False as the choices.
        ''' </summary>
        <Category("[Automatic type ahead]")> _
        <DisplayName("Automatic type ahead")> _
        <DefaultValue("True")> _
        <Description("Enables automatic type-ahead search. (Applicable to web pages only)")> _
        <TypeConverter(GetType(BooleanConverter))> _
        Public Property [AutoTypeAhead]() As Object = ""

        ''' <summary>
        ''' Free text with no converter, so any string typed into the grid is kept as entered.
        ''' </summary>
        <Category("[Automatic type ahead]")> _
        <DisplayName("Delay before fetching")> _
        <DefaultValue("Default")> _
        <Description("The time, in milliseconds, that must pass before the Automatic Type Ahead feature fetches suggestions from the database.")> _
        Public Property [AutoTypeAheadDelay]() As String = ""

        <Category("[Automatic type ahead]")> _
        <DisplayName("Matched string display")> _
        <DefaultValue("Default")> _
        <Description("Specifies how to display matched text strings.")> _
        <TypeConverter(GetType(AutoTypeAheadDisplayFoundTextConverter))> _
        Public Property [AutoTypeAheadDisplayFoundText]() As Object
            Get
                Return _AutoTypeAheadDescFoundText
            End Get
            Set(ByVal value As Object)
                ' CStr turns the converter's chosen value into the stored string.
                _AutoTypeAheadDescFoundText = CStr(value)
            End Set
        End Property

        <Category("[Automatic type ahead]")> _
        <DisplayName("Maximum list size")> _
        <DefaultValue("Default")> _
        <Description("The maximum number of suggestions returned from the database by the Automatic Type Ahead feature.")> _
        Public Property [AutoTypeAheadListSize]() As String = ""

        <Category("[Automatic type ahead]")> _
        <DisplayName("Minimum number of characters")> _
        <DefaultValue("Default")> _
        <Description("The minimum number of characters that must be entered (typed) into the search control before Automatic Type Ahead fetches suggestions from the database.")> _
        Public Property [AutoTypeAheadMinChars]() As String = ""

        <Category("[Automatic type ahead]")> _
        <DisplayName("Search method")> _
        <DefaultValue("Default")> _
        <Description("Specifies how to search within text strings.")> _
        <TypeConverter(GetType(AutoTypeAheadSearchConverter))> _
        Public Property [AutoTypeAheadSearch]() As String = ""

        <Category("[Automatic type ahead]")> _
        <DisplayName("Word separators")> _
        <DefaultValue("Default")> _
        <Description("Specifies a regular expression representing non-alphabetic characters that form a word boundary.")> _
        Public Property [AutoTypeAheadWordSeparators]() As String = ""


        <Category("[Search]")> _
        <DisplayName("Case sensitive")> _
        <DefaultValue("False")> _
        <Description("Indicates whether the search should be case sensitive.")> _
        <TypeConverter(GetType(BooleanConverter))> _
        Public Property [CaseSensitive]() As Object = ""

        ''' <summary>
        ''' Reads the "Fields" property of comp, defaulting to empty. The empty setter means changes
        ''' go through the Bindings dialog.
        ''' </summary>
        <Category("[Search]")> _
        <DisplayName("Search fields")> _
        <Description("Specifies the database fields to be searched.")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [Fields]() As Object
            Get
                Return comp.GetPropertyString("Fields", True, "")
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Starts empty, though "Contains" is declared as the default. SearchOperatorConverter
        ''' supplies the operator choices.
        ''' </summary>
        <Category("[Search]")> _
        <DisplayName("Filter operator")> _
        <DefaultValue("Contains")> _
        <Description("The filtering operation to apply.")> _
        <TypeConverter(GetType(SearchOperatorConverter))> _
        Public Property [FilterOperator]() As String = ""


        ''' <summary>
        ''' Plain auto-property with the same display name and description as Record's property of
        ''' this name, kept only on this object.
        ''' </summary>
        <Category("[Application generation]")> _
        <DisplayName("Enter key button ID")> _
        <Description("ID of the button to execute when the ‘Enter’ key is pressed.")> _
        Public Property [EnterKeyCaptureToButton]() As String = ""
    End Class

    ''' <summary>
    ''' Grid surrogate for a tab container. Besides the shared control type, security and custom
    ''' properties, it exposes a panel layout choice.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class TabContainer
        Inherits AjaxControlToolkit.TabContainer

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        Private comp As ComponentAttributeGroup


#Region "Properties ut hidden from PropertySheet"


        <DisplayName("Control type")> _
        <Category("[Application generation]")> _
        <Description("The type of control to display.")> _
        <DefaultValue("TabContainer")> _
        Public ReadOnly Property [ControlType]() As Object
            Get
                Return "TabContainer"
            End Get
        End Property

        <Description("A semi-colon (';') separated list of permitted security role names.")> _
        <Category("[Application generation]")> _
        <DisplayName("Security")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [Security]() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        <DisplayName("Custom properties")> _
        <Category("[Application generation]")> _
        <Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        <Editor(GetType(PropertyUITypeEditor), GetType(UITypeEditor))> _
        Public Property [CustomAttributes]() As Object
            Get
                Return ""
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Starts as "" even though "Tabbed" is declared as the default. TabConverter supplies the
        ''' layout options, and the value is kept only on this object.
        ''' </summary>
        <DisplayName("Panel layout")> _
        <Category("[Application generation]")> _
        <Description("Specifies how child panels are organized on a page.")> _
        <DefaultValue("Tabbed")> _
        <TypeConverter(GetType(TabConverter))> _
        Public Property [PanelLayout]() As Object = ""

    End Class

End Namespace
