Namespace DesignerUI

    Partial Friend Class TablesStep
        Inherits GalvaVik.DesignerUI.PageBuilderBaseWizardStep

        'Form overrides dispose to clean up the component list.
        Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

        ' Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        Friend WithEvents btnDeleteAlias As System.Windows.Forms.Button
        Friend WithEvents btnNewAlias As System.Windows.Forms.Button
        Friend WithEvents DatabaseTableSelection1 As DatabaseTableSelection
        Friend WithEvents lblEditQry As System.Windows.Forms.Label
        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TablesStep))
            Me.btnDeleteAlias = New System.Windows.Forms.Button
            Me.btnNewAlias = New System.Windows.Forms.Button
            Me.DatabaseTableSelection1 = New GalvaVik.DesignerUI.DatabaseTableSelection
            Me.lblEditQry = New System.Windows.Forms.Label
            Me.pnlStepDescription.SuspendLayout()
            Me.SuspendLayout()
            '
            'pnlStepDescription
            '
            Me.pnlStepDescription.Location = New System.Drawing.Point(0, 0)
            Me.Controls.Remove(Me.pbxBulb)
            '
            'lblStepDescription
            '
            Me.lblStepDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
            Me.lblStepDescription.Size = New System.Drawing.Size(437, 25)
            Me.lblStepDescription.Text = "Select the database tables to be included in this panel"
            '
            'btnDeleteAlias
            '
            Me.btnDeleteAlias.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnDeleteAlias.Image = CType(resources.GetObject("btnDeleteAlias.Image"), System.Drawing.Image)
            Me.btnDeleteAlias.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnDeleteAlias.Location = New System.Drawing.Point(567, 300)
            Me.btnDeleteAlias.Name = "btnDeleteAlias"
            Me.btnDeleteAlias.Size = New System.Drawing.Size(96, 20)
            Me.btnDeleteAlias.TabIndex = 37
            Me.btnDeleteAlias.Text = "D&elete Alias"
            Me.btnDeleteAlias.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'btnNewAlias
            '
            Me.btnNewAlias.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
            Me.btnNewAlias.Image = CType(resources.GetObject("btnNewAlias.Image"), System.Drawing.Image)
            Me.btnNewAlias.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
            Me.btnNewAlias.Location = New System.Drawing.Point(474, 300)
            Me.btnNewAlias.Name = "btnNewAlias"
            Me.btnNewAlias.Size = New System.Drawing.Size(88, 20)
            Me.btnNewAlias.TabIndex = 36
            Me.btnNewAlias.Text = "New A&lias"
            Me.btnNewAlias.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            '
            'DatabaseTableSelection1
            '
            Me.DatabaseTableSelection1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.DatabaseTableSelection1.Location = New System.Drawing.Point(5, 18)
            Me.DatabaseTableSelection1.Name = "DatabaseTableSelection1"
            Me.DatabaseTableSelection1.Size = New System.Drawing.Size(740, 307)
            Me.DatabaseTableSelection1.TabIndex = 38
            '
            'lblEditQry
            '
            Me.lblEditQry.Location = New System.Drawing.Point(473, 20)
            Me.lblEditQry.Name = "lblEditQry"
            Me.lblEditQry.Size = New System.Drawing.Size(250, 16)
            Me.lblEditQry.TabIndex = 39
            Me.lblEditQry.TextAlign = System.Drawing.ContentAlignment.BottomLeft
            '
            'TablesStep
            '
            Me.Controls.Add(Me.lblEditQry)
            Me.Controls.Add(Me.btnDeleteAlias)
            Me.Controls.Add(Me.btnNewAlias)
            Me.Controls.Add(Me.DatabaseTableSelection1)
            Me.Name = "TablesStep"
            Me.NextStep = "JoinStep"
            Me.PreviousStep = "DatabaseServerStep"
            Me.Size = New System.Drawing.Size(747, 334)
            Me.StepDescription = "Select the database tables to be included in this panel"
            Me.StepTitle = "Fields"
            Me.Controls.SetChildIndex(Me.DatabaseTableSelection1, 0)
            Me.Controls.SetChildIndex(Me.btnNewAlias, 0)
            Me.Controls.SetChildIndex(Me.btnDeleteAlias, 0)
            Me.Controls.SetChildIndex(Me.lblEditQry, 0)
            Me.Controls.SetChildIndex(Me.pnlStepDescription, 0)
            Me.pnlStepDescription.ResumeLayout(False)
            Me.ResumeLayout(False)

        End Sub

    End Class

End Namespace
