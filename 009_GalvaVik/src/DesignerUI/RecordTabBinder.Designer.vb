Namespace DesignerUI

    Partial Class RecordTabBinder
        Inherits TagBinderBase

        'UserControl overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents gbxTableProperties As ClippedGroupBox
        Friend WithEvents lblHideUntilSearched As System.Windows.Forms.Label
        Friend WithEvents cbxHideUntilSearched As System.Windows.Forms.CheckBox

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.gbxTableProperties = New GalvaVik.DesignerUI.ClippedGroupBox
            Me.lblHideUntilSearched = New System.Windows.Forms.Label
            Me.cbxHideUntilSearched = New System.Windows.Forms.CheckBox
            Me.SuspendLayout()
            '
            'gbxTableProperties
            '
            Me.gbxTableProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbxTableProperties.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.gbxTableProperties.LineText = "Workflow Record Properties"
            Me.gbxTableProperties.Location = New System.Drawing.Point(0, 3)
            Me.gbxTableProperties.Name = "gbxTableProperties"
            Me.gbxTableProperties.Size = New System.Drawing.Size(569, 14)
            Me.gbxTableProperties.TabIndex = 22
            Me.gbxTableProperties.TabStop = False
            '
            'lblHideUntilSearched
            '
            Me.lblHideUntilSearched.AutoSize = True
            Me.lblHideUntilSearched.Location = New System.Drawing.Point(12, 31)
            Me.lblHideUntilSearched.Name = "lblHideUntilSearched"
            Me.lblHideUntilSearched.Size = New System.Drawing.Size(145, 13)
            Me.lblHideUntilSearched.TabIndex = 28
            Me.lblHideUntilSearched.Text = "Hide data until searched:"
            '
            'cbxHideUntilSearched
            '
            Me.cbxHideUntilSearched.AutoSize = True
            Me.cbxHideUntilSearched.Location = New System.Drawing.Point(163, 31)
            Me.cbxHideUntilSearched.Name = "cbxHideUntilSearched"
            Me.cbxHideUntilSearched.Size = New System.Drawing.Size(15, 14)
            Me.cbxHideUntilSearched.TabIndex = 29
            Me.cbxHideUntilSearched.UseVisualStyleBackColor = True
            '
            'RecordTabBinder
            '
            Me.Controls.Add(Me.cbxHideUntilSearched)
            Me.Controls.Add(Me.lblHideUntilSearched)
            Me.Controls.Add(Me.gbxTableProperties)
            Me.Name = "RecordTabBinder"
            Me.Size = New System.Drawing.Size(582, 68)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class

End Namespace
