Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.Designer.SchemaManagement

Namespace DesignerUI
    ''' <summary>
    ''' Base of the Formula tab's column panels: one formula of the column _colDefinition, shown as
    ''' DefaultFormulaValue and saved into the column property named FormulaName with a leading
    ''' "= " (the readers trim it off; an "=" typed before the formula is taken off first). Each edit
    ''' clicks DummyButton, as in GenericFormulaPanel.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend MustInherit Class GenericDatabaseFormulaPanel
        Inherits System.Windows.Forms.UserControl
        Implements IDatabaseFormulaPanel

        Protected _colDefinition As ColumnDefinition
        Friend WithEvents tbFormula As SyntaxEditor
        Friend Label1 As Label
        Friend WithEvents lblHelpLink As LinkLabel
        Friend DummyButton As New GenericFormulaPanel.ChangeButton
        Friend hasChanges As Boolean
        Private _shownFormula As String = ""
        Private _showing As Boolean

        Public Sub New()
            MyBase.New()
            Me.Label1 = New Label
            Me.tbFormula = New SyntaxEditor
            Me.lblHelpLink = New LinkLabel
            GenericFormulaPanel.LayOutFormulaEditor(Me, Me.Label1, Me.tbFormula, Me.lblHelpLink, "GenericDatabaseFormulaPanel")
        End Sub

        Public MustOverride ReadOnly Property ApplyAttributeName() As String Implements IDatabaseFormulaPanel.ApplyAttributeName
        Public MustOverride ReadOnly Property FormulaName() As String
        Public MustOverride ReadOnly Property DefaultFormulaValue() As String

        Public Overridable ReadOnly Property DefaultValueOfApply() As Boolean Implements IDatabaseFormulaPanel.DefaultValueOfApply
            Get
                Return True
            End Get
        End Property

        Public Sub Initialize() Implements IDatabaseFormulaPanel.Initialize
            _colDefinition = Nothing
            _shownFormula = ""
            hasChanges = False
        End Sub

        Public Sub LoadTBF(ByVal schema As ColumnDefinition) Implements IDatabaseFormulaPanel.LoadTBF
            _colDefinition = schema
        End Sub

        Public Sub RefreshDatabaseFormula() Implements IDatabaseFormulaPanel.RefreshDatabaseFormula
            _shownFormula = If(DefaultFormulaValue, "")
            _showing = True
            Try
                tbFormula.Document.Text = _shownFormula
            Finally
                _showing = False
            End Try
            hasChanges = False
        End Sub

        ''' <summary>
        ''' Writes the edited formula into the column; an emptied formula clears the property.
        ''' Returns True when something was written.
        ''' </summary>
        Public Function Save() As Boolean Implements IDatabaseFormulaPanel.Save
            If _colDefinition Is Nothing Then Return False
            Dim formula As String = tbFormula.Document.Text.Trim().TrimStart(New Char() {"="c, " "c})
            If formula = _shownFormula.Trim() Then Return False
            Dim prop As System.Reflection.PropertyInfo = _colDefinition.GetType().GetProperty(FormulaName)
            If prop Is Nothing OrElse Not prop.CanWrite Then Return False
            prop.SetValue(_colDefinition, If(formula = "", "", "= " & formula), Nothing)
            _shownFormula = formula
            hasChanges = False
            Return True
        End Function

        Private Sub tbFormula_DocumentTextChanged(ByVal sender As Object, ByVal e As DocumentModificationEventArgs) Handles tbFormula.DocumentTextChanged
            If _showing Then Return
            hasChanges = (tbFormula.Document.Text.Trim() <> _shownFormula.Trim())
            DummyButton.RaiseClick()
            ' File > Save saves the typed formula, as an edit on the page's Formula tab enables it.
            Main.MainForm.Instance.EnableOrDisableSaveButton(True)
        End Sub

        Private Sub lblHelpLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lblHelpLink.LinkClicked
            HelpMenuHandler.ShowHelp(Me, "OnlineHelp_Part_4_Formula")
        End Sub
    End Class
End Namespace
