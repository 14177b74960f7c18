' Describes a gallery panel for a property grid. It wraps the component's ComponentAttributeGroup
' and reads the security text and data-source table from it. Row count, column count and the
' hide-until-searched flag are auto-properties that start empty and live only in this object. It
' reports itself as a "Table" control, shows a fixed "SELECT ..." text for the query, and keeps
' its ID apart from comp.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports System.ComponentModel

Namespace DesignerUI.Controls
    ''' <summary>
    ''' Inherits no web control, so the grid sees only these members.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class Gallery
        Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' Group read by Security and Table.
        ''' </summary>
        Private comp As ComponentAttributeGroup

        ''' <summary>
        ''' Constant "Table", equal to its DefaultValue.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            DefaultValue("Table"), DisplayName("Control type"), _
            Description("The type of control to display.")> _
        Public ReadOnly Property ControlType() As Object
            Get
                Return "Table"
            End Get
        End Property

        ''' <summary>
        ''' Role text from PropertyGridUtils; the empty setter leaves comp unchanged.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
            Description("A semi-colon (';') separated list of permitted security role names."), _
            DisplayName("Security")> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Always "", since assignments are dropped.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
            Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
            DisplayName("Custom properties")> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Read-only. The display call receives the unique table name that GetTableUniqueName
        ''' returns for comp.TableName, not the raw name.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            Description("Data Source Table"), _
            DisplayName("Data source table")> _
        Public ReadOnly Property Table() As Object
            Get
                Return GalvaVik.Designer.TableNamingManager.GetDatabaseAndTableDisplayText(GalvaVik.Designer.TableNamingManager.GetTableUniqueName(Me.comp.TableName))
            End Get
        End Property

        ''' <summary>
        ''' Int32Converter parses the grid's text into an Integer. The value starts as "", unlike
        ''' its DefaultValue of "10".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            TypeConverter(GetType(System.ComponentModel.Int32Converter)), _
           DefaultValue("10"), DisplayName("Number of rows"), _
           Description("The default number of rows to display within the table at one time.")> _
          Public Property PageSize() As Object = ""

        ''' <summary>
        ''' Same as PageSize, with a DefaultValue of "4"; starts as "".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            TypeConverter(GetType(System.ComponentModel.Int32Converter)), _
           DefaultValue("4"), DisplayName("Number of columns"), _
           Description("The default number of columns to display within the table")> _
          Public Property NumberOfColumns() As Object = ""

        ''' <summary>
        ''' True/False choice from BooleanConverter; starts as "" rather than "False".
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            TypeConverter(GetType(System.ComponentModel.BooleanConverter)), _
           DefaultValue("False"), DisplayName("Hide until searched"), _
           Description("Controls whether the table’s data grid is initially displayed when the panel is rendered on the screen.")> _
          Public Property HideDataUntilSearched() As Object = ""

        ''' <summary>
        ''' Always shows the literal "SELECT ..." regardless of comp; the setter keeps nothing.
        ''' </summary>
        <CategoryAttribute("[Application generation]"), _
            Description("The SQL query used to generate the panel’s displayed results."), _
            DisplayName("SQL query"), _
System.ComponentModel.Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property WhereClause() As Object
            Get
                Return "SELECT ..."
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Shown as "(ID)" and kept in _Name. Unlike the other members, it neither reads nor writes
        ''' comp.
        ''' </summary>
        <Description("Programmatic name of the control."), _
                DisplayName("(ID)")> _
        Public Property ID() As String
            Get
                Return _Name
            End Get
            Set(ByVal Value As String)
                _Name = Value
            End Set
        End Property
        ''' <summary>
        ''' Backing field for ID; starts empty.
        ''' </summary>
        Private _Name As String = ""
    End Class
End Namespace
