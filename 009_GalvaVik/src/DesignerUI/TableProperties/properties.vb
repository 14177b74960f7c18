' Data classes shown in the designer's property grid, whose attributes supply each row's category,
' label, description, order and read-only state. DatabaseProperties shows a connection name and
' provider name that are read-only, and a connection string that can be edited. DisplayProperties
' reacts to edits of that string. FieldPropertiesWithMappedField adds one read-only row to the
' inherited field properties, edited through FieldPropertiesMapField.
Imports System
Imports System.ComponentModel
Imports href.Controls.PropGridEx

Namespace DesignerUI.TableProperties
''' <summary>
''' The type converter attached here applies the PropertyOrderAttribute numbers given on each
''' property.
''' </summary>
<Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> <TypeConverter(GetType(href.Controls.PropGridEx.PropertySorter))> Public Class DatabaseProperties

    Public Sub New()
        MyBase.New()
    End Sub

    Private Const CONNECTION_STRING_CATEGORY As String = "Connection string"
    Private Const ConnectionName_DESCRIPTION As String = "The name of the connection key for this database in the application’s Web.config file."
    Private Const ConnectionString_DESCRIPTION As String = "The database connection string in the application’s Web.config file."
    Private Const ProviderName_DESCRIPTION As String = "The database provider name in the application’s Web.config file."

    Private _connectionName As String
    Private _connectionString As String
    Private _providerName As String

    <PropertyOrderAttribute(1), CategoryAttribute(CONNECTION_STRING_CATEGORY), [ReadOnly](True), DisplayName("Connection name"), Description(ConnectionName_DESCRIPTION)> _
    Public Property ConnectionName() As String
        Get
            Return _connectionName
        End Get
        Set(ByVal value As String)
            _connectionName = value
        End Set
    End Property
    <PropertyOrderAttribute(2), CategoryAttribute(CONNECTION_STRING_CATEGORY), [ReadOnly](False), DisplayName("Connection string"), Description(ConnectionString_DESCRIPTION)> _
    Public Property ConnectionString() As String
        Get
            Return _connectionString
        End Get
        Set(ByVal value As String)
            _connectionString = value
        End Set
    End Property
    <PropertyOrderAttribute(3), CategoryAttribute(CONNECTION_STRING_CATEGORY), [ReadOnly](True), DisplayName("Provider name"), Description(ProviderName_DESCRIPTION)> _
    Public Property ProviderName() As String
        Get
            Return _providerName
        End Get
        Set(ByVal value As String)
            _providerName = value
        End Set
    End Property

End Class

Public Class FieldPropertiesWithMappedField
    Inherits FieldProperties

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Starts with seven tab characters before the visible text, so the category name differs from
    ''' plain "Database Synchronization".
    ''' </summary>
    Private Const MAPPED_FIELD_CATEGORY As String = vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & vbTab & "Database Synchronization"
    Private Const MAPPED_FIELD As String = "Identifies the previous name of this field."

    ''' <summary>
    ''' Starts as "" rather than Nothing, so the getter returns an empty string until a value is
    ''' set.
    ''' </summary>
    Private _mappedField As Object = ""

    ''' <summary>
    ''' Marked read-only, yet given FieldPropertiesMapField as its UITypeEditor.
    ''' </summary>
    <CategoryAttribute(MAPPED_FIELD_CATEGORY), DisplayName("Map field to"), PropertyOrderAttribute(1), Description(MAPPED_FIELD), [ReadOnly](True), Editor(GetType(FieldPropertiesMapField), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property MappedField() As Object
        Get
            Return _mappedField
        End Get
        Set(ByVal value As Object)
            _mappedField = value
        End Set
    End Property

End Class

End Namespace
