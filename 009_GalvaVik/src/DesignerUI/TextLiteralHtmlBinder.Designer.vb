Namespace DesignerUI
Partial Class TextLiteralHtmlBinder
    Inherits TagBinderBase

    'Control overrides Dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents txtTextBox As System.Windows.Forms.TextBox
    Friend WithEvents gbxUI As ClippedGroupBox
    Friend WithEvents ResourcePickerDropDownList1 As ResourcePickerDropDownList
    Friend WithEvents rbtnUseText As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnUseResource As System.Windows.Forms.RadioButton

    'NOTE: The following procedure is required by the Windows Control Designer
    'It can be modified using the Windows Control Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtTextBox = New System.Windows.Forms.TextBox
        Me.gbxUI = New ClippedGroupBox
        Me.ResourcePickerDropDownList1 = New ResourcePickerDropDownList
        Me.rbtnUseText = New System.Windows.Forms.RadioButton
        Me.rbtnUseResource = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'txtTextBox
        '
        Me.txtTextBox.Location = New System.Drawing.Point(66, 49)
        Me.txtTextBox.Multiline = True
        Me.txtTextBox.Name = "txtTextBox"
        Me.txtTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtTextBox.Size = New System.Drawing.Size(288, 168)
        Me.txtTextBox.TabIndex = 2
        '
        'gbxUI
        '
        Me.gbxUI.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxUI.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxUI.LineText = "Display Properties"
        Me.gbxUI.Location = New System.Drawing.Point(0, 8)
        Me.gbxUI.Name = "gbxUI"
        Me.gbxUI.Size = New System.Drawing.Size(614, 14)
        Me.gbxUI.TabIndex = 10
        Me.gbxUI.TabStop = False
        '
        'ResourcePickerDropDownList1
        '
        Me.ResourcePickerDropDownList1.Location = New System.Drawing.Point(66, 255)
        Me.ResourcePickerDropDownList1.Name = "ResourcePickerDropDownList1"
        Me.ResourcePickerDropDownList1.Size = New System.Drawing.Size(319, 42)
        Me.ResourcePickerDropDownList1.TabIndex = 4
        '
        'rbtnUseText
        '
        Me.rbtnUseText.Location = New System.Drawing.Point(13, 24)
        Me.rbtnUseText.Name = "rbtnUseText"
        Me.rbtnUseText.Size = New System.Drawing.Size(190, 24)
        Me.rbtnUseText.TabIndex = 0
        Me.rbtnUseText.Text = "Use custom text"
        '
        'rbtnUseResource
        '
        Me.rbtnUseResource.Location = New System.Drawing.Point(14, 223)
        Me.rbtnUseResource.Name = "rbtnUseResource"
        Me.rbtnUseResource.Size = New System.Drawing.Size(210, 24)
        Me.rbtnUseResource.TabIndex = 1
        Me.rbtnUseResource.Text = "Use resource key"
        '
        'TextLiteralHtmlBinder
        '
        Me.AutoScroll = False
        Me.Controls.Add(Me.rbtnUseResource)
        Me.Controls.Add(Me.rbtnUseText)
        Me.Controls.Add(Me.ResourcePickerDropDownList1)
        Me.Controls.Add(Me.gbxUI)
        Me.Controls.Add(Me.txtTextBox)
        Me.Name = "TextLiteralHtmlBinder"
        Me.Size = New System.Drawing.Size(390, 306)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
