Namespace DesignerUI
    Partial Class CategoryFilterBinder

        'UserControl overrides dispose to clean up the component list.
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents OrderedFieldSelector1 As GalvaVik.DesignerUI.OrderedFieldSelector
        Friend WithEvents gbxCategories As GalvaVik.DesignerUI.ClippedGroupBox

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Me.OrderedFieldSelector1 = New GalvaVik.DesignerUI.OrderedFieldSelector()
            Me.gbxCategories = New GalvaVik.DesignerUI.ClippedGroupBox()
            Me.SuspendLayout()
            '
            'OrderedFieldSelector1
            '
            Me.OrderedFieldSelector1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.OrderedFieldSelector1.Location = New System.Drawing.Point(0, 24)
            Me.OrderedFieldSelector1.Name = "OrderedFieldSelector1"
            Me.OrderedFieldSelector1.Size = New System.Drawing.Size(480, 208)
            Me.OrderedFieldSelector1.TabIndex = 7
            '
            'gbxCategories
            '
            Me.gbxCategories.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            Me.gbxCategories.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.gbxCategories.LineText = "Categories"
            Me.gbxCategories.Location = New System.Drawing.Point(0, 8)
            Me.gbxCategories.Name = "gbxCategories"
            Me.gbxCategories.Size = New System.Drawing.Size(480, 14)
            Me.gbxCategories.TabIndex = 8
            '
            'CategoryFilterBinder
            '
            Me.Controls.Add(Me.gbxCategories)
            Me.Controls.Add(Me.OrderedFieldSelector1)
            Me.Name = "CategoryFilterBinder"
            Me.Size = New System.Drawing.Size(480, 240)
            Me.ResumeLayout(False)

        End Sub

    End Class
End Namespace
