' Provides the formula-editing panels for a column's Initialize Reading/Updating Record, Validate
' Inserting/Updating Record and label-text settings, plus the drop-down converters used by the
' column property grid. Each panel derives from GenericDatabaseFormulaPanel and overrides the
' attribute names and defaults through which the base panel reads and writes a formula and its
' Apply flag on the column definition held in _colDefinition. The default formula is computed from
' that column definition, stripping leading '=' signs or quoting plain text so the editor always
' receives a bare expression. A right-click in the formula box builds the current table's unique
' name from the tree selection and hands it to FormulaTabInDatabasesTab.SetDatabaseContextMenu
' with panel-specific flags. The converters feed the property grid fixed or shared lists of
' suggested values.
Imports GalvaVik.Designer
Imports GalvaVik.Designer.ExpressionBuilder
Imports System.Data.Odbc
Imports System.Security.Permissions
Imports GalvaVik.Designer.Autocomplete
Imports GoldParser
Imports ActiproSoftware.SyntaxEditor
Imports ActiproSoftware.Utilities
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.TableProperties

Namespace DesignerUI

#Region "InitializeReadingRecordFormulaPanel"
''' <summary>
''' Panel editing the column's InitializeReadingRecordFormula; its Apply flag defaults to off.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class InitializeReadingRecordFormulaPanel
    Inherits GenericDatabaseFormulaPanel
    ''' <summary>
    ''' Reads the shared TablePropertiesPage.fieldProperties at construction, so the label reflects
    ''' whichever field was selected when the panel was created.
    ''' </summary>
    Public Sub New()
        If (TablePropertiesPage.fieldProperties IsNot Nothing) Then
            Try
                ' Only non-text, non-binary validation types get a type hint; for String, Very
                ' Large String, Binary and Image the label keeps its designer text.
                If (TablePropertiesPage.fieldProperties.ValidationType <> "String" _
                    AndAlso TablePropertiesPage.fieldProperties.ValidationType <> "Very Large String" _
                    AndAlso TablePropertiesPage.fieldProperties.ValidationType <> "Binary" _
                    AndAlso TablePropertiesPage.fieldProperties.ValidationType <> "Image") Then

                    ' For example, a ValidationType of "Integer" produces "Formula: (must evaluate
                    ' to Integer)".
                    Label1.Text = "Formula: (must evaluate to " & TablePropertiesPage.fieldProperties.ValidationType & ")"

                End If
            Catch ex As Exception
                ' If reading ValidationType throws, the label falls back to the plain caption
                ' rather than letting the constructor fail.
                Label1.Text = "Formula:"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The base panel uses this name to read and store the Apply flag on the column definition.
    ''' </summary>
    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "ApplyInitializeReadingRecord"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "InitializeReadingRecordFormula"
        End Get
    End Property

    ''' <summary>
    ''' Supplies the initial editor text from the stored formula, via getDefaultValueFormula.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return getDefaultValueFormula()
        End Get
    End Property

    ''' <summary>
    ''' A new column starts with this formula not applied.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string when no column definition is attached yet, so callers never receive
    ''' Nothing.
    ''' </summary>
    Public Function getDefaultValueFormula() As String
        If (Me._colDefinition IsNot Nothing) Then
            ' TrimStart drops every leading '=' and space, then Trim removes trailing blanks; "= A
            ' + 1 " becomes "A + 1", and "==x" becomes "x".
            Return Me._colDefinition.InitializeReadingRecordFormula.TrimStart(New Char() {"="c, " "c}).Trim()

        End If
        Return ""
    End Function

    ''' <summary>
    ''' False both when no column is attached and when the column's flag is off.
    ''' </summary>
    Public Function IsApplyInitializeReadingRecord() As Boolean
        Return (Me._colDefinition IsNot Nothing AndAlso _
                Me._colDefinition.ApplyInitializeReadingRecord)
    End Function

    ''' <summary>
    ''' Only a right mouse button opens the menu; other clicks pass through untouched.
    ''' </summary>
    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            ' Expects the tree's current selection to be a DesignerTreeNode whose parent carries
            ' the table in its Tag; otherwise the cast or the Parent.Tag access throws.
            Dim mwa As DesignerTreeNode = CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            Dim isCurrent As Boolean = True
            Dim forAutoComplete As Boolean = False
            Dim showColumns As Boolean = True
            Dim showOperators As Boolean = False

            ' The table's unique name is built from the parent node's Tag plus its
            ' schema-and-table name, with an empty string for the middle argument.
            Dim tableName As String = TableNamingManager.GetTableUniqueName(mwa.Parent.Tag.ToString(), "", TableNamingManager.GetSchemaAndTableName(mwa.Parent))

            ' With isCurrent and showColumns on and showOperators off, the menu is built for the
            ' current table's columns without operators.
            FormulaTabInDatabasesTab.SetDatabaseContextMenu(Me._colDefinition, _
                Me.tbFormula, tableName, isCurrent, forAutoComplete, showColumns, showOperators, False)
        End If
    End Sub

End Class
#End Region

#Region "InitializeUpdatingRecordFormulaPanel"
''' <summary>
''' Panel editing the column's InitializeUpdatingRecordFormula; its Apply flag defaults to off.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class InitializeUpdatingRecordFormulaPanel
    Inherits GenericDatabaseFormulaPanel
    ''' <summary>
    ''' Uses the same ValidationType check as the reading-record panel, so String, Very Large
    ''' String, Binary and Image keep the plain caption.
    ''' </summary>
    Public Sub New()
        If (TablePropertiesPage.fieldProperties IsNot Nothing) Then
            Try
                If (TablePropertiesPage.fieldProperties.ValidationType <> "String" _
                    AndAlso TablePropertiesPage.fieldProperties.ValidationType <> "Very Large String" _
                    AndAlso TablePropertiesPage.fieldProperties.ValidationType <> "Binary" _
                    AndAlso TablePropertiesPage.fieldProperties.ValidationType <> "Image") Then

                    Label1.Text = "Formula: (must evaluate to " & TablePropertiesPage.fieldProperties.ValidationType & ")"

                End If
            Catch ex As Exception
                Label1.Text = "Formula:"
            End Try
        End If
    End Sub

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "ApplyInitializeUpdatingRecord"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "InitializeUpdatingRecordFormula"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return getDefaultValueFormula()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Function getDefaultValueFormula() As String
        If (Me._colDefinition IsNot Nothing) Then
            ' The stored formula is returned exactly as held, with no trimming of '=' or spaces.
            Return Me._colDefinition.InitializeUpdatingRecordFormula

        End If
        Return ""
    End Function

    ''' <summary>
    ''' False both when no column is attached and when its ApplyInitializeUpdatingRecord flag is
    ''' off.
    ''' </summary>
    Public Function IsApplyInitializeUpdatingRecord() As Boolean
        Return (Me._colDefinition IsNot Nothing AndAlso _
                Me._colDefinition.ApplyInitializeUpdatingRecord)
    End Function

    ''' <summary>
    ''' Same right-click flow and flags as the reading-record panel: current table, columns shown,
    ''' operators hidden.
    ''' </summary>
    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            Dim mwa As DesignerTreeNode = CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            Dim isCurrent As Boolean = True
            Dim forAutoComplete As Boolean = False
            Dim showColumns As Boolean = True
            Dim showOperators As Boolean = False

            Dim tableName As String = TableNamingManager.GetTableUniqueName(mwa.Parent.Tag.ToString(), "", TableNamingManager.GetSchemaAndTableName(mwa.Parent))

            FormulaTabInDatabasesTab.SetDatabaseContextMenu(Me._colDefinition, _
                Me.tbFormula, tableName, isCurrent, forAutoComplete, showColumns, showOperators, False)
        End If
    End Sub
End Class

#End Region


#Region "LabelText"
''' <summary>
''' Panel editing the column's display label, stored in DefaultUiName, as a formula; the label text
''' is always presented as an expression.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class LabelTextFormulaPanel
    Inherits GenericDatabaseFormulaPanel
    ''' <summary>
    ''' Unlike the record panels, this constructor leaves the label caption as designed.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "ApplyLabelText"
        End Get
    End Property

    ''' <summary>
    ''' The formula is read and written through the column's DefaultUiName attribute.
    ''' </summary>
    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "DefaultUiName"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return getLabelTextFormula()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Converts the stored label into a formula expression; returns an empty string when no column
    ''' is attached.
    ''' </summary>
    Public Function getLabelTextFormula() As String

        If Not Me._colDefinition Is Nothing Then
            ' The marker "%LANRODEX_DEFAULT%" means no label was chosen, so one is derived from the
            ' column's UniqueName and wrapped in quotes as a string-literal formula.
            If Me._colDefinition.DefaultUiName = "%LANRODEX_DEFAULT%" Then

                'convert DBName into UIName
                Return """" & CommonUtils.ConvertDBNameToUIName(Me._colDefinition.UniqueName, True) & """"

            Else
                ' Non-user-defined names are always quoted, so "Customer Name" becomes "\"Customer
                ' Name\"".
                If (Not Me._colDefinition.IsDefaultUINameUserDefined) Then
                    ' Legacy -- it was in string. Turn that into formula.
                    Return """" + Me._colDefinition.DefaultUiName.TrimStart(New Char() {"="c, " "c}).Trim() + """"
                Else
                    ' This is truely a formula.
                    If (Me._colDefinition.DefaultUiName.Trim().StartsWith("=")) Then
                        ' A user-defined value starting with '=' is a real formula: "=Upper(x)"
                        ' becomes "Upper(x)".
                        Return Me._colDefinition.DefaultUiName.TrimStart(New Char() {"="c, " "c}).Trim()
                    Else
                        ' A user-defined value without '=' is quoted as a string literal: "Total"
                        ' becomes "\"Total\"".
                        Return """" + Me._colDefinition.DefaultUiName.TrimStart(New Char() {"="c, " "c}).Trim() + """"
                    End If
                End If
            End If

        End If
        Return ""
    End Function

    ''' <summary>
    ''' Right-click menu for the label formula, built for the same table as the other panels.
    ''' </summary>
    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            Dim mwa As DesignerTreeNode = CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            ' Here isCurrent, showColumns and showOperators are all off, so the menu is not built
            ' around the current table's columns or its operators.
            Dim isCurrent As Boolean = False
            Dim forAutoComplete As Boolean = False
            Dim showColumns As Boolean = False
            Dim showOperators As Boolean = False

            Dim tableName As String = TableNamingManager.GetTableUniqueName(mwa.Parent.Tag.ToString(), "", TableNamingManager.GetSchemaAndTableName(mwa.Parent))

            FormulaTabInDatabasesTab.SetDatabaseContextMenu(Me._colDefinition, _
                Me.tbFormula, tableName, isCurrent, forAutoComplete, showColumns, showOperators, False)
        End If
    End Sub

