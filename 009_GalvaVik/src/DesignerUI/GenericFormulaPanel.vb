Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI
    ''' <summary>
    ''' Base of the Formula tab's component panels: one formula, kept in the component attribute
    ''' FormulaName and edited in tbFormula. An absent attribute shows DefaultFormulaValue. Each edit
    ''' clicks DummyButton, so a PropertyDialog hosting the panel can enable Cancel.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend MustInherit Class GenericFormulaPanel
        Inherits System.Windows.Forms.UserControl
        Implements IFormulaPanel

        Protected _Comp As ComponentAttributeGroup
        Friend WithEvents tbFormula As SyntaxEditor
        Friend Label1 As Label
        Friend WithEvents lblHelpLink As LinkLabel
        Friend DummyButton As New ChangeButton
        Friend hasChanges As Boolean
        ' The formula as last shown or saved; Save writes only when the text differs from it.
        Private _shownFormula As String = ""
        Private _showing As Boolean

        ''' <summary>
        ''' A button that is clicked from code whatever its visibility: PerformClick does nothing
        ''' for a button that is not shown.
        ''' </summary>
        Friend Class ChangeButton
            Inherits Button
            Friend Sub RaiseClick()
                OnClick(EventArgs.Empty)
            End Sub
        End Class

        Public Sub New(Optional ByVal ShouldInit As Boolean = True)
            MyBase.New()
            If ShouldInit Then
                InitializeComp()
            End If
        End Sub

        Public MustOverride ReadOnly Property ApplyAttributeName() As String Implements IFormulaPanel.ApplyAttributeName
        Public MustOverride ReadOnly Property FormulaName() As String
        Public MustOverride ReadOnly Property DefaultFormulaValue() As String

        Public Overridable ReadOnly Property DefaultValueOfApply() As Boolean Implements IFormulaPanel.DefaultValueOfApply
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The label above a full-size formula editor, and the help link on its right.
        ''' </summary>
        Protected Overridable Sub InitializeComp()
            Me.Label1 = New Label
            Me.tbFormula = New SyntaxEditor
            Me.lblHelpLink = New LinkLabel
            Me.tbFormula.TabIndex = 0
            LayOutFormulaEditor(Me, Me.Label1, Me.tbFormula, Me.lblHelpLink, "GenericFormulaPanel")
        End Sub

        ''' <summary>
        ''' Lays out a formula panel on host: the "Formula:" label above a full-size editor, and
        ''' the help link on its right. GenericDatabaseFormulaPanel has the same layout.
        ''' </summary>
        Friend Shared Sub LayOutFormulaEditor(ByVal host As UserControl, ByVal label As Label, ByVal editor As SyntaxEditor, ByVal helpLink As LinkLabel, ByVal hostName As String)
            host.SuspendLayout()
            editor.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            editor.Document = New Document()
            editor.IndicatorMarginVisible = False
            editor.Location = New System.Drawing.Point(0, 17)
            editor.Name = "tbFormula"
            editor.ScrollBarType = ScrollBarType.None
            editor.Size = New System.Drawing.Size(462, 243)
            label.AutoSize = True
            label.Location = New System.Drawing.Point(0, 0)
            label.Name = "Label1"
            label.Text = "Formula:"
            helpLink.AutoSize = True
            helpLink.Dock = DockStyle.Right
            helpLink.LinkArea = New LinkArea(32, 4)
            helpLink.Name = "lblHelpLink"
            helpLink.Text = "Right-click for function list.  Help"
            host.Controls.Add(editor)
            host.Controls.Add(label)
            host.Controls.Add(helpLink)
            host.Name = hostName
            host.Size = New System.Drawing.Size(462, 260)
            host.ResumeLayout(False)
            host.PerformLayout()
        End Sub

        Public Sub Initialize() Implements IFormulaPanel.Initialize
            _Comp = Nothing
            _shownFormula = ""
            hasChanges = False
        End Sub

        Public Sub LoadComp(ByVal comp As ComponentAttributeGroup) Implements IFormulaPanel.LoadComp
            _Comp = comp
        End Sub

        ''' <summary>
        ''' Shows the component's formula, or DefaultFormulaValue when the component has none.
        ''' </summary>
        Public Shadows Sub Refresh() Implements IFormulaPanel.Refresh
            RefreshPanel()
        End Sub

        Protected Overridable Sub RefreshPanel()
            _shownFormula = ""
            If _Comp IsNot Nothing Then
                _shownFormula = _Comp.GetPropertyString(FormulaName, True, DefaultFormulaValue)
                If _shownFormula Is Nothing Then _shownFormula = ""
            End If
            _showing = True
            Try
                tbFormula.Document.Text = _shownFormula
            Finally
                _showing = False
            End Try
            hasChanges = False
        End Sub

        ''' <summary>
        ''' Writes the edited formula into comp; an emptied formula removes the attribute. Returns
        ''' True when something was written.
        ''' </summary>
        Public Overridable Function Save(ByVal comp As ComponentAttributeGroup) As Boolean Implements IFormulaPanel.Save
            If comp Is Nothing Then Return False
            Dim formula As String = tbFormula.Document.Text.Trim()
            If formula = _shownFormula.Trim() Then Return False
            If formula = "" Then
                comp.RemoveProperty(FormulaName, True)
            Else
                comp.CreateOrUpdatePassthroughAttribute(FormulaName, formula)
            End If
            _shownFormula = formula
            hasChanges = False
            Return True
        End Function

        Private Sub tbFormula_DocumentTextChanged(ByVal sender As Object, ByVal e As DocumentModificationEventArgs) Handles tbFormula.DocumentTextChanged
            If _showing Then Return
            hasChanges = (tbFormula.Document.Text.Trim() <> _shownFormula.Trim())
            DummyButton.RaiseClick()
        End Sub

        Private Sub lblHelpLink_LinkClicked(ByVal sender As Object, ByVal e As LinkLabelLinkClickedEventArgs) Handles lblHelpLink.LinkClicked
            HelpMenuHandler.ShowHelp(Me, "OnlineHelp_Part_4_Formula")
        End Sub
    End Class
End Namespace
