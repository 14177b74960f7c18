Namespace DesignerUI.Dialogs
<Global.System.Reflection.Obfuscation(Exclude:=True, ApplyToMembers:=True)> _
Partial Class FieldPropertiesDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'Do not modify it using the code editor.
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeComponent()

        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FieldPropertiesDialog))
        Me.pnlVirtualForeignKeys = New System.Windows.Forms.Panel()
        Me.SuspendLayout()
        '
        'pnlVirtualForeignKeys
        '
        Me.pnlVirtualForeignKeys.AutoScroll = True
        Me.pnlVirtualForeignKeys.Location = New System.Drawing.Point(5, 36)
        Me.pnlVirtualForeignKeys.Name = "pnlVirtualForeignKeys"
        Me.pnlVirtualForeignKeys.Size = New System.Drawing.Size(356, 80)
        Me.pnlVirtualForeignKeys.TabIndex = 15
        Me.ResumeLayout(False)

    End Sub

    Friend Shared WithEvents pnlVirtualForeignKeys As System.Windows.Forms.Panel

End Class
End Namespace
