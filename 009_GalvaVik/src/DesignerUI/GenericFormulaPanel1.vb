' Adds a target-name text box above the formula editor of GenericFormulaPanel and stores its text
' as a component attribute next to the formula. RefreshPanel loads the attribute, or the subclass
' default, into the box and remembers that shown value. Save compares the trimmed box with the
' remembered value and then writes the attribute, removes it or leaves it alone. InitializeComp
' has to call the base layout first, because it then relabels Label1 and moves tbFormula, and both
' come from that base layout.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports GalvaVik.Designer.Cdf

Namespace DesignerUI
    ''' <summary>
    ''' A formula panel with a target as well: the name the formula's value is saved under (kept in
    ''' the component attribute TargetName, DefaultTargetValue when absent), then the formula.
    ''' Label1 names the target; subclasses relabel it.
    ''' </summary>
    <System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
    Friend MustInherit Class GenericFormulaPanel1
        Inherits GenericFormulaPanel

        Friend WithEvents tbTarget As TextBox
        Friend Label2 As Label
        ''' <summary>
        ''' The target as it was last loaded or saved. It is kept as "" rather than Nothing so that
        ''' the Trim calls in Save and TextChanged always have a string.
        ''' </summary>
        Private _shownTarget As String = ""

        Public MustOverride ReadOnly Property TargetName() As String
        Public MustOverride ReadOnly Property DefaultTargetValue() As String

        ''' <summary>
        ''' The base layout moved down by a row that holds Label1 and the target box; Label2 names
        ''' the formula.
        ''' </summary>
        Protected Overrides Sub InitializeComp()
            MyBase.InitializeComp()
            Me.SuspendLayout()
            Me.Label1.Text = "Target:"
            Me.tbTarget = New TextBox
            Me.tbTarget.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
            Me.tbTarget.Location = New System.Drawing.Point(0, 17)
            Me.tbTarget.Name = "tbTarget"
            Me.tbTarget.Size = New System.Drawing.Size(462, 20)
            Me.Label2 = New Label
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(0, 42)
            Me.Label2.Name = "Label2"
            Me.Label2.Text = "Formula:"
            ' The formula box moves down from the base layout. The target row takes y 0 to 37 and
            ' Label2 sits at 42, so the formula box starts at 59.
            Me.tbFormula.Location = New System.Drawing.Point(0, 59)
            Me.tbFormula.Size = New System.Drawing.Size(462, 201)
            Me.Controls.Add(Me.tbTarget)
            Me.Controls.Add(Me.Label2)
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

        Protected Overrides Sub RefreshPanel()
            MyBase.RefreshPanel()
            _shownTarget = ""
            If _Comp IsNot Nothing Then
                _shownTarget = _Comp.GetPropertyString(TargetName, True, DefaultTargetValue)
                ' Guards the later Trim calls against a missing value.
                If _shownTarget Is Nothing Then _shownTarget = ""
            End If
            tbTarget.Text = _shownTarget
            ' Setting Text above raises TextChanged, which can set hasChanges. Resetting it here
            ' keeps a load from counting as an edit.
            hasChanges = False
        End Sub

        Public Overrides Function Save(ByVal comp As ComponentAttributeGroup) As Boolean
            ' The base saves the formula first, and the result reports a change in either the
            ' formula or the target.
            Dim changed As Boolean = MyBase.Save(comp)
            If comp Is Nothing Then Return changed
            Dim target As String = tbTarget.Text.Trim()
            ' Both sides are trimmed before they are compared. With "Total" shown and " Total "
            ' typed, nothing is written.
            If target <> _shownTarget.Trim() Then
                ' An emptied box removes the attribute instead of storing an empty target.
                If target = "" Then
                    comp.RemoveProperty(TargetName, True)
                Else
                    comp.CreateOrUpdatePassthroughAttribute(TargetName, target)
                End If
                ' A second Save with no new edits then finds no difference and reports nothing.
                _shownTarget = target
                changed = True
            End If
            Return changed
        End Function

        Private Sub tbTarget_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tbTarget.TextChanged
            ' Once hasChanges is set it stays set, even if the text is typed back to its shown
            ' value.
            hasChanges = hasChanges OrElse tbTarget.Text.Trim() <> _shownTarget.Trim()
            DummyButton.RaiseClick()
        End Sub
    End Class
End Namespace
