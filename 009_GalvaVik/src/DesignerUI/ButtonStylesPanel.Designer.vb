Namespace DesignerUI
Partial Class ButtonStylesPanel
    Inherits TagBinderControlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblToolTipLabel As System.Windows.Forms.Label
    Friend WithEvents gbxDisplayProperties As ClippedGroupBox
    Friend WithEvents txtImageURL As System.Windows.Forms.TextBox
    Friend WithEvents lblImageURLLabel As System.Windows.Forms.Label
    Friend WithEvents lblButtonTextLabel As System.Windows.Forms.Label
    Friend WithEvents lblOverrideExplanation As System.Windows.Forms.Label
    Friend WithEvents ResourcePickerDropDownListButtonText As GalvaVik.DesignerUI.ResourcePickerDropDownList
    Friend WithEvents ResourcePickerDropDownListTooltipText As GalvaVik.DesignerUI.ResourcePickerDropDownList
    Friend WithEvents ttpImageURLInfoTip As GalvaVik.DesignerUI.InfoTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblToolTipLabel = New System.Windows.Forms.Label
        Me.txtImageURL = New System.Windows.Forms.TextBox
        Me.lblImageURLLabel = New System.Windows.Forms.Label
        Me.lblButtonTextLabel = New System.Windows.Forms.Label
        Me.lblOverrideExplanation = New System.Windows.Forms.Label
        Me.gbxDisplayProperties = New GalvaVik.DesignerUI.ClippedGroupBox
        Me.ResourcePickerDropDownListButtonText = New GalvaVik.DesignerUI.ResourcePickerDropDownList
        Me.ResourcePickerDropDownListTooltipText = New GalvaVik.DesignerUI.ResourcePickerDropDownList
        Me.ttpImageURLInfoTip = New GalvaVik.DesignerUI.InfoTip
        Me.SuspendLayout()
        '
        'lblToolTipLabel
        '
        Me.lblToolTipLabel.AutoSize = True
        Me.lblToolTipLabel.Location = New System.Drawing.Point(8, 97)
        Me.lblToolTipLabel.Name = "lblToolTipLabel"
        Me.lblToolTipLabel.Size = New System.Drawing.Size(79, 16)
        Me.lblToolTipLabel.TabIndex = 23
        Me.lblToolTipLabel.Text = "Tool tip text:"
        Me.lblToolTipLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtImageURL
        '
        Me.txtImageURL.Location = New System.Drawing.Point(113, 24)
        Me.txtImageURL.Name = "txtImageURL"
        Me.txtImageURL.Size = New System.Drawing.Size(273, 22)
        Me.txtImageURL.TabIndex = 1
        '
        'lblImageURLLabel
        '
        Me.lblImageURLLabel.AutoSize = True
        Me.lblImageURLLabel.Location = New System.Drawing.Point(8, 28)
        Me.lblImageURLLabel.Name = "lblImageURLLabel"
        Me.lblImageURLLabel.Size = New System.Drawing.Size(107, 16)
        Me.lblImageURLLabel.TabIndex = 19
        Me.lblImageURLLabel.Text = "Image file (URL):"
        Me.lblImageURLLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblButtonTextLabel
        '
        Me.lblButtonTextLabel.AutoSize = True
        Me.lblButtonTextLabel.Location = New System.Drawing.Point(8, 51)
        Me.lblButtonTextLabel.Name = "lblButtonTextLabel"
        Me.lblButtonTextLabel.Size = New System.Drawing.Size(71, 16)
        Me.lblButtonTextLabel.TabIndex = 21
        Me.lblButtonTextLabel.Text = "Button text:"
        Me.lblButtonTextLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOverrideExplanation
        '
        Me.lblOverrideExplanation.AutoSize = True
        Me.lblOverrideExplanation.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOverrideExplanation.Location = New System.Drawing.Point(51, 148)
        Me.lblOverrideExplanation.Name = "lblOverrideExplanation"
        Me.lblOverrideExplanation.Size = New System.Drawing.Size(459, 17)
        Me.lblOverrideExplanation.TabIndex = 31
        Me.lblOverrideExplanation.Text = "Note:  These values will override any button properties in the layout file."
        Me.lblOverrideExplanation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ResourcePickerDropDownListButtonText
        '
        Me.ResourcePickerDropDownListButtonText.Location = New System.Drawing.Point(113, 49)
        Me.ResourcePickerDropDownListButtonText.Name = "ResourcePickerDropDownListButtonText"
        Me.ResourcePickerDropDownListButtonText.Size = New System.Drawing.Size(302, 40)
        Me.ResourcePickerDropDownListButtonText.TabIndex = 2
        '
        'ResourcePickerDropDownListTooltipText
        '
        Me.ResourcePickerDropDownListTooltipText.Location = New System.Drawing.Point(113, 96)
        Me.ResourcePickerDropDownListTooltipText.Name = "ResourcePickerDropDownListTooltipText"
        Me.ResourcePickerDropDownListTooltipText.Size = New System.Drawing.Size(302, 41)
        Me.ResourcePickerDropDownListTooltipText.TabIndex = 3
        '
        'ttpImageURLInfoTip
        '
        Me.ttpImageURLInfoTip.Location = New System.Drawing.Point(394, 28)
        Me.ttpImageURLInfoTip.Name = "ttpImageURLInfoTip"
        Me.ttpImageURLInfoTip.Size = New System.Drawing.Size(16, 16)
        Me.ttpImageURLInfoTip.TabIndex = 32
        Me.ttpImageURLInfoTip.TabStop = False
        '
        'gbxDisplayProperties
        '
        Me.gbxDisplayProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxDisplayProperties.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbxDisplayProperties.Location = New System.Drawing.Point(0, 5)
        Me.gbxDisplayProperties.Name = "gbxDisplayProperties"
        Me.gbxDisplayProperties.Size = New System.Drawing.Size(517, 14)
        Me.gbxDisplayProperties.TabIndex = 18
        '
        'ButtonStylesPanel
        '
        Me.Controls.Add(Me.ttpImageURLInfoTip)
        Me.Controls.Add(Me.ResourcePickerDropDownListTooltipText)
        Me.Controls.Add(Me.ResourcePickerDropDownListButtonText)
        Me.Controls.Add(Me.lblOverrideExplanation)
        Me.Controls.Add(Me.gbxDisplayProperties)
        Me.Controls.Add(Me.lblButtonTextLabel)
        Me.Controls.Add(Me.lblToolTipLabel)
        Me.Controls.Add(Me.txtImageURL)
        Me.Controls.Add(Me.lblImageURLLabel)
        Me.Name = "ButtonStylesPanel"
        Me.Size = New System.Drawing.Size(518, 181)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
