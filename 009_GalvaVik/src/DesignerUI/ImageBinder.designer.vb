Namespace DesignerUI
Partial Class ImageBinder
    Inherits DesignerUI.TagBinderBase

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub


    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ImageUILIne As ClippedGroupBox
    Friend WithEvents txtImageUrl As System.Windows.Forms.TextBox
    Friend WithEvents lblImageUrl As System.Windows.Forms.Label
    Friend WithEvents lblImageInstructions As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ImageUILIne = New ClippedGroupBox()
        Me.txtImageUrl = New System.Windows.Forms.TextBox()
        Me.lblImageUrl = New System.Windows.Forms.Label()
        Me.lblImageInstructions = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'ImageUILIne
        '
        Me.ImageUILIne.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ImageUILIne.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ImageUILIne.LineText = "Display Properties"
        Me.ImageUILIne.Location = New System.Drawing.Point(0, 8)
        Me.ImageUILIne.Name = "ImageUILIne"
        Me.ImageUILIne.Size = New System.Drawing.Size(584, 14)
        Me.ImageUILIne.TabIndex = 7
        '
        'txtImageUrl
        '
        Me.txtImageUrl.Location = New System.Drawing.Point(128, 32)
        Me.txtImageUrl.Name = "txtImageUrl"
        Me.txtImageUrl.Size = New System.Drawing.Size(328, 20)
        Me.txtImageUrl.TabIndex = 9
        Me.txtImageUrl.Text = ""
        '
        'lblImageUrl
        '
        Me.lblImageUrl.AutoSize = True
        Me.lblImageUrl.Location = New System.Drawing.Point(8, 32)
        Me.lblImageUrl.Name = "lblImageUrl"
        Me.lblImageUrl.Size = New System.Drawing.Size(90, 16)
        Me.lblImageUrl.TabIndex = 8
        Me.lblImageUrl.Text = "Image file (URL):"
        Me.lblImageUrl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblImageInstructions
        '
        Me.lblImageInstructions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblImageInstructions.Location = New System.Drawing.Point(122, 66)
        Me.lblImageInstructions.Name = "lblImageInstructions"
        Me.lblImageInstructions.Size = New System.Drawing.Size(453, 324)
        Me.lblImageInstructions.TabIndex = 11
        Me.lblImageInstructions.Text = "<image instructions text>"
        '
        'ImageBinder
        '
        Me.Controls.Add(Me.lblImageInstructions)
        Me.Controls.Add(Me.txtImageUrl)
        Me.Controls.Add(Me.lblImageUrl)
        Me.Controls.Add(Me.ImageUILIne)
        Me.Name = "ImageBinder"
        Me.Size = New System.Drawing.Size(585, 422)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
