Namespace DesignerUI
Partial Class SearchFilterStyleBinder
    Inherits GalvaVik.DesignerUI.TagBinderBase

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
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

    Friend WithEvents gbxUI As ClippedGroupBox
    Friend WithEvents lblTextBoxColumns As System.Windows.Forms.Label
    Friend WithEvents txtTextBoxColumns As IntegerTextBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.gbxUI = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.lblTextBoxColumns = New System.Windows.Forms.Label
        Me.txtTextBoxColumns = New IntegerTextBox
        Me.SuspendLayout()
        '
        'gbxUI
        '
        Me.gbxUI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxUI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxUI.LineText = "Display Properties"
        Me.gbxUI.Location = New System.Drawing.Point(-3, 5)
        Me.gbxUI.Name = "gbxUI"
        Me.gbxUI.Size = New System.Drawing.Size(281, 16)
        Me.gbxUI.TabIndex = 9
        Me.gbxUI.TabStop = False
        '
        'lblTextBoxColumns
        '
        Me.lblTextBoxColumns.AutoSize = True
        Me.lblTextBoxColumns.Location = New System.Drawing.Point(13, 29)
        Me.lblTextBoxColumns.Name = "lblTextBoxColumns"
        Me.lblTextBoxColumns.Size = New System.Drawing.Size(96, 16)
        Me.lblTextBoxColumns.TabIndex = 11
        Me.lblTextBoxColumns.Text = "&Text box columns:"
        Me.lblTextBoxColumns.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTextBoxColumns
        '
        Me.txtTextBoxColumns.Location = New System.Drawing.Point(141, 27)
        Me.txtTextBoxColumns.Name = "txtTextBoxColumns"
        Me.txtTextBoxColumns.Size = New System.Drawing.Size(40, 20)
        Me.txtTextBoxColumns.TabIndex = 15
        Me.txtTextBoxColumns.Text = ""
        '
        'SearchFilterStyleBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.txtTextBoxColumns)
        Me.Controls.Add(Me.lblTextBoxColumns)
        Me.Controls.Add(Me.gbxUI)
        Me.Name = "SearchFilterStyleBinder"
        Me.Size = New System.Drawing.Size(266, 53)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