End Class
#End Region

#Region "ValidateInsertingRecordFormulaPanel"
''' <summary>
''' Panel editing the column's ValidateInsertingRecordFormula; its Apply flag defaults to off and
''' its label keeps the designer caption.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class ValidateInsertingRecordFormulaPanel
    Inherits GenericDatabaseFormulaPanel
    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "ApplyValidateInsertingRecord"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "ValidateInsertingRecordFormula"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return getDefaultValueFormula()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Strips leading '=' and spaces and trailing blanks, giving an empty string when no column is
    ''' attached.
    ''' </summary>
    Public Function getDefaultValueFormula() As String
        If (Me._colDefinition IsNot Nothing) Then
            Return Me._colDefinition.ValidateInsertingRecordFormula.TrimStart(New Char() {"="c, " "c}).Trim()

        End If
        Return ""
    End Function

    ''' <summary>
    ''' False both when no column is attached and when its ApplyValidateInsertingRecord flag is off.
    ''' </summary>
    Public Function IsApplyValidateInsertingRecord() As Boolean
        Return (Me._colDefinition IsNot Nothing AndAlso _
                Me._colDefinition.ApplyValidateInsertingRecord)
    End Function

    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            Dim mwa As DesignerTreeNode = CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            Dim isCurrent As Boolean = True
            Dim forAutoComplete As Boolean = False
            Dim showColumns As Boolean = True
            ' Validation panels are the ones that enable operators in the context menu, alongside
            ' current-table columns.
            Dim showOperators As Boolean = True

            Dim tableName As String = TableNamingManager.GetTableUniqueName(mwa.Parent.Tag.ToString(), "", TableNamingManager.GetSchemaAndTableName(mwa.Parent))

            FormulaTabInDatabasesTab.SetDatabaseContextMenu(Me._colDefinition, _
                Me.tbFormula, tableName, isCurrent, forAutoComplete, showColumns, showOperators, False)
        End If
    End Sub

