' Provides the formula panel for a column's default value, reading the stored default from the
' column definition. Plain defaults are wrapped in double quotes so that they become a string
' literal formula. Formula defaults only lose their leading "=" and spaces. A right-click opens a
' database context menu for the table above the selected tree node.
Option Explicit On
Option Strict Off

Imports GalvaVik.Designer
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Class DefaultValueFormulaPanel
        Inherits GenericDatabaseFormulaPanel

        Public Overrides ReadOnly Property ApplyAttributeName() As String
            Get
                Return "ApplyDefaultValue"
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaName() As String
            Get
                Return "DefaultValue"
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
            ' With no column definition loaded, the default formula is empty.
            If _colDefinition Is Nothing Then
                Return ""
            Else
                ' And evaluates both sides, so DefaultValue must be non-Nothing even when the
                ' default is user-defined. For example, "abc" with IsDBDefaultUserDefined False
                ' gives "\"abc\"". "=Today()" gives "Today()". A user-defined "getdate()" stays
                ' "getdate()".
                If Not _colDefinition.IsDBDefaultUserDefined And Not _colDefinition.DefaultValue.Trim().StartsWith("=") Then
                    ' Quotes are added after stripping, so any "=" or spaces at the start never
                    ' end up inside the literal.
                    Return """" & _colDefinition.DefaultValue.TrimStart(New Char() {"=", " "}).Trim() & """"
                Else
                    Return _colDefinition.DefaultValue.TrimStart(New Char() {"=", " "}).Trim()
                End If
            End If
        End Function

        Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim node As DesignerTreeNode = DirectCast(Main.MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                Dim bShowActiveSessionUserName As Boolean = False
                Dim bShowIsNewMode As Boolean = False

                ' All four option flags are off for default values.
                Dim bShowScreenTitle As Boolean = False
                Dim bShowDebugMode As Boolean = False

                ' The table name comes from the parent of the selected tree node: its Tag text
                ' plus its schema and table name. The selected node must therefore have a parent.
                Dim tableName As String = TableNamingManager.GetTableUniqueName(node.Parent.Tag.ToString(), "", TableNamingManager.GetSchemaAndTableName(node.Parent))
                FormulaTabInDatabasesTab.SetDatabaseContextMenu(_colDefinition, tbFormula, tableName, bShowActiveSessionUserName, bShowIsNewMode, bShowScreenTitle, bShowDebugMode, False)
            End If
        End Sub
    End Class
End Namespace
