' Provides the formula panel that initializes a column when a record is inserted. The constructor
' relabels the formula box with the type the result must evaluate to, except for string, binary
' and image types. The default formula is the column definition's stored insert formula, with its
' leading "=" and spaces removed. IsApplyInitializeInsertingRecord reports the stored Apply flag.
' A right-click opens a database context menu for the table above the selected tree node.
Option Explicit On
Option Strict Off

Imports GalvaVik.Designer
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Class InitializeInsertingRecordFormulaPanel
        Inherits GenericDatabaseFormulaPanel


        Public Sub New()
            ' Without field properties on the page, the label keeps its designed text.
            If TableProperties.TablePropertiesPage.fieldProperties IsNot Nothing Then
                Try
                    ' String, Very Large String, Binary and Image leave the label unchanged. A
                    ' ValidationType of "Date" gives "Formula: (must evaluate to Date)".
                    If TableProperties.TablePropertiesPage.fieldProperties.ValidationType <> "String" AndAlso TableProperties.TablePropertiesPage.fieldProperties.ValidationType <> "Very Large String" Then
                        If TableProperties.TablePropertiesPage.fieldProperties.ValidationType <> "Binary" AndAlso TableProperties.TablePropertiesPage.fieldProperties.ValidationType <> "Image" Then
                            Label1.Text = "Formula: (must evaluate to " & TableProperties.TablePropertiesPage.fieldProperties.ValidationType & ")"
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure while reading the validation type falls back to the plain label.
                    Label1.Text = "Formula:"
                End Try
            End If
        End Sub

        Public Overrides ReadOnly Property ApplyAttributeName() As String
            Get
                Return "ApplyInitializeInsertingRecord"
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaName() As String
            Get
                Return "InitializeInsertingRecordFormula"
            End Get
        End Property


        Public Overrides ReadOnly Property DefaultFormulaValue() As String
            Get
                Return getDefaultValueFormula()
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
            Get
                ' Apply defaults to unchecked, whatever the column definition stores.
                Return False
            End Get
        End Property

        Public Function getDefaultValueFormula() As String
            If _colDefinition Is Nothing Then
                Return ""
            Else
                ' For example, "= Now()" becomes "Now()".
                Return _colDefinition.InitializeInsertingRecordFormula.TrimStart(New Char() {"=", " "}).Trim()
            End If
        End Function


        Public Function IsApplyInitializeInsertingRecord() As Boolean
            ' Without a column definition, the stored flag cannot be read, so False is returned.
            If _colDefinition Is Nothing Then Return False

            Return _colDefinition.ApplyInitializeInsertingRecord
        End Function


        Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim node As DesignerTreeNode = DirectCast(Main.MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                ' Unlike the default-value panel, this menu shows the session user name and screen
                ' title options.
                Dim bShowActiveSessionUserName As Boolean = True
                Dim bShowIsNewMode As Boolean = False

                Dim bShowScreenTitle As Boolean = True
                Dim bShowDebugMode As Boolean = False

                ' The table name is derived from the selected tree node's parent, which must
                ' exist.
                Dim tableName As String = TableNamingManager.GetTableUniqueName(node.Parent.Tag.ToString(), "", TableNamingManager.GetSchemaAndTableName(node.Parent))
                FormulaTabInDatabasesTab.SetDatabaseContextMenu(_colDefinition, tbFormula, tableName, bShowActiveSessionUserName, bShowIsNewMode, bShowScreenTitle, bShowDebugMode, False)
            End If
        End Sub
    End Class
End Namespace
