' Describes a quick-selector filter for the property grid, deriving most rows from the
' ComponentAttributeGroup given to the constructor and from the schema manager in
' Common.SchemaMgr. RedirectURL does the most work. An explicitly stored path wins; otherwise the
' getter resolves the populating table and field and, when the column has an explicit in-use
' foreign key, moves to the referenced table before returning that table's QSPath. Its setter runs
' new paths through DeploymentTools unless the block editor reports that the grid's selected
' control is changing. IndexField asks QueryWizardFieldStep for the selected table and column and
' formats them for display.
Imports GalvaVik.Designer.Cdf
Imports GalvaVik.Designer
Imports System.ComponentModel
Imports GalvaVik.Designer.SchemaManagement
Imports GalvaVik.DesignerUI.Main

Namespace DesignerUI.Controls

    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Public Class FieldFilter_QuickSelector
        Inherits BaseClasses.Web.UI.WebControls.QuickSelector

        ''' <summary>
        ''' Attribute group passed to the constructor; RedirectURL, IndexField and the other derived
        ''' rows all read from it.
        ''' </summary>
        Dim comp As ComponentAttributeGroup

        Public Sub New(ByVal comp As ComponentAttributeGroup)
            Me.comp = comp
        End Sub

        ''' <summary>
        ''' The getter always returns "QuickSelector", and the setter discards its value.
        ''' </summary>
        <DisplayName("Control type"), _
         DefaultValue("DropDownList"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("The type of control to display.")> _
        Public Property ControlType()
            Get
                Return "QuickSelector"
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Security text is rebuilt from comp on every read; assignments are dropped.
        ''' </summary>
        <DisplayName("Security"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("A semi-colon (';') separated list of permitted security role names.")> _
        Public Property Security()
            Get
                Return PropertyGridUtils.GetSecurityText(comp)
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Shows empty text no matter what is assigned.
        ''' </summary>
        <DisplayName("Custom properties"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Category("[Application generation]"), _
         Description("Additional user-defined properties passed through to the generated ASP.NET controls.")> _
        Public Property CustomAttributes()
            Get
                Return ""
            End Get
            Set(ByVal value)
            End Set
        End Property

        <DisplayName("Field to filter"), _
          Category("[Application generation]"), _
          Description("The database field to filter."), _
          Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property TableField()
            Get
                ' Shows the placeholder when either name is missing; otherwise TableNamingManager
                ' builds the display text.
                If (comp.TableName = "" OrElse comp.FieldName = "") Then
                    Return "<Please Select>"
                Else
                    Return TableNamingManager.GetFieldDisplayText(comp.TableName, comp.FieldName)
                End If
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Operator text starts empty. Choices come from FilterOperatorConverter, and the setter
        ''' keeps whatever is chosen.
        ''' </summary>
        Dim _FilterOperator As String = ""
        <DisplayName("Filter operator"), DefaultValue("="), _
          TypeConverter(GetType(FilterOperatorConverter)), _
          Category("[Application generation]"), _
          Description("The filtering operation to apply.")> _
        Public Property FilterOperator() As String
            Get
                Return _FilterOperator
            End Get
            Set(ByVal value As String)
                _FilterOperator = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the chosen text from SelectorModeConverter without checking it.
        ''' </summary>
        Dim _SelectionMode As String = ""
        <DisplayName("SelectionMode"), DefaultValue("="), _
          TypeConverter(GetType(SelectorModeConverter)), _
          Category("[Application generation]"), _
          Description("Selection mode for the list.")> _
        Public Property SelectionMode() As String
            Get
                Return _SelectionMode
            End Get
            Set(ByVal value As String)
                _SelectionMode = value
            End Set
        End Property

        ''' <summary>
        ''' Holds only an explicitly set path. While it is empty, the getter derives a path on each
        ''' read and never stores the result.
        ''' </summary>
        Dim _RedirectURL As String = ""
        <DisplayName("Quick Selector file name"), _
         Category("[Application generation]"), _
         Description("Specifies the location of the associated Quick Selector page."), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor))> _
        Public Property RedirectURL() As String
            Get
                If _RedirectURL <> "" Then
                    Return _RedirectURL
                Else
                    ' The internal populate-source settings are read first. If either of them is
                    ' empty, both fall back to the component's own table and field, so a half-set
                    ' pair is never mixed with the component's names. For example, PopulateFrom
                    ' "Orders" with an empty PopulateValue uses comp.TableName and comp.FieldName
                    ' instead.
                    Dim tableName As String = comp.GetPropertyString("InternalUse:PopulateFrom", True, "")
                    Dim fieldName As String = comp.GetPropertyString("INternalUse:PopulateValue", True, "")

                    If tableName = "" OrElse fieldName = "" Then
                        tableName = comp.TableName
                        fieldName = comp.FieldName
                    End If
                    ' The schema is searched only when both names are known; otherwise control
                    ' drops to the final return.
                    If tableName <> "" AndAlso fieldName <> "" Then
                        Dim parentTable As XmlTableDefinition = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(tableName)
                        If Not parentTable Is Nothing Then
                            Dim col As ColumnDefinition = parentTable.GetColumnByAnyName(fieldName)
                            If Not col Is Nothing Then
                                ' When the column has one or more explicit in-use foreign keys,
                                ' the path comes from the table that ForeignKeyTable names, not
                                ' from the column's own table.
                                If col.GetInUsedFKs(Common.SchemaMgr, False, ForeignKey.ForeignKeyType.Explicit).Count > 0 Then
                                    parentTable = Common.SchemaMgr.GetCurrentlyLinkedTableDefinition(col.ForeignKeyTable)
                                End If
                                Return parentTable.QSPath
                            End If
                        End If
                    End If
                    ' Reached when a name is missing, the table is not linked, or the column is
                    ' not found. _RedirectURL is empty on this branch, so the row shows empty
                    ' text.
                    Return _RedirectURL
                End If
            End Get
            Set(ByVal value As String)
                ' The path check is skipped while the block editor reports that the grid's
                ' selected control is changing; otherwise the new value goes through
                ' ValidateQuickSelectorFilePath first.
                If Not MainForm.Instance.CurrentDesignAndPreviewPage.blockEditor.PropertyGridSelectedControlChanging Then
                    DeploymentTools.ValidateQuickSelectorFilePath(value, "", True)
                End If

                ' A non-empty stored value is returned verbatim from then on, and storing ""
                ' brings back the derived path.
                _RedirectURL = value
            End Set
        End Property


        <DisplayName("Index field"), _
         Category("[Application generation]"), _
         Editor(GetType(PropertyUITypeEditor), GetType(System.Drawing.Design.UITypeEditor)), _
         Description("Database field from which value is populated")> _
        Public Property IndexField()
            Get
                Dim tableDef As XmlTableDefinition
                Dim colDef As ColumnDefinition
                ' tableDef and colDef start as Nothing and are checked after this call. If either
                ' is still Nothing the row shows "", otherwise it shows the table name with the
                ' column's DisplayName.
                QueryWizardFieldStep.GetSelectedTableDefAndColDef(tableDef, colDef, comp, Common.SchemaMgr)
                If (tableDef Is Nothing OrElse colDef Is Nothing) Then
                    Return ""
                Else
                    Return TableNamingManager.GetFieldDisplayText(tableDef.TableName, colDef.DisplayName)
                End If
            End Get
            Set(ByVal value)
            End Set
        End Property

        ''' <summary>
        ''' Stored as text and not parsed here; it starts empty even though "Default" is the
        ''' declared default.
        ''' </summary>
        Dim _FieldMaxLength As String = ""
        <DefaultValue("Default"), _
         Category("[Formatting]"), _
         DisplayName("Maximum display length"), _
         Description("The maximum number of characters displayed for a text field, limiting the display of long ‘note’ fields.")> _
        Public Property FieldMaxLength() As String
            Get
                Return _FieldMaxLength
            End Get
            Set(ByVal value As String)
                _FieldMaxLength = value
            End Set
        End Property

    End Class

End Namespace
