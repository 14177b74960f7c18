Imports ActiproSoftware.SyntaxEditor
Imports GalvaVik.Designer.AppInfoSettings

Imports Genghis
Imports System.Collections.Generic
Namespace DesignerUI
Partial Class PagePropertiesSourcePage
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Forms Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlShortcutToWebPage As ShortcutToWebPagePage
    Friend WithEvents codeBehindSyntaxEditor As SyntaxEditor
    Friend typeMemberDropDownList As ActiproSoftware.SyntaxEditor.Addons.DotNet.Dom.TypeMemberDropDownList
    Friend pnlCodeBehindEditor As System.Windows.Forms.Panel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pnlPagePropertiesSourceArea = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'pnlPagePropertiesSourceArea
        '
        Me.pnlPagePropertiesSourceArea.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPagePropertiesSourceArea.Location = New System.Drawing.Point(0, 0)
        Me.pnlPagePropertiesSourceArea.Name = "pnlPagePropertiesSourceArea"
        Me.pnlPagePropertiesSourceArea.Size = New System.Drawing.Size(72, 32)
        Me.pnlPagePropertiesSourceArea.TabIndex = 0
        '
        'PagePropertiesSourcePage
        '
        Me.Controls.Add(Me.pnlPagePropertiesSourceArea)
        Me.Name = "PagePropertiesSourcePage"
        Me.Size = New System.Drawing.Size(72, 32)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlPagePropertiesSourceArea As System.Windows.Forms.Panel

End Class
End Namespace
