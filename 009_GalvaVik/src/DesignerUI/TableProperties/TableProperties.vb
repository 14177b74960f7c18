' Holds the table-level settings that a property grid shows under one General heading, each as a
' String value, with a shared Boolean per editable setting that decides whether the grid locks it.
' Each editable setter copies its shared flag into the ReadOnlyAttribute on that property's
' descriptor through reflection, so a caller sets the flag first and then assigns the value. The
' Quick Selector path setter also validates its input through DeploymentTools unless
' TablePropertiesDisplay.StartUp is set, and it passes TableUniqueName, so that name must be
' assigned before any such edit. Table name alias has no flag, and TableUniqueName is hidden from
' the grid.
#Region "Imports statements"

Imports GalvaVik.Designer
Imports System.ComponentModel
Imports System.Drawing
Imports System.Reflection
Imports href.Controls.PropGridEx

#End Region

Namespace DesignerUI.TableProperties
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> <TypeConverter(GetType(href.Controls.PropGridEx.PropertySorter))> _
    Public Class TableProperties

        Public Shared Query_ReadOnly As Boolean = True

        ''' <summary>
        ''' Shared by all instances and read only inside the IncludeInApplication setter, so
        ''' changing it has no effect on the grid until that property is next assigned; the other
        ''' shared flags below behave the same way for their own properties.
        ''' </summary>
        Public Shared IncludeInApplication_ReadOnly As Boolean
        Private Const INCLUDE_IN_APPLICATION_DESCRIPTION As String = "Indicates whether the supporting database access code should be generated for the table."
        Private _includeInApplication As String

        Public Shared AllowInsertUpdateDelete_ReadOnly As Boolean
        Private Const UPDATE_DESCRIPTION As String = "Indicates whether database record updates are permitted."
        Private _allowInsertUpdateDelete As String

        Public Shared PagingMethod_Readonly As Boolean
        Private Const PAGING_METHOD_DESCRIPTION As String = "Specifies the method used to retrieve pages in table controls.  (Microsoft SQL 2005 and above only)"
        Private _pagingMethod As String


        ''' <summary>
        ''' Category name used by every visible property, so they all appear under a single heading
        ''' in the grid.
        ''' </summary>
        Private Const GENERAL As String = "General"

        Private Const DEFAULT_PAGE_FOLDER As String = "Specifies the application folder location for newly created pages and underlying code files."
        Public Shared Default_Folder_Readonly As Boolean
        Private _folderName As String

        Private Const DEFAULT_MENU As String = "Specifies the main menu name for newly created pages for this table."
        Public Shared Default_Menu_Readonly As Boolean
        Private _menuName As String

        Private Const TABLE_CODE_NAME As String = "Used to generate class names and other elements in generated code.  Also used in formulas to reference this table."
        Private _tableCodeName As String

        Private Const Default_QS_Path_DESCRIPTION As String = "Specifies the default file name for Quick Selectors for this table or view."
        Public Shared Default_QSPath_Readonly As Boolean
        Private _qsPath As String

        Private Const DATABASE_DATA_TYPE As String = "Indicates whether database record updates are permitted."
        Private _tableUniqueName As String

        <Category(GENERAL), PropertyOrder(2), TypeConverter(GetType(YesNo_ComboBox)), [ReadOnly](True), Description(INCLUDE_IN_APPLICATION_DESCRIPTION), DisplayName("Include in application")> _
        Public Property IncludeInApplication() As String
            Get
                Return _includeInApplication
            End Get
            Set(ByVal value As String)
                ' The descriptor is looked up by the property's name as a string, so it must match
                ' the property name exactly; an unknown name yields Nothing and the following line
                ' then throws.
                Dim readOnlyAttrib As ReadOnlyAttribute
                Dim propertyReadOnlyAttrib As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())("IncludeInApplication")
                readOnlyAttrib = CType(propertyReadOnlyAttrib.Attributes(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)

                ' ReadOnlyAttribute's one instance field holds its value (isReadOnly on .NET, the
                ' IsReadOnly property's backing field on Mono).
                Dim field As System.Reflection.FieldInfo = readOnlyAttrib.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)(0)
                ' Changes the existing attribute's value in place rather than replacing the
                ' attribute; TypeDescriptor caches descriptors per type, so the new state is seen
                ' for every TableProperties instance in the grid, not just this one.
                field.SetValue(readOnlyAttrib, TableProperties.IncludeInApplication_ReadOnly)
                ' Stored exactly as given, with no trimming or validation, unlike the path, folder
                ' and menu setters.
                _includeInApplication = value
            End Set
        End Property

        ''' <summary>
        ''' DefaultValue only tells the grid which value counts as the default; _pagingMethod itself
        ''' stays Nothing until this setter runs.
        ''' </summary>
        <Category(GENERAL), PropertyOrder(2), TypeConverter(GetType(RowNumSomersault_ComboBox)), [ReadOnly](True), Description(PAGING_METHOD_DESCRIPTION), DisplayName("Paging method"), DefaultValue("RowNum")> _
        Public Property PagingMethod() As String
            Get
                Return _pagingMethod
            End Get
            Set(ByVal value As String)
                Dim readOnlyAttrib As ReadOnlyAttribute
                Dim propertyReadOnlyAttrib As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())("PagingMethod")
                readOnlyAttrib = CType(propertyReadOnlyAttrib.Attributes(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)

                Dim field As System.Reflection.FieldInfo = readOnlyAttrib.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)(0)
                ' Same lock step as IncludeInApplication, driven by PagingMethod_Readonly.
                field.SetValue(readOnlyAttrib, TableProperties.PagingMethod_Readonly)
                _pagingMethod = value
            End Set
        End Property

        ''' <summary>
        ''' Locked or unlocked through AllowInsertUpdateDelete_ReadOnly, in the same order as
        ''' IncludeInApplication: flag first, then assignment.
        ''' </summary>
        <Category(GENERAL), PropertyOrder(3), TypeConverter(GetType(YesNo_ComboBox)), [ReadOnly](True), Description(UPDATE_DESCRIPTION), DisplayName("Allow insert, update and delete")> _
        Public Property AllowInsertUpdateDelete() As String
            Get
                Return _allowInsertUpdateDelete
            End Get
            Set(ByVal value As String)
                Dim readOnlyAttrib As ReadOnlyAttribute
                Dim propertyReadOnlyAttrib As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())("AllowInsertUpdateDelete")
                readOnlyAttrib = CType(propertyReadOnlyAttrib.Attributes(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)

                Dim field As System.Reflection.FieldInfo = readOnlyAttrib.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)(0)
                field.SetValue(readOnlyAttrib, TableProperties.AllowInsertUpdateDelete_ReadOnly)
                _allowInsertUpdateDelete = value
            End Set
        End Property

        <Category(GENERAL), PropertyOrder(4), [ReadOnly](True), Description(Default_QS_Path_DESCRIPTION), DisplayName("Default Quick Selector file name")> _
        Public Property QSPath() As String
            Get
                Return _qsPath
            End Get
            Set(ByVal value As String)
                ' Skipped while TablePropertiesDisplay.StartUp is true; otherwise it receives the
                ' untrimmed value and the current TableUniqueName, so TableUniqueName must already
                ' be set.
                If Not TablePropertiesDisplay.StartUp Then DeploymentTools.ValidateQuickSelectorFilePath(value, TableUniqueName, True)

                ' Trimming comes after validation, so " a.xml " is checked with its spaces but
                ' stored as "a.xml"; a Nothing value fails here if validation lets it through.
                value = value.Trim()

                Dim readOnlyAttrib As ReadOnlyAttribute
                Dim propertyReadOnlyAttrib As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())("QSPath")
                readOnlyAttrib = CType(propertyReadOnlyAttrib.Attributes(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)

                Dim field As System.Reflection.FieldInfo = readOnlyAttrib.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)(0)
                ' Uses Default_QSPath_Readonly, and the lock runs only after validation, so a
                ' validation failure leaves both the attribute and _qsPath unchanged.
                field.SetValue(readOnlyAttrib, TableProperties.Default_QSPath_Readonly)
                _qsPath = value
            End Set
        End Property

        <Category(GENERAL), DisplayName("Default page folder"), PropertyOrder(4), [ReadOnly](True), Description(DEFAULT_PAGE_FOLDER)> _
        Public Property FolderName() As String
            Get
                Return _folderName
            End Get
            Set(ByVal value As String)
                ' Trimmed before anything else, so "  Pages " is stored as "Pages"; the value must
                ' not be Nothing because Trim is called on it.
                value = value.Trim()

                Dim readOnlyAttrib As ReadOnlyAttribute
                Dim propertyReadOnlyAttrib As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())("FolderName")
                readOnlyAttrib = CType(propertyReadOnlyAttrib.Attributes(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)

                Dim field As System.Reflection.FieldInfo = readOnlyAttrib.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)(0)
                ' Locked or unlocked by Default_Folder_Readonly before the trimmed value is
                ' stored.
                field.SetValue(readOnlyAttrib, TableProperties.Default_Folder_Readonly)
                _folderName = value
            End Set
        End Property

        <Category(GENERAL), DisplayName("Default menu"), PropertyOrder(5), [ReadOnly](True), Description(DEFAULT_MENU)> _
        Public Property MenuName() As String
            Get
                Return _menuName
            End Get
            Set(ByVal value As String)
                ' Same trim-then-lock sequence as FolderName, so Nothing is not accepted here
                ' either.
                value = value.Trim()

                Dim readOnlyAttrib As ReadOnlyAttribute
                Dim propertyReadOnlyAttrib As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType())("MenuName")
                readOnlyAttrib = CType(propertyReadOnlyAttrib.Attributes(GetType(ReadOnlyAttribute)), ReadOnlyAttribute)

                Dim field As System.Reflection.FieldInfo = readOnlyAttrib.GetType().GetFields(BindingFlags.Instance Or BindingFlags.NonPublic)(0)
                ' Driven by Default_Menu_Readonly, which must be set before MenuName is assigned.
                field.SetValue(readOnlyAttrib, TableProperties.Default_Menu_Readonly)

                _menuName = value
            End Set
        End Property

        ''' <summary>
        ''' No setter touches this property's ReadOnlyAttribute, so it stays read-only in the grid
        ''' while code can still assign it.
        ''' </summary>
        <Category(GENERAL), PropertyOrder(6), [ReadOnly](True), Description(TABLE_CODE_NAME), DisplayName("Table name alias")> _
        Public Property TableCodeName() As String
            Get
                Return _tableCodeName
            End Get
            Set(ByVal value As String)
                ' Stored as given, with no trimming or validation.
                _tableCodeName = value
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the grid by Browsable(False); its value is passed to the Quick Selector
        ''' validation in QSPath.
        ''' </summary>
        <Browsable(False)> _
        Public Property TableUniqueName() As String
            Get
                Return _tableUniqueName
            End Get
            Set(ByVal value As String)
                _tableUniqueName = value
            End Set
        End Property
    End Class
End Namespace
