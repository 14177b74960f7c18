Namespace DesignerUI.IXVIVAN
Partial Class GlobalWhereClauseStep
    Inherits GalvaVik.DesignerUI.IXVIVAN.IXVIVANBaseSelectStep

    Friend WithEvents cbxStrings As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents Label1 As Label
    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnEdit As Button
    Friend WithEvents lblMessage As Label
    Friend WithEvents btnDelete As Button
    
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.errProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.cbxStrings = New System.Windows.Forms.CheckedListBox
        Me.btnEdit = New System.Windows.Forms.Button
        Me.lblMessage = New System.Windows.Forms.Label
        Me.pnlStepDescription.SuspendLayout()
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pnlStepDescription
        '
        Me.pnlStepDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlStepDescription.Size = New System.Drawing.Size(626, 45)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!)
        Me.lblStepDescription.Location = New System.Drawing.Point(0, 3)
        Me.lblStepDescription.Size = New System.Drawing.Size(611, 45)
        Me.lblStepDescription.Text = " Select or edit the formulas to apply"
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Location = New System.Drawing.Point(464, 34)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(100, 23)
        Me.btnAdd.TabIndex = 15
        Me.btnAdd.Text = "&Add..."
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Location = New System.Drawing.Point(464, 92)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(100, 23)
        Me.btnDelete.TabIndex = 17
        Me.btnDelete.Text = "&Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'cbxStrings
        '
        Me.cbxStrings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cbxStrings.FormattingEnabled = True
        Me.cbxStrings.HorizontalScrollbar = True
        Me.cbxStrings.Location = New System.Drawing.Point(10, 34)
        Me.cbxStrings.Name = "cbxStrings"
        Me.cbxStrings.Size = New System.Drawing.Size(426, 184)
        Me.cbxStrings.TabIndex = 14
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.Location = New System.Drawing.Point(464, 63)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(100, 23)
        Me.btnEdit.TabIndex = 16
        Me.btnEdit.Text = "&Edit..."
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(10, 233)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(291, 13)
        Me.lblMessage.TabIndex = 20
        Me.lblMessage.Text = "Code will be generated only for checked (selected) formulas."
        '
        'GlobalWhereClauseStep
        '
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.cbxStrings)
        Me.Controls.Add(Me.btnDelete)
        Me.MinimumSize = New System.Drawing.Size(413, 211)
        Me.Name = "GlobalWhereClauseStep"
        Me.Size = New System.Drawing.Size(629, 330)
        Me.StepDescription = " Select or edit the formulas to apply"
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.btnDelete, 0)
        Me.Controls.SetChildIndex(Me.cbxStrings, 0)
        Me.Controls.SetChildIndex(Me.btnEdit, 0)
        Me.Controls.SetChildIndex(Me.lblMessage, 0)
        Me.Controls.SetChildIndex(Me.btnAdd, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