End Class
#End Region

#Region "ValidateUpdatingRecordFormulaPanel"
''' <summary>
''' Panel editing the column's ValidateUpdatingRecordFormula; it matches the inserting-record panel
''' apart from the attribute names.
''' </summary>
<System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Friend Class ValidateUpdatingRecordFormulaPanel
    Inherits GenericDatabaseFormulaPanel
    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property ApplyAttributeName() As String
        Get
            Return "ApplyValidateUpdatingRecord"
        End Get
    End Property

    Public Overrides ReadOnly Property FormulaName() As String
        Get
            Return "ValidateUpdatingRecordFormula"
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultFormulaValue() As String
        Get
            Return getDefaultValueFormula()
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Function getDefaultValueFormula() As String
        If (Me._colDefinition IsNot Nothing) Then
            ' "= x > 0" becomes "x > 0".
            Return Me._colDefinition.ValidateUpdatingRecordFormula.TrimStart(New Char() {"="c, " "c}).Trim()

        End If
        Return ""
    End Function

    Public Function IsApplyValidateUpdatingRecord() As Boolean
        Return (Me._colDefinition IsNot Nothing AndAlso _
                Me._colDefinition.ApplyValidateUpdatingRecord)
    End Function

    Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
        If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
            Dim mwa As DesignerTreeNode = CType(MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
            Dim isCurrent As Boolean = True
            Dim forAutoComplete As Boolean = False
            Dim showColumns As Boolean = True
            ' Operators and current-table columns are both offered, as in the inserting-record
            ' validation panel.
            Dim showOperators As Boolean = True

            Dim tableName As String = TableNamingManager.GetTableUniqueName(mwa.Parent.Tag.ToString(), "", TableNamingManager.GetSchemaAndTableName(mwa.Parent))

            FormulaTabInDatabasesTab.SetDatabaseContextMenu(Me._colDefinition, _
                Me.tbFormula, tableName, isCurrent, forAutoComplete, showColumns, showOperators, False)
        End If
    End Sub

End Class
#End Region

End Namespace

Namespace DesignerUI.TableProperties

    ''' <summary>
    ''' Property-grid converter offering display formats as suggestions while still allowing free
    ''' text.
    ''' </summary>
    Class DisplayFormatComboBox : Inherits System.ComponentModel.StringConverter

        ''' <summary>
        ''' Returning True makes the property grid show a drop-down of standard values.
        ''' </summary>
        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' False lets the user type a value that is not in the list.
        ''' </summary>
        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return False
        End Function

        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' The shared list is created on first use, so the drop-down is empty instead of
            ' failing when nothing has been added.
            If (FieldProperties.displayFormatArrayList Is Nothing) Then
                FieldProperties.displayFormatArrayList = New System.Collections.ArrayList()
            End If
            ' ToArray copies the current contents, so later changes to the shared list do not
            ' alter a collection already returned.
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(FieldProperties.displayFormatArrayList.ToArray())
        End Function
    End Class

    ''' <summary>
    ''' Converter offering a fixed tri-state choice for Yes/No properties, with free text still
    ''' allowed.
    ''' </summary>
    Class YesNoDefaultComboBox : Inherits System.ComponentModel.StringConverter

        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return False
        End Function

        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' A new array is built on each call, in the order Default, Yes, No.
            Dim ynd() As String = {"Default", "Yes", "No"}
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(ynd)
        End Function
    End Class

    ''' <summary>
    ''' Converter offering storage formats from the shared FieldProperties list, with free text
    ''' still allowed.
    ''' </summary>
    Class StorageFormatComboBox : Inherits System.ComponentModel.StringConverter

        Public Overloads Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return True
        End Function

        Public Overloads Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
            Return False
        End Function

        Public Overloads Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
            ' Created on first use, like the display-format list.
            If (FieldProperties.storageFormatArrayList Is Nothing) Then
                FieldProperties.storageFormatArrayList = New System.Collections.ArrayList()
            End If
            Return New System.ComponentModel.TypeConverter.StandardValuesCollection(FieldProperties.storageFormatArrayList.ToArray())
        End Function
    End Class


    ''' <summary>
    ''' Holds shared option strings.
    ''' </summary>
    Class GlobalClass
        ''' <summary>
        ''' The declared upper bound is 0, so the array starts with exactly one element, Nothing.
        ''' </summary>
        Friend Shared OptionStringArray(0) As String
    End Class

End Namespace
