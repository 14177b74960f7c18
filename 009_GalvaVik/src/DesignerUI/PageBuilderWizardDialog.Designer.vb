Namespace DesignerUI

	Partial Class PageBuilderWizardDialog
		Inherits System.Windows.Forms.Form

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

		Private components As System.ComponentModel.IContainer

		<System.Diagnostics.DebuggerStepThrough()> _
		Private Sub InitializeComponent()
			Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PageBuilderWizardDialog))
			Me.SuspendLayout()
			'
			'PageBuilderWizardDialog
			'
			Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
			Me.ClientSize = New System.Drawing.Size(740, 595)
			Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
			Me.MinimizeBox = False
			Me.MinimumSize = New System.Drawing.Size(700, 360)
			Me.Name = "PageBuilderWizardDialog"
			Me.ShowInTaskbar = False
			Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
			Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
			Me.Text = "Panel Wizard"
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
