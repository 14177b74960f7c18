Namespace DesignerUI
Partial Class AppWizardDlg
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ' Clean up any resources being used.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' Remove the event handler
            RemoveHandler Me.AppWiz.FinishProcessingStarted, AddressOf Me.ExitDialog
            RemoveHandler Main.MainForm.Instance.MainEntityChangeHandler.EntityChangeEvent, _
                        AddressOf Me.HandleEntityChange
            EntityChangeEventHandler.RemoveEntityChangeEventDelegate(Me.GetType.ToString)
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AppWizardDlg))
        Me.SuspendLayout()
        '
        'AppWizardDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1003, 566)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AppWizardDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Application Wizard"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
End Namespace
