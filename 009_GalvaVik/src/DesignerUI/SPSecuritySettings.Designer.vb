Namespace DesignerUI
Partial Class SPSecuritySettings
    Inherits GalvaVik.DesignerUI.AbstractSecuritySettings

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents mstvRoles As GalvaVik.CSharpUtilities.CustomControls.TreeViewMultiSelectVer2

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SPSecuritySettings))
        Me.mstvRoles = New GalvaVik.CSharpUtilities.CustomControls.TreeViewMultiSelectVer2
        Me.SuspendLayout()
        '
        'mstvRoles
        '
        Me.mstvRoles.HideSelection = False
        Me.mstvRoles.Location = New System.Drawing.Point(8, 0)
        Me.mstvRoles.Name = "mstvRoles"
        Me.mstvRoles.Size = New System.Drawing.Size(Me.SizeH - 37, Me.SizeV)
        Me.mstvRoles.TabIndex = 6
        Me.mstvRoles.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Right Or AnchorStyles.Left
        Me.Controls.Add(Me.mstvRoles)
        Me.Name = "ActiveDirectorySecuritySettings"
        Me.Size = New System.Drawing.Size(Me.SizeH, Me.SizeV)
        Me.VerticalScroll.Enabled = True
        Me.ResumeLayout(False)


    End Sub

End Class
End Namespace
