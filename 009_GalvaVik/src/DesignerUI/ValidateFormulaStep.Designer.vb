Namespace DesignerUI
Partial Class ValidateFormulaStep
    Inherits TSWizards.BaseStep

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents errProvider As System.Windows.Forms.ErrorProvider

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ValidateFormulaStep))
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
        Me.pnlStepDescription.Size = New System.Drawing.Size(448, 45)
        '
        'lblStepDescription
        '
        Me.lblStepDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblStepDescription.Location = New System.Drawing.Point(15, 3)
        Me.lblStepDescription.Size = New System.Drawing.Size(430, 42)
        Me.lblStepDescription.Text = resources.GetString("lblStepDescription.Text")
        '
        'errProvider
        '
        Me.errProvider.ContainerControl = Me
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.Location = New System.Drawing.Point(464, 22)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(100, 23)
        Me.btnAdd.TabIndex = 15
        Me.btnAdd.Text = "&Add..."
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Location = New System.Drawing.Point(464, 80)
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
        Me.cbxStrings.Location = New System.Drawing.Point(18, 51)
        Me.cbxStrings.Name = "cbxStrings"
        Me.cbxStrings.Size = New System.Drawing.Size(430, 169)
        Me.cbxStrings.TabIndex = 14
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.Location = New System.Drawing.Point(464, 51)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(100, 23)
        Me.btnEdit.TabIndex = 16
        Me.btnEdit.Text = "&Edit..."
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'lblMessage
        '
        Me.lblMessage.AutoSize = True
        Me.lblMessage.Location = New System.Drawing.Point(15, 232)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(291, 13)
        Me.lblMessage.TabIndex = 18
        Me.lblMessage.Text = "Code will be generated only for checked (selected) formulas."
        '
        'ValidateFormulaStep
        '
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.cbxStrings)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnAdd)
        Me.MinimumSize = New System.Drawing.Size(413, 211)
        Me.Name = "ValidateFormulaStep"
        Me.NextStep = "Step2"
        Me.PreviousStep = "Step0"
        Me.Size = New System.Drawing.Size(629, 330)
        Me.StepDescription = resources.GetString("$this.StepDescription")
        Me.StepTitle = "ValidationFormula"
        Me.Controls.SetChildIndex(Me.btnAdd, 0)
        Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
        Me.Controls.SetChildIndex(Me.btnDelete, 0)
        Me.Controls.SetChildIndex(Me.cbxStrings, 0)
        Me.Controls.SetChildIndex(Me.btnEdit, 0)
        Me.Controls.SetChildIndex(Me.lblMessage, 0)
        Me.pnlStepDescription.ResumeLayout(False)
        CType(Me.errProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cbxStrings As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents btnDelete As System.Windows.Forms.Button

End Class
End Namespace
