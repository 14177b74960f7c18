' Supplies the formula panel for how a foreign key column is displayed, giving the shared formula
' panel base its attribute name, formula name, default formula and default Apply setting. The
' default formula is taken from the field properties page's display-as value, but only when that
' page has field properties and the display setting is not read-only. A right-click on the formula
' box opens a database context menu built against the column's foreign key table.
Option Explicit On
Option Strict Off

Imports GalvaVik.Designer
Imports ActiproSoftware.SyntaxEditor

Namespace DesignerUI
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> Friend Class DFKAFormulaPanel
        Inherits GenericDatabaseFormulaPanel

        Public Overrides ReadOnly Property ApplyAttributeName() As String
            Get
                Return "ApplyDFKA"
            End Get
        End Property

        Public Overrides ReadOnly Property FormulaName() As String
            Get
                Return "DFKAFormula"
            End Get
        End Property


        Public Overrides ReadOnly Property DefaultFormulaValue() As String
            Get
                Return getDFKAFormula()
            End Get
        End Property

        ''' <summary>
        ''' The Apply setting starts unchecked for this formula.
        ''' </summary>
        Public Overrides ReadOnly Property DefaultValueOfApply() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Function getDFKAFormula() As String
            If Not TableProperties.TablePropertiesPage.fieldProperties Is Nothing Then
                If TableProperties.FieldProperties.DFKA_ReadOnly = False Then
                    If Not TableProperties.TablePropertiesPage.fieldProperties.DisplayForeignKeyAs Is Nothing Then
                        ' TrimStart drops any run of leading "=" and space characters, then Trim
                        ' removes outer whitespace. For example, "= =[Name] " becomes "[Name]".
                        Return TableProperties.TablePropertiesPage.fieldProperties.DisplayForeignKeyAs.ToString.TrimStart(New Char() {"=", " "}).Trim()
                    End If
                End If
            End If
            ' An empty default results when the page has no field properties, when the setting is
            ' read-only, or when no display-as value is set.
            Return ""
        End Function


        Private Sub tbFormula_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tbFormula.MouseDown
            ' Only the right button opens the menu; other clicks pass through unhandled.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                Dim node As DesignerTreeNode = DirectCast(Main.MainForm.Instance.objTreeView.CurrentSelectedNode, DesignerTreeNode)
                Dim bShowActiveSessionUserName As Boolean = False
                Dim bShowIsNewMode As Boolean = False

                ' These flags go straight to SetDatabaseContextMenu, and this panel turns on only
                ' the screen-title one.
                Dim bShowScreenTitle As Boolean = True
                Dim bShowDebugMode As Boolean = False


                ' No menu is built unless the column definition exists and has a foreign key
                ' table. That table is passed itself, not a table name as in the other panels.
                If Not _colDefinition Is Nothing AndAlso Not _colDefinition.ForeignKeyTable Is Nothing Then
                    Dim item As System.Web.UI.WebControls.ListItem = New System.Web.UI.WebControls.ListItem
                    Dim text As String
                    Dim code As String
                    For Each item In TableProperties.FieldProperties.displayForegionKeyAsArrayList
                        text = item.Text.ToString
                        code = item.Value.ToString
                    Next

                    FormulaTabInDatabasesTab.SetDatabaseContextMenu(_colDefinition, tbFormula, _colDefinition.ForeignKeyTable, bShowActiveSessionUserName, bShowIsNewMode, bShowScreenTitle, bShowDebugMode, True)
                End If
            End If
        End Sub
    End Class
End Namespace
