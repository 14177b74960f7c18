' Shows a dialog that asks for a new component name and checks it through the shared Rename
' function, which other code can also call directly. The constructor fills the text box with the
' old name. OK runs Rename against the hashtable of existing names and leaves the dialog open
' after a failure message. It closes with OK only when the name actually changed. Load and
' FormClosed switch MainForm.DialogIsOpen and restore or save the size and position through one
' shared SizeLocationUtils.
Imports GalvaVik.Common
Imports GalvaVik.Designer
Imports GalvaVik.DesignerUI.Main
Imports GalvaVik.DesignerUI.SizeLocationUtils
Imports System.Drawing
Imports System.ComponentModel
Imports BaseClasses
Imports BaseClasses.Utils


Namespace DesignerUI
Partial Friend Class RenameComponent
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rename looks up InvariantUCase(newname), so the keys are expected in upper case.
    ''' </summary>
    Dim _existingNames As Hashtable
    Private Shared _sizeLoc As New SizeLocationUtils

    Friend Sub New(ByVal oldName As String, ByVal existingNames As Hashtable)

        'This call is required by the Windows Form Designer.
        MyBase.New()
        'Do not modify or move this call to InitializeComponent.
        InitializeComponent()
        ' A blank or whitespace-only name is rejected with ArgumentNullException, even though it
        ' is not null.
        If oldName Is Nothing OrElse oldName.Trim() = "" Then
            Throw New ArgumentNullException("oldName")
        End If
        If existingNames Is Nothing Then
            Throw New ArgumentNullException("existingNames")
        End If

        'Add any initialization after the InitializeComponent() call
        Me.Text += oldName
        lblOldNameValue.Text = oldName
        _existingNames = existingNames

        ' With the name prefilled, pressing OK without editing passes Rename through its equality
        ' shortcut and closes with Cancel.
        txtNewNameValue.Text = oldName
        txtNewNameValue.Focus()

    End Sub

#Region " Properties "

    Friend ReadOnly Property NewName() As String
        Get
            Return Me.txtNewNameValue.Text
        End Get
    End Property

    Friend ReadOnly Property OldName() As String
        Get
            Return Me.lblOldNameValue.Text
        End Get
    End Property


#End Region


#Region "Public Static Method"

    ''' <summary>
    ''' Returns True when the name is acceptable, and otherwise shows one message and returns False.
    ''' The checks run in order: equality, empty, reserved, duplicate, the two fixed names, then
    ''' characters. The case-insensitive equality check comes first, so renaming "Foo" to "FOO"
    ''' passes even when "FOO" is already a key.
    ''' </summary>
    Public Shared Function Rename(ByVal existingNames As Hashtable, ByVal oldname As String, ByVal newname As String, ByVal form As Form) As Boolean

        If Not oldname Is Nothing And Not newname Is Nothing Then
            If StringUtils.InvariantEquals(oldname, newname, True) Then
                ' if both strings evaluate equal then don't show error
                Return True
            End If
        End If

        If newname Is Nothing OrElse newname.Trim() = "" Then
            WizardUtils.ShowInfo(form, "Invalid Name", "The new name cannot be empty.")
            Return False
        ElseIf ReservedWords.Instance.IsReserved(newname) Then
            WizardUtils.ShowInfo(form, "Invalid Name", "The new name value is a reserved word.")
            Return False
        ElseIf existingNames.Contains(StringUtils.InvariantUCase(newname)) Then
            WizardUtils.ShowInfo(form, "Invalid Name", "The new name value already exist in the document.")
            Return False
        ElseIf newname.Trim.Equals("TableTableControl", StringComparison.InvariantCultureIgnoreCase) OrElse _
                newname.Trim.Equals("RecordRecordControl", StringComparison.InvariantCultureIgnoreCase) Then
            WizardUtils.ShowInfo(form, "Invalid Name", "The new name value is a reserved word.")
            Return False
        End If

        ' Make sure that the user doesn't enter a name beginning with a number.
        Dim nameChars As Char() = newname.ToCharArray()
        Dim index As Integer = 0
        Dim valid As Boolean = True
        For Each c As Char In nameChars
            If index = 0 Then
                ' For the first character.
                If Char.IsLetter(c) OrElse CStr(c) = "_" Then
                    ' First character must be a letter or _.
                Else
                    ' Name is invalid.
                    valid = False
                    Exit For
                End If
            Else
                If Not Char.IsLetterOrDigit(c) AndAlso CStr(c) <> "_" Then
                    ' Invalid character in name.
                    valid = False
                    Exit For
                End If
            End If
            index += 1
        Next

        If Not valid Then
            WizardUtils.ShowInfo(form, "Invalid Name", "The new name value can only contain alphanumeric characters, underscore, and cannot start with a number.")
            Return False
        End If

        Return True

    End Function

#End Region

#Region "Event Handlers"
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        If RenameComponent.Rename(existingNames:=_existingNames, _
                            oldname:=OldName, _
                            newname:=NewName, _
                            form:=Me) _
        Then

            ' An unchanged name gives Cancel, so callers can treat the dialog as having made no
            ' rename.
            If OldName <> NewName Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            End If
            Me.Close()

        End If

    End Sub
#End Region

#Region "Private Methods"

    Private Sub RenameComponent_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Reverses the flag set in Load, and records the size and position for the next time the
        ' form opens.
        MainForm.DialogIsOpen = False
        _sizeLoc.SetValues(Me)
    End Sub

    Private Sub RenameComponent_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        MainForm.DialogIsOpen = True
        _sizeLoc.InitializeForm(Me)
    End Sub
#End Region
End Class
End Namespace
