' Presents a quick-selector field to the property grid, combining values derived from the
' ComponentAttributeGroup with a few settings stored on this object. The selector page location is
' the most involved entry. An explicitly stored path wins; otherwise the getter walks from the
' group's populate source, or its own table and field, to the linked schema table, following an
' explicit foreign key when one is in use, and returns that table's QSPath. Assigning a path
' validates it through DeploymentTools unless the designer reports that the grid's selected
' control is changing. Validator entries use name-prefixed passthrough keys on the group.
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.ComponentModel.Design.Serialization
Imports System.Reflection
Imports System.Resources
Imports BaseClasses.Web.UI.WebControls
Imports GalvaVik.Designer
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI.Controls
    <Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Public Class FieldValue_QuickSelector
        Inherits QuickSelector

        ''' <summary>
        ''' Source for every derived entry. It must be set by the constructor before the grid reads
        ''' anything.
        ''' </summary>
        Private comp As ComponentAttributeGroup
        <Category("[Application generation]"), _
         Description("The type of control to display."), _
         DefaultValue("RadioButtonList"), _
         DisplayName("Control type"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property ControlType() As Object
            Get
                ' Constant text. Assignments are dropped.
                Return "QuickSelector"
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <Category("[Application generation]"), _
        Description("A semi-colon (';') separated list of permitted security role names."), _
         DisplayName("Security"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property Security() As Object
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <Category("[Application generation]"), _
        Description("Additional user-defined properties passed through to the generated ASP.NET controls."), _
         DisplayName("Custom properties"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property CustomAttributes() As Object
            Get
                Return ""
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         DisplayName("Database field"), _
         Description("Database field where the value is to be saved.")> _
        Public Overloads Property [TableField]() As Object
            Get
                ' Returns the prompt when either name is empty. Only a complete pair is passed to
                ' TableNamingManager.
                If comp.TableName = "" OrElse comp.FieldName = "" Then
                    Return "<Please Select>"
                End If
                Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
            End Get
            Set(ByVal Value As Object)
            End Set
        End Property
        <SpecialNaming()> _
        <Description("Indicates that the field is required and an application user must provide a value for the field."), _
         Category("[Validator]"), _
         DisplayName("Required"), _
         TypeConverter(GetType(System.ComponentModel.BooleanConverter))> _
        Public Property RequiredValidator() As Object
            Get
                ' For a component named "Field1" this reads the key
                ' "Field1RequiredFieldValidator:Enabled".
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Enabled", True, "")
            End Get
            Set(ByVal Value As Object)
                ' CStr converts the BooleanConverter result to "True" or "False" before it is
                ' stored under the getter's key.
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Enabled", CStr(Value))
            End Set
        End Property
        <SpecialNaming()> _
        <Description("Message displayed on the web page when an incorrect value is entered."), _
         Category("[Validator]"), _
         DisplayName("Text")> _
        Public Property RequiredText() As String
            Get
                Return comp.GetPropertyString(comp.Name & "RequiredFieldValidator:Text", True, "")
            End Get
            Set(ByVal Value As String)
                PropertyGridUtils.UpdatePassthroughAttributes(comp, comp.Name & "RequiredFieldValidator:Text", Value)
            End Set
        End Property

        ''' <summary>
        ''' Holds only an explicitly assigned path. While it stays empty, the getter derives a path
        ''' from the schema instead.
        ''' </summary>
        Private _RedirectURL As String = ""
        <Category("[Application generation]"), _
         Description("Specifies the location of the associated Quick Selector page."), _
         DisplayName("Quick Selector file name"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property RedirectURL() As String
            Get
                ' A stored path short-circuits the schema lookup entirely.
                If _RedirectURL <> "" Then Return _RedirectURL

                Dim tableName As String = comp.GetPropertyString("InternalUse:PopulateFrom", True, "")
                Dim fieldName As String = comp.GetPropertyString("INternalUse:PopulateValue", True, "")
                ' Both populate keys must be non-empty. If either is missing, the component's own
                ' table and field are used instead.
                If tableName = "" OrElse fieldName = "" Then
                    tableName = comp.TableName
                    fieldName = comp.FieldName
                End If
                If tableName <> "" AndAlso fieldName <> "" Then
                    Dim tdef As GalvaVik.Designer.SchemaManagement.XmlTableDefinition = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                    If tdef IsNot Nothing Then
                        Dim col As ColumnDefinition = tdef.GetColumnByAnyName(fieldName)
                        If col IsNot Nothing Then
                            ' When the column takes part in at least one in-use explicit foreign
                            ' key, the path comes from the referenced table. For example, an
                            ' order's customer column with such a key yields the customer table's
                            ' QSPath.
                            If col.GetInUsedFKs(SchemaManagement.Common.SchemaMgr, False, ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                                tdef = SchemaManagement.Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(col.ForeignKeyTable)
                            End If
                            ' If the referenced table is not linked, nothing is returned here and
                            ' the getter falls through to the empty stored path.
                            If tdef IsNot Nothing Then Return tdef.QSPath
                        End If
                    End If
                End If
                ' Reached when any lookup step fails. The stored field is empty on this path, so
                ' the result is "".
                Return _RedirectURL
            End Get
            Set(ByVal value As String)
                ' Validation is skipped while the grid is switching selected controls, so a value
                ' pushed during that switch is stored unchecked.
                If Not Main.MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertyGridSelectedControlChanging Then
                    DeploymentTools.ValidateQuickSelectorFilePath(value, "", True)
                End If
                ' Stored whether or not validation ran. If the validator throws, this line is not
                ' reached.
                _RedirectURL = value
            End Set
        End Property

        <Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         DisplayName("Index field"), _
         Description("Database field from which value is populated")> _
        Public Property IndexField() As Object
            Get
                Dim tableDef As XmlTableDefinition, colDef As ColumnDefinition
                ' The helper fills both definitions from comp and the current schema manager, and
                ' either may stay Nothing.
                QueryWizardFieldStep.GetSelectedTableDefAndColDef(tableDef, colDef, comp, SchemaManagement.Common.SchemaMgr)
                If tableDef Is Nothing OrElse colDef Is Nothing Then Return ""
                ' Uses the column's display name rather than comp.FieldName as TableField does, so
                ' the two entries can show different text for the same column.
                Return TableNamingManager.GetFieldDisplayText(tableDef.TableName, colDef.DisplayName)
            End Get
            Set(ByVal value As Object)
            End Set
        End Property

        ''' <summary>
        ''' Stored as entered text and not shared with comp.
        ''' </summary>
        Private _FieldMaxLength As String = ""
        <Description("The maximum number of characters displayed for a text field, limiting the display of long ‘note’ fields."), _
        Category("[Formatting]"), _
         DefaultValue("Default"), _
         DisplayName("Maximum display length")> _
        Public Property FieldMaxLength() As String
            Get
                Return _FieldMaxLength
            End Get
            Set(ByVal value As String)
                _FieldMaxLength = value
            End Set
        End Property


        ''' <summary>
        ''' Requires a non-null group, because every derived getter dereferences it.
        ''' </summary>
        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub
    End Class

End Namespace
