' Holds one database field's settings so a property grid can show and edit them. Constants supply
' the help text and category names that attributes need, and each property pairs a private backing
' field with attributes for its label, order, category, converter and whether it can be edited.
' Many setters first copy a matching shared *_ReadOnly flag into the ReadOnlyAttribute that
' TypeDescriptor keeps for that property, writing it by reflection through ReadOnlyField, and only
' then store the value. TypeDescriptor caches that attribute per type, and the flags are Shared,
' so the choice applies to the class as a whole. Callers should set the flags before assigning the
' properties.
Imports System.ComponentModel
Imports System.Diagnostics
Imports System
Imports href.Utils
Imports href.Controls
Imports GalvaVik.Build
Imports href.Controls.PropGridEx

Namespace DesignerUI.TableProperties
    ''' <summary>
    ''' The class-level converter supplies the grid's property list. PropertyOrderAttribute numbers
    ''' restart at 1 in each category, so they order properties within a category, while the
    ''' tab-prefixed category names below order the categories themselves.
    ''' </summary>
    <System.Reflection.Obfuscation(ApplyToMembers:=True, Exclude:=True)> _
    <TypeConverter(GetType(href.Controls.PropGridEx.PropertySorter))> _
    Public Class FieldProperties
        ''' <summary>
        ''' Attribute arguments must be compile-time constants, so every description is a Const
        ''' rather than a variable or resource lookup. The doubled quotes put literal quote marks
        ''' around Default in the help text.
        ''' </summary>
        Const EXCLUDE_FROM_PAGE As String = "Indicates whether to exclude this field when creating new pages.  ""Default"" uses settings in Application Generation Options.  " & _
                        "(Note: Excluding required fields and primary key fields is not recommended.)"

        ''' <summary>
        ''' The text is passed word for word to the grid's help pane, so any change here shows up
        ''' directly in the designer.
        ''' </summary>
        Const FIELD_CODE_NAME As String = "Indicates whether to exclude this field when creating new pages.  ""Default"" uses settings in Application Generation Options.  " & _
                        "(Note: Excluding required fields and primary key fields is not recommended.)"


        'Property Descriptions
        Const LABEL_TEXT As String = "The default field name used on the web pages referencing the table."
        ''' <summary>
        ''' These descriptions reach the grid only through the Description attribute of the matching
        ''' property. Renaming a constant means updating that attribute as well.
        ''' </summary>
        Const VALIDATION_TYPE As String = "The display formatting and data validation used whenever the field is displayed or used as an input field."
        Const DISPLAY_FORMAT As String = "The field’s display format, typically for numbers and dates."
        Const TEXTBOX_COLUMNS As String = "The maximum number of characters that can be entered into or displayed in a text box control.  "
        Const ISREQUIRED As String = "Indicates that the user must provide a value on input.  "
        Const DEFAULT_VALUE As String = "The value used to populate the record when it is initially displayed and added to the database."
        Const PERMITTED_VALUES As String = "A list of possible legal values for the field."
        Const PRIMARY_KEY As String = "Indicates whether the field can have only unique values."
        Const VIRTUAL_PRIMARY_KEY As String = "Indicates whether the field should be treated as if it were a primary key for the table or view.  "
        Const USE_DB_SEQUENCE As String = "Indicates whether the field is automatically populated with a sequence number provided by the database."
        Const FOREIGN_KEY As String = "Specifies one-to-many relationships between related database tables and views."
        Const VIRTUAL_FOREIGN_KEY As String = "Specifies one-to-many relationships between related database tables and views that are not explicitly defined in the database."
        Const DISPLAY_FOREIGN_KEY_AS As String = "Specifies which field in a related foreign key table to display if the field is a foreign key to another table."
        Const STORAGE_FORMAT As String = "The field’s storage format, typically for numbers and dates."
        Const TRIM_SPACES As String = "Indicates whether to trim leading and trailing spaces on " & _
                        "data entered into the field."
        Const CASE_CONVERSION As String = "Indicates how to process text entered into the field."

        ''' <summary>
        ''' Line continuations join the parts at compile time, so the result is still a single
        ''' constant usable in an attribute.
        ''' </summary>
        Const DATABASE_FIELD_NAME As String = "The field (column) name in the database schema. The name is used to " & _
                        "automatically generate field labels, which can be customized using the Label text Formula below."
        Const DATABASE_DATA_TYPE As String = "The field’s (column) data type in the database schema."
        Const DATABASE_FIELD_LENGTH As String = "The field’s (column) length in the database schema."
        Const DATABASE_NOT_NULL As String = "Indicates whether the field has a Not Null constraint asserted on it."
        Const COMPUTED_IN_DB As String = "Indicates whether the field is computed in the database."
        Const DEFAULT_VALUE_IN_DB As String = "The value used to populate the record when it is initially displayed " & _
                    "and added to the database."
        Const CONST_INDEXED As String = "Indicates whether the field is indexed in the database."
        Const CONST_CASESENSITIVE As String = "Indicates whether the field is case sensitive in the database."
        Const CONST_COLLATION As String = "Indicates the field's database collation."
        Const CONST_FULLTEXT As String = "Indicates whether the field supports full text search."
        Const FIELD_NAME_ALIAS As String = "Used to generate variable names and other elements in generated code.  " & _
                        "Also used in formulas to reference this field."

        'Category Descriptions
        Const USER_INTERFACE_PROPERTIES As String = vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "User Interface"
        ''' <summary>
        ''' The property grid sorts categories alphabetically, and a tab sorts before any letter but
        ''' does not show, so more leading tabs move a category earlier. User Interface has six,
        ''' Primary Key five, Foreign Keys four, Data Conversion three and Database Field one, which
        ''' yields that display order. Adding a category means choosing its tab count to place it.
        ''' </summary>
        Const PRIMARY_KEY_CATEGORY As String = vbTab & vbTab & vbTab & vbTab & vbTab & "Primary Key"
        Const FOREIGN_KEYS As String = vbTab & vbTab & vbTab & vbTab & "Foreign Keys"
        Const DATACONVERSION As String = vbTab & vbTab & vbTab & "Data Conversion"
        Const DB_FIELD_PROPERTIES As String = vbTab & "Database Field"

        ''' <summary>
        ''' Public Shared, so one value serves the whole process rather than each FieldProperties
        ''' object.
        ''' </summary>
        Public Shared MappedField_ReadOnly As Boolean = True
        ''' <summary>
        ''' These shared lists start as Nothing and are never created here, so any code that reads
        ''' them needs them assigned first.
        ''' </summary>
        Public Shared validationTypeArrayList As ArrayList
        Public Shared caseConversionArrayList As ArrayList
        Public Shared displayFormatArrayList As ArrayList
        Public Shared storageFormatArrayList As ArrayList
        Public Shared displayForegionKeyAsArrayList As ArrayList
        Public Shared displayForegionKeyAsTableList As ArrayList
        Public Shared useDBSequenceArrayList As ArrayList
        ''' <summary>
        ''' These flags drive the setters below. Each is copied into its property's
        ''' ReadOnlyAttribute when that property is assigned. They start False, so a property
        ''' declared ReadOnly(True), such as TrimSpaces, becomes editable on its first assignment
        ''' unless its flag was set to True beforehand.
        ''' </summary>
        Public Shared virtualPrimaryKey_ReadOnly As Boolean
        Public Shared required_ReadOnly As Boolean
        Public Shared DFKA_ReadOnly As Boolean
        Public Shared UseDBSequence_ReadOnly As Boolean
        Public Shared DisplayFormat_ReadOnly As Boolean
        Public Shared StorageFormat_ReadOnly As Boolean
        Public Shared DefaultValue_ReadOnly As Boolean
        Public Shared TrimSpaces_ReadOnly As Boolean
        Public Shared TextBoxColumns_ReadOnly As Boolean
        Public Shared PermittedValues_ReadOnly As Boolean
        Public Shared CaseConversion_ReadOnly As Boolean


        '-----------------------------
        '|      USER INTERFACE       |
        '-----------------------------
        'Label Text
        'Property Definition
        Private _labelText As String = ""
        ''' <summary>
        ''' Browsable(False) keeps this out of the grid entirely. The value is still stored and
        ''' readable from code, and the setter does not touch any attribute.
        ''' </summary>
        <PropertyOrderAttribute(1), Description(LABEL_TEXT), DisplayName("Label text"), Browsable(False), [ReadOnly](False), DefaultValue(""), Category(USER_INTERFACE_PROPERTIES)> _
        Public Property LabelText() As String
            Get
                Return _labelText
            End Get
            Set(ByVal Value As String)
                _labelText = Value
            End Set
        End Property


        'Validation type
        'Property Definition
        Private _SelectedOption As Object
        ''' <summary>
        ''' Typed as Object so whatever OptionConverter produces from the grid's text is stored
        ''' unchanged. The getter returns Nothing until the first assignment.
        ''' </summary>
        <PropertyOrderAttribute(2), Description(VALIDATION_TYPE), DisplayName("Validation type"), Browsable(True), [ReadOnly](False), TypeConverter(GetType(OptionConverter)), Category(USER_INTERFACE_PROPERTIES)> _
        Public Property ValidationType() As Object
            Get
                Return _SelectedOption
            End Get
            Set(ByVal Value As Object)
                _SelectedOption = Value
            End Set
        End Property

        'Display Format
        'Property Definition
        Private _displayFormat As Object = ""
        ''' <summary>
        ''' ReadOnly(True) is only the starting state. The first assignment to DisplayFormat on any
        ''' instance replaces it with DisplayFormat_ReadOnly.
        ''' </summary>
        <PropertyOrderAttribute(3), Description(DISPLAY_FORMAT), DisplayName("Display format"), TypeConverter(GetType(DisplayFormatComboBox)), DefaultValue(""), [ReadOnly](True), Category(USER_INTERFACE_PROPERTIES)> _
        Public Property DisplayFormat() As Object
            Get
                Return _displayFormat
            End Get
            Set(ByVal Value As Object)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                ' The lookup uses the property name as a literal string. If the property is
                ' renamed and this string is not, Item returns Nothing and the next line throws.
                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("DisplayFormat")
                ' Every property using this pattern declares ReadOnly explicitly. Without that
                ' declaration, AttributeCollection.Item would return the framework's shared
                ' default ReadOnlyAttribute, and the reflection write would change that object
                ' instead.
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                ' ReadOnlyField gives the private field behind ReadOnlyAttribute, which has no public
                ' setter. If the field is not found, fld is Nothing and SetValue throws before the
                ' value below is stored.
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                ' The flag is read at assignment time. Changing DisplayFormat_ReadOnly later has
                ' no effect until DisplayFormat is set again, so callers must set the flag before
                ' the property.
                fld.SetValue(att, FieldProperties.DisplayFormat_ReadOnly)

                ' The value is stored without any checks. Conversion from grid text happens in
                ' DisplayFormatComboBox before this setter runs.
                _displayFormat = Value
            End Set
        End Property

        ' ReadOnlyAttribute's private flag: isReadOnly on .NET, <IsReadOnly>k__BackingField on Mono.
        Private Shared Function ReadOnlyField(ByVal att As ReadOnlyAttribute) As System.Reflection.FieldInfo
            ' The flag is a private per-object field, so the lookup needs both NonPublic and
            ' Instance.
            Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            ' If returns the first lookup's result when it found a field and otherwise the second,
            ' so the function returns Nothing only when neither name exists. Both lookups run
            ' again on every assignment, because nothing is cached.
            Return If(att.GetType.GetField("isReadOnly", flags), att.GetType.GetField("<IsReadOnly>k__BackingField", flags))
        End Function

        'Textbox Columns
        'Property Definition
        Private _textBoxColumns As String
        ''' <summary>
        ''' Declared as a String, and the backing field starts as Nothing rather than the "" given
        ''' in DefaultValue. The reflection step and its ordering rule are the same as in
        ''' DisplayFormat.
        ''' </summary>
        <PropertyOrderAttribute(4), Description(TEXTBOX_COLUMNS), DisplayName("Text box columns"), DefaultValue(""), [ReadOnly](True), Category(USER_INTERFACE_PROPERTIES)> _
        Public Property TextBoxColumns() As String
            Get
                Return _textBoxColumns
            End Get
            Set(ByVal Value As String)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("TextBoxColumns")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.TextBoxColumns_ReadOnly)

                _textBoxColumns = Value
            End Set
        End Property

        'Required
        'Property Definition
        Private _required As String
        ''' <summary>
        ''' YesNo_ComboBox supplies the choices, and the value is kept as the string it returns. The
        ''' flag read here is the lower-case required_ReadOnly.
        ''' </summary>
        <PropertyOrderAttribute(5), Description(ISREQUIRED), DisplayName("Required"), Browsable(True), [ReadOnly](True), TypeConverter(GetType(YesNo_ComboBox)), Category(USER_INTERFACE_PROPERTIES)> _
        Public Property Required() As String
            Get
                Return _required
            End Get
            Set(ByVal Value As String)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("Required")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.required_ReadOnly)

                _required = Value
            End Set
        End Property

        'Default Value
        'Property Definition
        Private _defaultValue As String = ""
        ''' <summary>
        ''' Inside an attribute list, DefaultValue("") still resolves to DefaultValueAttribute,
        ''' because attribute names are looked up among attribute classes, not this property. The
        ''' property is hidden by Browsable(False), but its setter still rewrites the shared
        ''' ReadOnlyAttribute.
        ''' </summary>
        <Browsable(False), Description(DEFAULT_VALUE), DisplayName("Default value"), DefaultValue(""), [ReadOnly](True), PropertyOrderAttribute(6), Category(USER_INTERFACE_PROPERTIES)> _
        Public Property DefaultValue() As String
            Get
                Return _defaultValue
            End Get
            Set(ByVal Value As String)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("DefaultValue")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.DefaultValue_ReadOnly)

                _defaultValue = Value
            End Set
        End Property


        'Permitted Values
        'Property Definition
        Private _permittedValues As String = ""
        ''' <summary>
        ''' The list is held as a single string, and no parsing or splitting happens here.
        ''' </summary>
        <PropertyOrderAttribute(7), Description(PERMITTED_VALUES), DisplayName("Permitted values"), DefaultValue(""), [ReadOnly](True), Category(USER_INTERFACE_PROPERTIES)> _
        Public Property PermittedValues() As String
            Get
                Return _permittedValues
            End Get
            Set(ByVal Value As String)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("PermittedValues")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.PermittedValues_ReadOnly)

                _permittedValues = Value
            End Set
        End Property

        'Exclude From Page
        'Property Definition
        Private _excludeFromPage As String = "Default"
        ''' <summary>
        ''' The initial "Default" matches DefaultValue("Default"), so a new object starts at the
        ''' grid's default. The setter has no read-only switch, so this stays editable as declared.
        ''' </summary>
        <Description(EXCLUDE_FROM_PAGE), DisplayName("Exclude from page"), Browsable(True), [ReadOnly](False), TypeConverter(GetType(YesNoDefaultComboBox)), DefaultValue("Default"), PropertyOrderAttribute(8), Category(USER_INTERFACE_PROPERTIES)> _
        Public Property ExcludeFromPage() As String
            Get
                Return _excludeFromPage
            End Get
            Set(ByVal Value As String)

                _excludeFromPage = Value
            End Set
        End Property

        'FieldNameAlias
        'Property Definition
        Private _fieldCodeName As String = ""
        ''' <summary>
        ''' ReadOnly(True) is fixed here because the setter leaves the attribute alone. The grid
        ''' cannot edit the value, only code can.
        ''' </summary>
        <Browsable(True), PropertyOrderAttribute(9), Category(USER_INTERFACE_PROPERTIES), DefaultValue(""), DisplayName("Field name alias"), [ReadOnly](True), Description(FIELD_NAME_ALIAS)> _
        Public Property FieldCodeName() As String
            Get
                Return _fieldCodeName
            End Get
            Set(ByVal Value As String)
                _fieldCodeName = Value
            End Set
        End Property

        '---------------------------------------
        '|      	Primary Key       		    |
        '---------------------------------------
        'Primary Key
        'Property Definition
        Private _primaryKey As String
        ''' <summary>
        ''' Order starts again at 1 because ordering is counted within the Primary Key category. The
        ''' setter is plain, so this row is always read-only in the grid.
        ''' </summary>
        <DisplayName("Primary key (PK)"), Category(PRIMARY_KEY_CATEGORY), [ReadOnly](True), DefaultValue(""), PropertyOrderAttribute(1), Description(PRIMARY_KEY)> _
         Public Property PrimaryKey() As String
            Get
                Return _primaryKey
            End Get
            Set(ByVal Value As String)
                _primaryKey = Value
            End Set
        End Property


        'VirtualPrimaryKey
        'Property Definition
        Private _vitualPrimaryKey As Object = ""
        ''' <summary>
        ''' The property name is used as spelled, and the descriptor lookup in the setter must use
        ''' exactly the same spelling. The backing field starts as "" before any assignment.
        ''' </summary>
        <Category(PRIMARY_KEY_CATEGORY), DisplayName("Virtual primary key (VPK)"), TypeConverter(GetType(YesNo_ComboBox_VPK)), PropertyOrderAttribute(2), [ReadOnly](True), Description(VIRTUAL_PRIMARY_KEY)> _
        Public Property VitualPrimaryKey() As Object
            Get
                Return _vitualPrimaryKey
            End Get
            Set(ByVal Value As Object)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("VitualPrimaryKey")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.virtualPrimaryKey_ReadOnly)

                _vitualPrimaryKey = Value
            End Set
        End Property

        'Use DB Sequence Number
        'Property Description
        Private _useDBSequence As Object = ""
        ''' <summary>
        ''' Declared ReadOnly(False), but the first assignment overwrites that with
        ''' UseDBSequence_ReadOnly. If that flag is left at False, the row stays editable.
        ''' </summary>
        <PropertyOrderAttribute(3), Description(USE_DB_SEQUENCE), DisplayName("Use Oracle database sequence"), Browsable(True), [ReadOnly](False), TypeConverter(GetType(UseDBSequenceComboBox)), Category(PRIMARY_KEY_CATEGORY)> _
        Public Property UseDBSequence() As Object
            Get
                Return _useDBSequence
            End Get
            Set(ByVal Value As Object)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("UseDBSequence")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.UseDBSequence_ReadOnly)

                _useDBSequence = Value
            End Set
        End Property

        '---------------------------------------
        '|      Foreign Keys 		            |
        '---------------------------------------
        'Foregion Keys
        'Property Desription
        Private _foregionKeys As String = ""
        ''' <summary>
        ''' Fixed read-only with a plain setter, so the grid only displays the value.
        ''' </summary>
        <Category(FOREIGN_KEYS), DisplayName("Foreign keys (FK)"), DefaultValue(""), [ReadOnly](True), PropertyOrderAttribute(1), Description(FOREIGN_KEY)> _
        Public Property ForegionKeys() As String
            Get
                Return _foregionKeys
            End Get
            Set(ByVal Value As String)
                _foregionKeys = Value
            End Set
        End Property

        'Virtual Foregion keys
        'Property Description
        Private _virtualForegionKeys As Object = ""
        ''' <summary>
        ''' With no ReadOnly attribute this row is editable, and the grid opens FieldPropertiesVFK
        ''' as its editor. The stored value is whatever that editor hands back.
        ''' </summary>
        <Description(VIRTUAL_FOREIGN_KEY), DisplayName("Virtual foreign keys (VFK)"), DefaultValue(""), Editor(GetType(FieldPropertiesVFK), GetType(System.Drawing.Design.UITypeEditor)), PropertyOrderAttribute(2), Category(FOREIGN_KEYS)> _
        Public Property VirtualForegionKeys() As Object
            Get
                Return _virtualForegionKeys
            End Get
            Set(ByVal Value As Object)
                ' Nothing is replaced by "", so after any assignment the getter never returns
                ' Nothing and the value matches DefaultValue(""), the same as a fresh object.
                If (Value Is Nothing) Then
                    _virtualForegionKeys = ""
                Else
                    _virtualForegionKeys = Value
                End If
            End Set
        End Property

        'Display ForegionKeyAs
        'Property Desription
        Private _displayForeignKeyAs As Object
        ''' <summary>
        ''' Hidden by Browsable(False), yet the setter still rewrites the attribute from
        ''' DFKA_ReadOnly, so the flag is applied whenever code assigns this property.
        ''' </summary>
        <Category(FOREIGN_KEYS), DefaultValue(""), [ReadOnly](True), Browsable(False), DisplayName("Display foreign key as (DFKA)"), Description(DISPLAY_FOREIGN_KEY_AS), PropertyOrderAttribute(3), TypeConverter(GetType(DFKAComboBox))> _
        Public Property DisplayForeignKeyAs() As Object
            Get
                Return _displayForeignKeyAs
            End Get
            Set(ByVal Value As Object)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("DisplayForeignKeyAs")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.DFKA_ReadOnly)

                _displayForeignKeyAs = Value
            End Set
        End Property

        '---------------------------------------
        '|      Data Conversion 		        |
        '---------------------------------------
        'Storage Format
        'Property Definition
        Private _storageFormat As Object = ""
        ''' <summary>
        ''' Follows the same flag-then-store order as DisplayFormat, reading StorageFormat_ReadOnly.
        ''' </summary>
        <PropertyOrderAttribute(1), Description(STORAGE_FORMAT), DisplayName("Storage format"), TypeConverter(GetType(StorageFormatComboBox)), DefaultValue(""), [ReadOnly](True), Category(DATACONVERSION)> _
        Public Property StorageFormat() As Object
            Get
                Return _storageFormat
            End Get
            Set(ByVal Value As Object)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("StorageFormat")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.StorageFormat_ReadOnly)

                _storageFormat = Value
            End Set
        End Property

        ''' <summary>
        ''' Starts as Nothing. The grid's Yes/No choice arrives as a string through YesNo_ComboBox.
        ''' </summary>
        Private _trimSpaces As String
        <PropertyOrderAttribute(2), Description(TRIM_SPACES), DisplayName("Trim spaces"), Browsable(True), [ReadOnly](True), TypeConverter(GetType(YesNo_ComboBox)), Category(DATACONVERSION)> _
        Public Property TrimSpaces() As String
            Get
                Return _trimSpaces
            End Get
            Set(ByVal Value As String)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("TrimSpaces")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.TrimSpaces_ReadOnly)

                _trimSpaces = Value
            End Set
        End Property

        'Case Conversion
        'Property Definition
        Private _caseConversion As Object
        ''' <summary>
        ''' Typed as Object so CaseConversionConverter's result is stored unchanged. Editability
        ''' comes from CaseConversion_ReadOnly once the property is first assigned.
        ''' </summary>
        <Description(CASE_CONVERSION), Browsable(True), Category(DATACONVERSION), [ReadOnly](True), DefaultValue(""), DisplayName("Case conversion"), TypeConverter(GetType(CaseConversionConverter)), PropertyOrderAttribute(3)> _
        Public Property CaseConversion() As Object
            Get
                Return _caseConversion
            End Get
            Set(ByVal Value As Object)
                Dim att As ComponentModel.ReadOnlyAttribute 'for changing to read only

                Dim desprop As PropertyDescriptor = TypeDescriptor.GetProperties(Me.GetType).Item("CaseConversion")
                att = desprop.Attributes.Item(GetType(ReadOnlyAttribute)) 'change the attribute to read only
                Dim fld As System.Reflection.FieldInfo = ReadOnlyField(att)
                fld.SetValue(att, FieldProperties.CaseConversion_ReadOnly)

                _caseConversion = Value
            End Set
        End Property

        '----------------------------------
        '|      Database Field Properties |
        '----------------------------------
        'Database Field Name
        'Property Definition
        Private _databaseFieldName As String
        ''' <summary>
        ''' Every property in the Database Field category is declared read-only and has a plain
        ''' setter, so these rows are never editable in the grid. Their values come only from code.
        ''' </summary>
        <PropertyOrderAttribute(1), Category(DB_FIELD_PROPERTIES), DisplayName("Field name"), [ReadOnly](True), DefaultValue(""), Description(DATABASE_FIELD_NAME)> _
        Public Property DatabaseFieldName() As String
            Get
                Return _databaseFieldName
            End Get
            Set(ByVal Value As String)
                _databaseFieldName = Value
            End Set
        End Property

        'Database Data Type
        'Property Definition
        Private _databaseDataType As String = ""
        ''' <summary>
        ''' Starts as "", which matches its DefaultValue, while the field name and length above
        ''' start as Nothing.
        ''' </summary>
        <Category(DB_FIELD_PROPERTIES), DefaultValue(""), [ReadOnly](True), DisplayName("Data type"), Description(DATABASE_DATA_TYPE), PropertyOrderAttribute(2)> _
        Public Property DatabaseDataType() As String
            Get
                Return _databaseDataType
            End Get
            Set(ByVal Value As String)
                _databaseDataType = Value
            End Set
        End Property

        'Database Data Type Length
        'Property Definition
        Private _databaseFieldLength As String
        ''' <summary>
        ''' Held as a String, so any length text is stored exactly as given, with no numeric check.
        ''' </summary>
        <DisplayName("Field length"), [ReadOnly](True), DefaultValue(""), Description(DATABASE_FIELD_LENGTH), Category(DB_FIELD_PROPERTIES), PropertyOrderAttribute(3)> _
        Public Property DatabaseFieldLength() As String
            Get
                Return _databaseFieldLength
            End Get
            Set(ByVal Value As String)
                _databaseFieldLength = Value
            End Set
        End Property

        'Database Not NULL
        'Property Definition
        Private _databaseNotNULL As String = ""
        ''' <summary>
        ''' This one has no DefaultValue attribute, and its value is the string from YesNo_ComboBox.
        ''' </summary>
        <Description(DATABASE_NOT_NULL), DisplayName("Not NULL"), Category(DB_FIELD_PROPERTIES), TypeConverter(GetType(YesNo_ComboBox)), PropertyOrderAttribute(4), [ReadOnly](True)> _
        Public Property DatabaseNotNULL() As String
            Get
                Return _databaseNotNULL
            End Get
            Set(ByVal Value As String)
                _databaseNotNULL = Value
            End Set
        End Property

        'ComputedInDB
        'Property Definition
        Private _computedInDB As String
        ''' <summary>
        ''' Starts as Nothing and is shown through YesNo_ComboBox, with the same fixed read-only
        ''' state as the rest of the group.
        ''' </summary>
        <Category(DB_FIELD_PROPERTIES), TypeConverter(GetType(YesNo_ComboBox)), Description(COMPUTED_IN_DB), DisplayName("Computed in database"), [ReadOnly](True), PropertyOrderAttribute(5)> _
        Public Property ComputedInDB() As String
            Get
                Return _computedInDB
            End Get
            Set(ByVal Value As String)
                _computedInDB = Value
            End Set
        End Property

        'Default Value in DB
        'Property Definition
        Private _defaultValueInDB As String = ""
        ''' <summary>
        ''' This is separate from the DefaultValue property above. Assigning one does not change the
        ''' other.
        ''' </summary>
        <Description(DEFAULT_VALUE_IN_DB), DefaultValue(""), Category(DB_FIELD_PROPERTIES), DisplayName("Default value in database"), [ReadOnly](True), PropertyOrderAttribute(6)> _
        Public Property DefaultValueInDB() As String
            Get
                Return _defaultValueInDB
            End Get
            Set(ByVal Value As String)
                _defaultValueInDB = Value
            End Set
        End Property

        'Indexed in DB
        'Property Definition
        Private _indexed As String
        ''' <summary>
        ''' The value is stored as given and shown through YesNo_ComboBox. Nothing here ties it to
        ''' other properties.
        ''' </summary>
        <Description(CONST_INDEXED), DisplayName("Indexed"), [ReadOnly](True), Category(DB_FIELD_PROPERTIES), TypeConverter(GetType(YesNo_ComboBox)), PropertyOrderAttribute(7)> _
        Public Property Indexed() As String
            Get
                Return _indexed
            End Get
            Set(ByVal Value As String)
                _indexed = Value
            End Set
        End Property

        'Case Sensitive in DB
        'Property Definition
        Private _caseSensitive As String
        ''' <summary>
        ''' Stored as the Yes/No string from the converter, with no case handling of its own.
        ''' </summary>
        <PropertyOrderAttribute(8), Description(CONST_CASESENSITIVE), Category(DB_FIELD_PROPERTIES), TypeConverter(GetType(YesNo_ComboBox)), [ReadOnly](True), DisplayName("Case sensitive")> _
        Public Property CaseSensitive() As String
            Get
                Return _caseSensitive
            End Get
            Set(ByVal Value As String)
                _caseSensitive = Value
            End Set
        End Property

        'Collation
        'Property Definition
        Private _collation As String
        ''' <summary>
        ''' Plain text with no converter, shown read-only.
        ''' </summary>
        <Category(DB_FIELD_PROPERTIES), Description(CONST_COLLATION), PropertyOrderAttribute(9), DefaultValue(""), [ReadOnly](True), DisplayName("Collation")> _
        Public Property Collation() As String
            Get
                Return _collation
            End Get
            Set(ByVal Value As String)
                _collation = Value
            End Set
        End Property

        'Full Text Search in DB
        'Property Definition
        Private _fullText As String
        ''' <summary>
        ''' This is the last Database Field row (order 10). Its value is the Yes/No string from
        ''' YesNo_ComboBox.
        ''' </summary>
        <Category(DB_FIELD_PROPERTIES), [ReadOnly](True), PropertyOrderAttribute(10), DisplayName("Full text search"), Description(CONST_FULLTEXT), TypeConverter(GetType(YesNo_ComboBox))> _
        Public Property FullText() As String
            Get
                Return _fullText
            End Get
            Set(ByVal Value As String)
                _fullText = Value
            End Set
        End Property

        ''' <summary>
        ''' The constructor does no work. All initial state comes from the field initializers, and
        ''' the shared flags keep whatever values they already had.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class
End Namespace
